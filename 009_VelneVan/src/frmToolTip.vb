''' <summary>
''' Shows a small notification form that slides up from the bottom-right of the primary screen and
''' later slides back down and closes. TimerOpen and TimerClose each move it one step per tick, and
''' both use the same counter m_Id, which each phase resets to 0 when it ends. Clicking the form or
''' either label starts the closing slide. With AutoClose set, the close starts by itself three
''' seconds after the form is fully shown.
''' </summary>
Public Class frmToolTip
    Private m_Id As Integer
    Private m_AutoClose As Boolean

    Private Sub frmToolTip_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Click
        ' sluiten met klik
        Me.TimerClose.Start()
    End Sub

    Private Sub frmToolTip_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.TimerOpen.Start()
    End Sub

    ''' <summary>
    ''' Each tick places the form 217 pixels left of the screen's right edge, and its top rises
    ''' about 13 pixels per step. The Double heights are rounded to Integer for Point. For example,
    ''' on a 1920x1080 screen, step 15 puts the form at (1703, 882).
    ''' </summary>
    Private Sub TimerOpen_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerOpen.Tick
        'Screen width and height
        Dim iWidth As Integer = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width
        Dim iHeight As Integer = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height

        Select Case m_Id
            Case 1
                Me.Location = New Point(iWidth - 217, iHeight - 13.2)
            Case 2
                Me.Location = New Point(iWidth - 217, iHeight - 26.4)
            Case 3
                Me.Location = New Point(iWidth - 217, iHeight - 39.6)
            Case 4
                Me.Location = New Point(iWidth - 217, iHeight - 52.8)
            Case 5
                Me.Location = New Point(iWidth - 217, iHeight - 66)
            Case 6
                Me.Location = New Point(iWidth - 217, iHeight - 79.2)
            Case 7
                Me.Location = New Point(iWidth - 217, iHeight - 92.4)
            Case 8
                Me.Location = New Point(iWidth - 217, iHeight - 105.2)
            Case 9
                Me.Location = New Point(iWidth - 217, iHeight - 118.8)
            Case 10
                Me.Location = New Point(iWidth - 217, iHeight - 132)
            Case 11
                Me.Location = New Point(iWidth - 217, iHeight - 145)
            Case 12
                Me.Location = New Point(iWidth - 217, iHeight - 158.4)
            Case 13
                Me.Location = New Point(iWidth - 217, iHeight - 171.6)
            Case 14
                Me.Location = New Point(iWidth - 217, iHeight - 184.8)
            Case 15
                Me.Location = New Point(iWidth - 217, iHeight - 198)
        End Select

        ' m_Id starts at 0, which matches no Case, so the first tick does not move the form.
        ' Values 1 to 15 place it, and reaching 16 ends the opening.
        m_Id += 1

        If m_Id = 16 Then
            m_Id = 0

            Me.TimerOpen.Stop()
            ' AutoClose has to be set before the opening slide ends, because it is only checked
            ' here.
            If m_AutoClose Then
                ' Timerclose start...
                Wait(3000)
                Me.TimerClose.Start()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirrors the opening slide in reverse, from 198 down to 0 pixels above the bottom. When the
    ''' counter starts at 0, the first tick does not move the form either.
    ''' </summary>
    Private Sub TimerClose_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerClose.Tick
        'Screen width and height
        Dim iWidth As Integer = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width
        Dim iHeight As Integer = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height

        Select Case m_Id
            Case 1
                Me.Location = New Point(iWidth - 217, iHeight - 198)
            Case 2
                Me.Location = New Point(iWidth - 217, iHeight - 184.8)
            Case 3
                Me.Location = New Point(iWidth - 217, iHeight - 171.6)
            Case 4
                Me.Location = New Point(iWidth - 217, iHeight - 158.4)
            Case 5
                Me.Location = New Point(iWidth - 217, iHeight - 145)
            Case 6
                Me.Location = New Point(iWidth - 217, iHeight - 132)
            Case 7
                Me.Location = New Point(iWidth - 217, iHeight - 118.8)
            Case 8
                Me.Location = New Point(iWidth - 217, iHeight - 105.2)
            Case 9
                Me.Location = New Point(iWidth - 217, iHeight - 92.4)
            Case 10
                Me.Location = New Point(iWidth - 217, iHeight - 79.2)
            Case 11
                Me.Location = New Point(iWidth - 217, iHeight - 66)
            Case 12
                Me.Location = New Point(iWidth - 217, iHeight - 52.8)
            Case 13
                Me.Location = New Point(iWidth - 217, iHeight - 39.6)
            Case 14
                Me.Location = New Point(iWidth - 217, iHeight - 26.4)
            Case 15
                Me.Location = New Point(iWidth - 217, iHeight - 13.2)
            Case 16
                Me.Location = New Point(iWidth - 217, iHeight - 0)
        End Select

        m_Id += 1

        ' Step 16 puts the top at the screen bottom, so the form closes out of sight.
        If m_Id = 17 Then
            m_Id = 0
            Me.Close()
            Me.TimerClose.Stop()

        End If
    End Sub

    ''' <summary>
    ''' Busy-waits on a Stopwatch instead of sleeping. Application.DoEvents keeps handling window
    ''' messages, so the form still paints and reacts to clicks during the wait. An interval of zero
    ''' or less returns at once.
    ''' </summary>
    Private Sub Wait(ByVal interval As Integer)
        Dim sw As New Stopwatch
        sw.Start()
        Do While sw.ElapsedMilliseconds < interval
            Application.DoEvents()
        Loop
        sw.Stop()

    End Sub

    Private Sub lblTekst_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblTekst.Click
        ' sluiten met klik
        Me.TimerClose.Start()
    End Sub

    Private Sub lblTitel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblTitel.Click
        ' sluiten met klik
        Me.TimerClose.Start()
    End Sub

    ''' <summary>
    ''' The Object value is converted to Boolean when it is assigned, so a value that cannot convert
    ''' raises an error here.
    ''' </summary>
    Public WriteOnly Property AutoClose() As Object
        Set(ByVal Value As Object)
            m_AutoClose = Value
        End Set
    End Property

End Class
