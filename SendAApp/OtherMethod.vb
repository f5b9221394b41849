''' <summary>
''' Shows Form1 modally, one at a time. A live, undisposed form already held makes ShowDialog return
''' at once, and an Abort result exits the application.
''' </summary>
Module OtherMethod
    Private PF As Form1
    Public Sub ExitApplication()
        Application.Exit()
    End Sub

    Public Sub ShowDialog()
        Dim dgResult As Boolean
        dgResult = False
        If Not PF Is Nothing AndAlso Not PF.IsDisposed Then Exit Sub
        PF = New Form1
        PF.ShowDialog()
        dgResult = (PF.DialogResult = Windows.Forms.DialogResult.Abort)
        PF = Nothing
        If dgResult Then
            Application.Exit()
        End If
    End Sub
End Module
