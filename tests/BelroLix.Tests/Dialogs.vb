Imports System.Runtime.ExceptionServices
Imports System.Threading

' Runs a job that opens modal dialogs on a UI thread of its own. A WinForms timer on that thread finds each newly
' shown form (the newest visible one in Application.OpenForms) and posts the next step to it, so that a step may
' open a further dialog, whose own step then runs inside that dialog's loop.
Public Module Dialogs

    Public Sub RunWithDialogs(job As Action, ParamArray steps As Action(Of Form)())
        Dim seen As New List(Of Form)
        Dim failure As Exception = Nothing
        Dim ui As New Thread(
            Sub()
                Using timer As New System.Windows.Forms.Timer With {.Interval = 100}
                    AddHandler timer.Tick,
                        Sub()
                            Dim shown = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(f) f.Visible)
                            If shown Is Nothing OrElse seen.Contains(shown) OrElse seen.Count = steps.Length Then Return
                            Dim [step] = steps(seen.Count)
                            seen.Add(shown)
                            shown.BeginInvoke(New MethodInvoker(
                                Sub()
                                    Try
                                        [step](shown)
                                    Catch ex As Exception
                                        failure = ex
                                        shown.Close()
                                    End Try
                                End Sub))
                        End Sub
                    timer.Start()
                    Try
                        job()
                    Catch ex As Exception
                        failure = ex
                    End Try
                End Using
            End Sub)
        ui.SetApartmentState(ApartmentState.STA)
        ui.Start()
        Assert.True(ui.Join(60000), "a dialog stayed open")
        If failure IsNot Nothing Then ExceptionDispatchInfo.Capture(failure).Throw()
        Assert.Equal(steps.Length, seen.Count)
    End Sub

    Public Sub Click(form As Form, button As String)
        CType(form.Controls(button), Button).PerformClick()
    End Sub

End Module
