''' <summary>
''' The tray context that Module1.Main runs: a tray icon whose double-click and menu open the main
''' window or end the program. The main window opens once at start.
''' </summary>
Public Class AppContext
    Inherits ApplicationContext

    Private WithEvents Tray As New NotifyIcon
    Private WithEvents FirstShow As New Timer With {.Interval = 1}

    Public Sub New()
        Tray.Icon = My.Resources.TrayIcon
        Tray.Text = "醫療資料傳輸共通介面"
        Tray.ContextMenuStrip = New ContextMenuStrip
        Tray.ContextMenuStrip.Items.Add("開啟主畫面", Nothing, AddressOf OpenWindow)
        Tray.ContextMenuStrip.Items.Add("結束程式", Nothing, AddressOf ExitProgram)
        Tray.Visible = True
        FirstShow.Start()
    End Sub

    Private Sub FirstShow_Tick(sender As Object, e As EventArgs) Handles FirstShow.Tick
        FirstShow.Stop()
        OtherMethods.ShowDialog()
    End Sub

    Private Sub OpenWindow(sender As Object, e As EventArgs) Handles Tray.DoubleClick
        OtherMethods.ShowDialog()
    End Sub

    Private Sub ExitProgram(sender As Object, e As EventArgs)
        Tray.Visible = False
        OtherMethods.ExitApplication()
    End Sub
End Class
