<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCopy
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCopy))
        Me.lblVan = New System.Windows.Forms.Label()
        Me.lblNaar = New System.Windows.Forms.Label()
        Me.pbarVoortgang = New System.Windows.Forms.ProgressBar()
        Me.lblAantal = New System.Windows.Forms.Label()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblVan
        '
        Me.lblVan.AutoSize = True
        Me.lblVan.BackColor = System.Drawing.Color.Transparent
        Me.lblVan.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVan.Location = New System.Drawing.Point(42, 148)
        Me.lblVan.Name = "lblVan"
        Me.lblVan.Size = New System.Drawing.Size(37, 14)
        Me.lblVan.TabIndex = 0
        Me.lblVan.Text = "lblVan"
        '
        'lblNaar
        '
        Me.lblNaar.AutoSize = True
        Me.lblNaar.BackColor = System.Drawing.Color.Transparent
        Me.lblNaar.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNaar.Location = New System.Drawing.Point(42, 167)
        Me.lblNaar.Name = "lblNaar"
        Me.lblNaar.Size = New System.Drawing.Size(40, 14)
        Me.lblNaar.TabIndex = 1
        Me.lblNaar.Text = "lblNaar"
        '
        'pbarVoortgang
        '
        Me.pbarVoortgang.Location = New System.Drawing.Point(40, 118)
        Me.pbarVoortgang.Name = "pbarVoortgang"
        Me.pbarVoortgang.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.pbarVoortgang.Size = New System.Drawing.Size(420, 17)
        Me.pbarVoortgang.Step = 1
        Me.pbarVoortgang.TabIndex = 2
        '
        'lblAantal
        '
        Me.lblAantal.AutoSize = True
        Me.lblAantal.BackColor = System.Drawing.Color.Transparent
        Me.lblAantal.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAantal.Location = New System.Drawing.Point(413, 100)
        Me.lblAantal.Name = "lblAantal"
        Me.lblAantal.Size = New System.Drawing.Size(48, 14)
        Me.lblAantal.TabIndex = 3
        Me.lblAantal.Text = "lblAantal"
        '
        'lblStatus
        '
        Me.lblStatus.AutoSize = True
        Me.lblStatus.BackColor = System.Drawing.Color.Transparent
        Me.lblStatus.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStatus.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblStatus.Location = New System.Drawing.Point(42, 100)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(48, 14)
        Me.lblStatus.TabIndex = 4
        Me.lblStatus.Text = "lblStatus"
        '
        'cmdClose
        '
        Me.cmdClose.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.cmdClose.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdClose.Location = New System.Drawing.Point(183, 205)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(130, 21)
        Me.cmdClose.TabIndex = 5
        Me.cmdClose.Text = "&Afbreken"
        Me.cmdClose.UseVisualStyleBackColor = False
        '
        'frmCopy
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImage = Global.WeldaRio.My.Resources.Resources.WeldaRio
        Me.ClientSize = New System.Drawing.Size(496, 230)
        Me.ControlBox = False
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.lblAantal)
        Me.Controls.Add(Me.pbarVoortgang)
        Me.Controls.Add(Me.lblNaar)
        Me.Controls.Add(Me.lblVan)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmCopy"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "WeldaRio"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblVan As System.Windows.Forms.Label
    Friend WithEvents lblNaar As System.Windows.Forms.Label
    Friend WithEvents pbarVoortgang As System.Windows.Forms.ProgressBar
    Friend WithEvents lblAantal As System.Windows.Forms.Label
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents cmdClose As System.Windows.Forms.Button
End Class
