<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmKlantcode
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmKlantcode))
        Me.txtKlantcode = New System.Windows.Forms.TextBox
        Me.cmdOK = New System.Windows.Forms.Button
        Me.lblFormaat = New System.Windows.Forms.Label
        Me.lblInleiding = New System.Windows.Forms.Label
        Me.lblKlantcode = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.cmdContact = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'txtKlantcode
        '
        Me.txtKlantcode.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtKlantcode.Location = New System.Drawing.Point(100, 48)
        Me.txtKlantcode.Name = "txtKlantcode"
        Me.txtKlantcode.Size = New System.Drawing.Size(266, 20)
        Me.txtKlantcode.TabIndex = 0
        '
        'cmdOK
        '
        Me.cmdOK.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdOK.Location = New System.Drawing.Point(294, 165)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(72, 24)
        Me.cmdOK.TabIndex = 1
        Me.cmdOK.Text = "OK"
        Me.cmdOK.UseVisualStyleBackColor = True
        '
        'lblFormaat
        '
        Me.lblFormaat.AutoSize = True
        Me.lblFormaat.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFormaat.Location = New System.Drawing.Point(12, 76)
        Me.lblFormaat.Name = "lblFormaat"
        Me.lblFormaat.Size = New System.Drawing.Size(260, 14)
        Me.lblFormaat.TabIndex = 3
        Me.lblFormaat.Text = "Formaat: ########-####-####-####-############"
        '
        'lblInleiding
        '
        Me.lblInleiding.Location = New System.Drawing.Point(12, 12)
        Me.lblInleiding.Name = "lblInleiding"
        Me.lblInleiding.Size = New System.Drawing.Size(288, 27)
        Me.lblInleiding.TabIndex = 4
        Me.lblInleiding.Text = "In uw e-mail heeft u een persoonlijke klantcode ontvangen. Voer a.u.b. hieronder u" & _
            "w klantcode in."
        '
        'lblKlantcode
        '
        Me.lblKlantcode.AutoSize = True
        Me.lblKlantcode.Location = New System.Drawing.Point(12, 52)
        Me.lblKlantcode.Name = "lblKlantcode"
        Me.lblKlantcode.Size = New System.Drawing.Size(73, 13)
        Me.lblKlantcode.TabIndex = 5
        Me.lblKlantcode.Text = "Uw klantcode"
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(12, 100)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(357, 47)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "Tip: Selecteer in de e-mail de klantcode, klik erop met de rechtermuisknop en kie" & _
            "s 'Kopiëren'. Klik dan met de rechtermuisknop op bovenstaand veld en kies 'Plakke" & _
            "n'."
        '
        'cmdContact
        '
        Me.cmdContact.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdContact.Location = New System.Drawing.Point(100, 165)
        Me.cmdContact.Name = "cmdContact"
        Me.cmdContact.Size = New System.Drawing.Size(135, 24)
        Me.cmdContact.TabIndex = 7
        Me.cmdContact.Text = "Neem contact met mij op"
        Me.cmdContact.UseVisualStyleBackColor = True
        '
        'frmKlantcode
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(380, 200)
        Me.Controls.Add(Me.cmdContact)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lblKlantcode)
        Me.Controls.Add(Me.lblInleiding)
        Me.Controls.Add(Me.lblFormaat)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.txtKlantcode)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmKlantcode"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Stap 2: Briralia activeren"
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtKlantcode As System.Windows.Forms.TextBox
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents lblFormaat As System.Windows.Forms.Label
    Friend WithEvents lblInleiding As System.Windows.Forms.Label
    Friend WithEvents lblKlantcode As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmdContact As System.Windows.Forms.Button
End Class
