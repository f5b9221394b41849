''' <summary>
''' Opens the main form modally only when no undisposed one is held, clears the reference after it
''' closes, and ends the application when it closed with Abort.
''' </summary>
Module OtherMethods
    Private PF As frmMain
    Public Sub ExitApplication()
        Application.Exit()
    End Sub

    Public Sub ShowDialog()
        If PF IsNot Nothing AndAlso Not PF.IsDisposed Then Return 'Disallow showing the main form multiple times

        Dim dgResult As Boolean = False
        PF = New frmMain

        PF.ShowDialog()

        dgResult = (PF.DialogResult = DialogResult.Abort)
        PF = Nothing

        If dgResult Then Application.Exit()
    End Sub
End Module
