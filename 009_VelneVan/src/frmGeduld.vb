''' <summary>
''' Shows a notice with two links that open help pages in the default browser, and an OK button that
''' closes the form.
''' </summary>
Public Class frmGeduld

    Private Sub lblHandleiding_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblHandleiding.LinkClicked
        ' Process.Start with a web address hands it to the shell, which opens it in the system's
        ' default browser.
        System.Diagnostics.Process.Start("http://www.vendor.example/help")
    End Sub

    Private Sub lblHDN_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblHDN.LinkClicked
        System.Diagnostics.Process.Start("https://support.vendor.example/portal/nl/kb/articles/overstappen-op-hdn-platform")
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Me.Close()
    End Sub

    Private Sub frmGeduld_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
