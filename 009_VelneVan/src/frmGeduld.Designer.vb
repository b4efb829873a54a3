<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmGeduld
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmGeduld))
        Me.lblTekst = New System.Windows.Forms.Label
        Me.lblHandleiding = New System.Windows.Forms.LinkLabel
        Me.lblHDN = New System.Windows.Forms.LinkLabel
        Me.cmdOK = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'lblTekst
        '
        Me.lblTekst.BackColor = System.Drawing.Color.Transparent
        Me.lblTekst.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTekst.Location = New System.Drawing.Point(20, 16)
        Me.lblTekst.Name = "lblTekst"
        Me.lblTekst.Size = New System.Drawing.Size(311, 127)
        Me.lblTekst.TabIndex = 16
        Me.lblTekst.Text = resources.GetString("lblTekst.Text")
        '
        'lblHandleiding
        '
        Me.lblHandleiding.AutoSize = True
        Me.lblHandleiding.BackColor = System.Drawing.Color.Transparent
        Me.lblHandleiding.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblHandleiding.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHandleiding.Location = New System.Drawing.Point(20, 140)
        Me.lblHandleiding.Name = "lblHandleiding"
        Me.lblHandleiding.Size = New System.Drawing.Size(118, 14)
        Me.lblHandleiding.TabIndex = 17
        Me.lblHandleiding.TabStop = True
        Me.lblHandleiding.Text = "De handleiding bekijken"
        '
        'lblHDN
        '
        Me.lblHDN.AutoSize = True
        Me.lblHDN.BackColor = System.Drawing.Color.Transparent
        Me.lblHDN.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lblHDN.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHDN.Location = New System.Drawing.Point(180, 140)
        Me.lblHDN.Name = "lblHDN"
        Me.lblHDN.Size = New System.Drawing.Size(117, 14)
        Me.lblHDN.TabIndex = 19
        Me.lblHDN.TabStop = True
        Me.lblHDN.Text = "Instructie HDN instellen"
        '
        'cmdOK
        '
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.Location = New System.Drawing.Point(264, 180)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(72, 24)
        Me.cmdOK.TabIndex = 20
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'frmGeduld
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.BackgroundImage = My.Resources.Resources.Welkom1
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.ClientSize = New System.Drawing.Size(351, 215)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.lblHDN)
        Me.Controls.Add(Me.lblHandleiding)
        Me.Controls.Add(Me.lblTekst)
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmGeduld"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Stap 3: Briralia bijwerken"
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblTekst As System.Windows.Forms.Label
    Friend WithEvents lblHandleiding As System.Windows.Forms.LinkLabel
    Friend WithEvents lblHDN As System.Windows.Forms.LinkLabel
    Friend WithEvents cmdOK As System.Windows.Forms.Button
End Class
