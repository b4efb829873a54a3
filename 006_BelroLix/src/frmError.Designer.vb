<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Friend Partial Class frmError
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(Disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Public WithEvents cmdCreateLog As System.Windows.Forms.Button
    Public WithEvents cmdDetails As System.Windows.Forms.Button
    Public WithEvents cmdShowStack As System.Windows.Forms.Button
    Public WithEvents cmdOk As System.Windows.Forms.Button
    Public WithEvents lblDetails As System.Windows.Forms.Label
    Public WithEvents lblMeldingGebruiker As System.Windows.Forms.Label
    Public WithEvents imgErrorLevel As System.Windows.Forms.PictureBox
    Public WithEvents lblFout As System.Windows.Forms.Label
    Public WithEvents lblFoutmelding As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmError))
        Me.cmdCreateLog = New System.Windows.Forms.Button
        Me.cmdDetails = New System.Windows.Forms.Button
        Me.cmdShowStack = New System.Windows.Forms.Button
        Me.cmdOk = New System.Windows.Forms.Button
        Me.lblDetails = New System.Windows.Forms.Label
        Me.lblMeldingGebruiker = New System.Windows.Forms.Label
        Me.lblFout = New System.Windows.Forms.Label
        Me.lblLineFout = New System.Windows.Forms.Label
        Me.imgErrorLevel = New System.Windows.Forms.PictureBox
        Me.cmdVersturen = New System.Windows.Forms.Button
        Me.imlErrorLevel = New System.Windows.Forms.ImageList(Me.components)
        CType(Me.imgErrorLevel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'cmdCreateLog
        '
        Me.cmdCreateLog.BackColor = System.Drawing.SystemColors.Control
        Me.cmdCreateLog.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdCreateLog.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdCreateLog.Location = New System.Drawing.Point(119, 271)
        Me.cmdCreateLog.Name = "cmdCreateLog"
        Me.cmdCreateLog.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdCreateLog.Size = New System.Drawing.Size(108, 21)
        Me.cmdCreateLog.TabIndex = 6
        Me.cmdCreateLog.Text = "Maak Logbestand"
        Me.cmdCreateLog.UseVisualStyleBackColor = False
        '
        'cmdDetails
        '
        Me.cmdDetails.BackColor = System.Drawing.SystemColors.Control
        Me.cmdDetails.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdDetails.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdDetails.Location = New System.Drawing.Point(44, 144)
        Me.cmdDetails.Name = "cmdDetails"
        Me.cmdDetails.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdDetails.Size = New System.Drawing.Size(137, 21)
        Me.cmdDetails.TabIndex = 4
        Me.cmdDetails.Text = "Technische informatie >>"
        Me.cmdDetails.UseVisualStyleBackColor = False
        '
        'cmdShowStack
        '
        Me.cmdShowStack.BackColor = System.Drawing.SystemColors.Control
        Me.cmdShowStack.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdShowStack.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdShowStack.Location = New System.Drawing.Point(44, 271)
        Me.cmdShowStack.Name = "cmdShowStack"
        Me.cmdShowStack.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdShowStack.Size = New System.Drawing.Size(69, 21)
        Me.cmdShowStack.TabIndex = 3
        Me.cmdShowStack.Text = "Errorstack"
        Me.cmdShowStack.UseVisualStyleBackColor = False
        Me.cmdShowStack.Visible = False
        '
        'cmdOk
        '
        Me.cmdOk.BackColor = System.Drawing.SystemColors.Control
        Me.cmdOk.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdOk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdOk.Location = New System.Drawing.Point(304, 144)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdOk.Size = New System.Drawing.Size(69, 21)
        Me.cmdOk.TabIndex = 1
        Me.cmdOk.Text = "Ok"
        Me.cmdOk.UseVisualStyleBackColor = False
        '
        'lblDetails
        '
        Me.lblDetails.BackColor = System.Drawing.SystemColors.Control
        Me.lblDetails.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDetails.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblDetails.Location = New System.Drawing.Point(44, 174)
        Me.lblDetails.Name = "lblDetails"
        Me.lblDetails.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDetails.Size = New System.Drawing.Size(329, 85)
        Me.lblDetails.TabIndex = 5
        Me.lblDetails.Text = "Melding"
        '
        'lblMeldingGebruiker
        '
        Me.lblMeldingGebruiker.BackColor = System.Drawing.SystemColors.Control
        Me.lblMeldingGebruiker.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblMeldingGebruiker.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblMeldingGebruiker.Location = New System.Drawing.Point(44, 99)
        Me.lblMeldingGebruiker.Name = "lblMeldingGebruiker"
        Me.lblMeldingGebruiker.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblMeldingGebruiker.Size = New System.Drawing.Size(329, 38)
        Me.lblMeldingGebruiker.TabIndex = 2
        Me.lblMeldingGebruiker.Text = "Melding"
        '
        'lblFout
        '
        Me.lblFout.BackColor = System.Drawing.SystemColors.Control
        Me.lblFout.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblFout.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblFout.Location = New System.Drawing.Point(44, 9)
        Me.lblFout.Name = "lblFout"
        Me.lblFout.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblFout.Size = New System.Drawing.Size(329, 77)
        Me.lblFout.TabIndex = 0
        Me.lblFout.Text = "Melding"
        '
        'lblLineFout
        '
        Me.lblLineFout.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblLineFout.Location = New System.Drawing.Point(44, 92)
        Me.lblLineFout.Name = "lblLineFout"
        Me.lblLineFout.Size = New System.Drawing.Size(329, 2)
        Me.lblLineFout.TabIndex = 8
        '
        'imgErrorLevel
        '
        Me.imgErrorLevel.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.imgErrorLevel.Cursor = System.Windows.Forms.Cursors.Default
        Me.imgErrorLevel.Image = CType(resources.GetObject("imgErrorLevel.Image"), System.Drawing.Image)
        Me.imgErrorLevel.Location = New System.Drawing.Point(5, 9)
        Me.imgErrorLevel.Name = "imgErrorLevel"
        Me.imgErrorLevel.Size = New System.Drawing.Size(32, 32)
        Me.imgErrorLevel.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.imgErrorLevel.TabIndex = 7
        Me.imgErrorLevel.TabStop = False
        '
        'cmdVersturen
        '
        Me.cmdVersturen.BackColor = System.Drawing.SystemColors.Control
        Me.cmdVersturen.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdVersturen.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdVersturen.Location = New System.Drawing.Point(184, 144)
        Me.cmdVersturen.Name = "cmdVersturen"
        Me.cmdVersturen.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdVersturen.Size = New System.Drawing.Size(116, 21)
        Me.cmdVersturen.TabIndex = 9
        Me.cmdVersturen.Text = "Verstuur foutrapport"
        Me.cmdVersturen.UseVisualStyleBackColor = False
        Me.cmdVersturen.Visible = False
        '
        'imlErrorLevel
        '
        Me.imlErrorLevel.ImageStream = CType(resources.GetObject("imlErrorLevel.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imlErrorLevel.TransparentColor = System.Drawing.Color.Transparent
        Me.imlErrorLevel.Images.SetKeyName(0, "welrivia_error")
        Me.imlErrorLevel.Images.SetKeyName(1, "Welrivia_info")
        Me.imlErrorLevel.Images.SetKeyName(2, "welrivia_warning")
        '
        'frmError
        '
        Me.AcceptButton = Me.cmdOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(382, 300)
        Me.Controls.Add(Me.cmdVersturen)
        Me.Controls.Add(Me.lblLineFout)
        Me.Controls.Add(Me.cmdCreateLog)
        Me.Controls.Add(Me.cmdDetails)
        Me.Controls.Add(Me.cmdShowStack)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.lblDetails)
        Me.Controls.Add(Me.lblMeldingGebruiker)
        Me.Controls.Add(Me.imgErrorLevel)
        Me.Controls.Add(Me.lblFout)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Location = New System.Drawing.Point(3, 29)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmError"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Niet kritieke fout opgetreden..."
        CType(Me.imgErrorLevel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblLineFout As System.Windows.Forms.Label
    Public WithEvents cmdVersturen As System.Windows.Forms.Button
    Friend WithEvents imlErrorLevel As System.Windows.Forms.ImageList
End Class
