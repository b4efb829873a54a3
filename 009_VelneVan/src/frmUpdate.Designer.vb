<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmUpdate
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmUpdate))
        Me.lvwDownload = New System.Windows.Forms.ListView()
        Me.ColumnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ImgList = New System.Windows.Forms.ImageList(Me.components)
        Me.lblTekst = New System.Windows.Forms.Label()
        Me.cmdInstall = New System.Windows.Forms.Button()
        Me.cmdDetails = New System.Windows.Forms.Button()
        Me.lblComponenten = New System.Windows.Forms.Label()
        Me.pgbComponenten = New System.Windows.Forms.ProgressBar()
        Me.lblComponent = New System.Windows.Forms.Label()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.cmdDownload = New System.Windows.Forms.Button()
        Me.pgbComponent = New System.Windows.Forms.ProgressBar()
        Me.SysTray = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.SystemTrayMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.SluitenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SystemTrayMenu.SuspendLayout()
        Me.SuspendLayout()
        '
        'lvwDownload
        '
        Me.lvwDownload.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        Me.lvwDownload.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1})
        Me.lvwDownload.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lvwDownload.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lvwDownload.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.lvwDownload.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lvwDownload.Location = New System.Drawing.Point(314, 5)
        Me.lvwDownload.MultiSelect = False
        Me.lvwDownload.Name = "lvwDownload"
        Me.lvwDownload.ShowItemToolTips = True
        Me.lvwDownload.Size = New System.Drawing.Size(256, 208)
        Me.lvwDownload.SmallImageList = Me.ImgList
        Me.lvwDownload.TabIndex = 5
        Me.lvwDownload.UseCompatibleStateImageBehavior = False
        Me.lvwDownload.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Width = 230
        '
        'ImgList
        '
        Me.ImgList.ImageStream = CType(resources.GetObject("ImgList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImgList.TransparentColor = System.Drawing.Color.Transparent
        Me.ImgList.Images.SetKeyName(0, "module_24.gif")
        Me.ImgList.Images.SetKeyName(1, "Welrivia2.ico")
        Me.ImgList.Images.SetKeyName(2, "Welrivia4.ico")
        Me.ImgList.Images.SetKeyName(3, "Welrivia6.ico")
        Me.ImgList.Images.SetKeyName(4, "Welrivia0.ico")
        Me.ImgList.Images.SetKeyName(5, "Briralia0.ico")
        Me.ImgList.Images.SetKeyName(6, "Briralia1.ico")
        Me.ImgList.Images.SetKeyName(7, "Briralia2.ico")
        Me.ImgList.Images.SetKeyName(8, "Briralia3.ico")
        '
        'lblTekst
        '
        Me.lblTekst.BackColor = System.Drawing.Color.Transparent
        Me.lblTekst.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTekst.Location = New System.Drawing.Point(12, 10)
        Me.lblTekst.Name = "lblTekst"
        Me.lblTekst.Size = New System.Drawing.Size(290, 46)
        Me.lblTekst.TabIndex = 16
        Me.lblTekst.Text = "lblTekst"
        '
        'cmdInstall
        '
        Me.cmdInstall.Enabled = False
        Me.cmdInstall.Location = New System.Drawing.Point(167, 191)
        Me.cmdInstall.Name = "cmdInstall"
        Me.cmdInstall.Size = New System.Drawing.Size(141, 24)
        Me.cmdInstall.TabIndex = 4
        Me.cmdInstall.Text = "Updates installeren"
        Me.cmdInstall.UseVisualStyleBackColor = True
        '
        'cmdDetails
        '
        Me.cmdDetails.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdDetails.Location = New System.Drawing.Point(236, 85)
        Me.cmdDetails.Name = "cmdDetails"
        Me.cmdDetails.Size = New System.Drawing.Size(72, 24)
        Me.cmdDetails.TabIndex = 1
        Me.cmdDetails.Text = "Details >>"
        '
        'lblComponenten
        '
        Me.lblComponenten.BackColor = System.Drawing.Color.Transparent
        Me.lblComponenten.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblComponenten.Location = New System.Drawing.Point(8, 172)
        Me.lblComponenten.Name = "lblComponenten"
        Me.lblComponenten.Size = New System.Drawing.Size(300, 16)
        Me.lblComponenten.TabIndex = 23
        Me.lblComponenten.Text = "#Progress in %"
        '
        'pgbComponenten
        '
        Me.pgbComponenten.Location = New System.Drawing.Point(8, 153)
        Me.pgbComponenten.Name = "pgbComponenten"
        Me.pgbComponenten.Size = New System.Drawing.Size(300, 16)
        Me.pgbComponenten.TabIndex = 22
        '
        'lblComponent
        '
        Me.lblComponent.BackColor = System.Drawing.Color.Transparent
        Me.lblComponent.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblComponent.Location = New System.Drawing.Point(8, 134)
        Me.lblComponent.Name = "lblComponent"
        Me.lblComponent.Size = New System.Drawing.Size(300, 16)
        Me.lblComponent.TabIndex = 21
        Me.lblComponent.Text = "#Progress"
        '
        'cmdClose
        '
        Me.cmdClose.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdClose.Location = New System.Drawing.Point(89, 191)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(72, 24)
        Me.cmdClose.TabIndex = 3
        Me.cmdClose.Text = "Sluiten"
        '
        'cmdDownload
        '
        Me.cmdDownload.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cmdDownload.Location = New System.Drawing.Point(11, 191)
        Me.cmdDownload.Name = "cmdDownload"
        Me.cmdDownload.Size = New System.Drawing.Size(72, 24)
        Me.cmdDownload.TabIndex = 2
        Me.cmdDownload.Text = "Downloaden"
        '
        'pgbComponent
        '
        Me.pgbComponent.Location = New System.Drawing.Point(8, 115)
        Me.pgbComponent.Name = "pgbComponent"
        Me.pgbComponent.Size = New System.Drawing.Size(300, 16)
        Me.pgbComponent.TabIndex = 18
        '
        'SysTray
        '
        Me.SysTray.Icon = CType(resources.GetObject("SysTray.Icon"), System.Drawing.Icon)
        Me.SysTray.Text = "SysTray"
        Me.SysTray.Visible = True
        '
        'SystemTrayMenu
        '
        Me.SystemTrayMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SluitenToolStripMenuItem})
        Me.SystemTrayMenu.Name = "SystemTrayMenu"
        Me.SystemTrayMenu.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.SystemTrayMenu.Size = New System.Drawing.Size(254, 26)
        '
        'SluitenToolStripMenuItem
        '
        Me.SluitenToolStripMenuItem.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SluitenToolStripMenuItem.Name = "SluitenToolStripMenuItem"
        Me.SluitenToolStripMenuItem.Size = New System.Drawing.Size(253, 22)
        Me.SluitenToolStripMenuItem.Text = "Briralia Update Manager sluiten"
        '
        'frmUpdate
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.BackgroundImage = My.Resources.Resources.Update
        Me.ClientSize = New System.Drawing.Size(577, 219)
        Me.Controls.Add(Me.cmdDetails)
        Me.Controls.Add(Me.cmdInstall)
        Me.Controls.Add(Me.lblComponenten)
        Me.Controls.Add(Me.pgbComponenten)
        Me.Controls.Add(Me.lblComponent)
        Me.Controls.Add(Me.cmdClose)
        Me.Controls.Add(Me.cmdDownload)
        Me.Controls.Add(Me.pgbComponent)
        Me.Controls.Add(Me.lvwDownload)
        Me.Controls.Add(Me.lblTekst)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "frmUpdate"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Briralia Update Manager"
        Me.WindowState = System.Windows.Forms.FormWindowState.Minimized
        Me.SystemTrayMenu.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lvwDownload As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents lblTekst As System.Windows.Forms.Label
    Friend WithEvents cmdInstall As System.Windows.Forms.Button
    Friend WithEvents cmdDetails As System.Windows.Forms.Button
    Friend WithEvents lblComponenten As System.Windows.Forms.Label
    Friend WithEvents pgbComponenten As System.Windows.Forms.ProgressBar
    Friend WithEvents lblComponent As System.Windows.Forms.Label
    Friend WithEvents cmdClose As System.Windows.Forms.Button
    Friend WithEvents cmdDownload As System.Windows.Forms.Button
    Friend WithEvents pgbComponent As System.Windows.Forms.ProgressBar
    Friend WithEvents SysTray As System.Windows.Forms.NotifyIcon
    Friend WithEvents ImgList As System.Windows.Forms.ImageList
    Friend WithEvents SystemTrayMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents SluitenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

End Class
