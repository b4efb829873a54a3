Imports System.Drawing
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Friend Partial Class frmErrorStack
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
    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents txtErrorstack As System.Windows.Forms.TextBox
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmErrorStack))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.txtErrorstack = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'txtErrorstack
        '
        Me.txtErrorstack.AcceptsReturn = True
        Me.txtErrorstack.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtErrorstack.BackColor = System.Drawing.SystemColors.Window
        Me.txtErrorstack.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtErrorstack.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtErrorstack.Location = New System.Drawing.Point(8, 8)
        Me.txtErrorstack.MaxLength = 0
        Me.txtErrorstack.Multiline = True
        Me.txtErrorstack.Name = "txtErrorstack"
        Me.txtErrorstack.ReadOnly = True
        Me.txtErrorstack.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtErrorstack.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtErrorstack.Size = New System.Drawing.Size(393, 333)
        Me.txtErrorstack.TabIndex = 0
        '
        'frmErrorStack
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 14.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(409, 352)
        Me.Controls.Add(Me.txtErrorstack)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(4, 23)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmErrorStack"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Errorstack"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
