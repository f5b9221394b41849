' Main monitoring and settings window for the Windows service named NHIEIIService and its job
' table NHI_EII_LOG_M. On load it fits and centres itself in the screen's working area, reads the
' XML configuration, warns when that configuration is too old, runs two job set-up routines, and
' fills the counter and port lists. The shared pauseFlag is toggled by Button2 and the Escape key;
' the grid's Delete, Insert and F7 commands work only while it is set, and they, Stop and Start
' all clear it and restore Button2's caption. The apply button validates the reader settings,
' saves them to XML, copies them into port, path and uploadpath, and restarts the service; the
' revert button copies those three values back into the fields.
Imports System.Threading
Imports System.IO

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' WorkingArea leaves out the taskbar, so centring is done inside the usable part of the
        ' screen.
        Dim screenWidth As Integer = Screen.PrimaryScreen.WorkingArea.Width
        Dim screenHeight As Integer = Screen.PrimaryScreen.WorkingArea.Height
        Dim i As Integer

        WriteLog("EII_View frmMain_Load")

        ' The form shrinks only when the screen is smaller than 1213 by 709; otherwise it keeps
        ' its design size.
        If screenWidth < 1213 Then Me.Width = screenWidth
        If screenHeight < 709 Then Me.Height = screenHeight
        ' A form that is still wider than the screen is pinned to the left edge instead of getting
        ' a negative offset.
        If Me.Width > screenWidth Then
            Me.Left = 0
        Else
            ' The division gives a Double that is rounded when assigned to Left. For example, 1920
            ' minus 1213 is 707, and half of that, 353.5, becomes 354.
            Me.Left = (screenWidth - Me.Width) / 2
        End If

        If Me.Height > screenHeight Then
            Me.Top = 0
        Else
            Me.Top = (screenHeight - Me.Height) / 2
        End If

        '讀取xml相關組態設定
        Load_Cfg_xml()

        ' The version is compared as a number, and a blank version also triggers the warning.
        If Val(DLL_Version) < 50 Or DLL_Version = "" Then
            WriteLog("DLL_Version:" + DLL_Version)
            ' Only a warning: loading goes on after the box is closed. For example, "49" or "4.9"
            ' warns and "50" does not; Val reads leading digits only, so "50a" counts as 50.
            MsgBox("檔案 " & CfgFile & " 以及 " & AxCfgFile & " 版本過舊，請進行以下動作：" & vbCrLf & "(1)暫停傳送服務" & vbCrLf & "(2)把這兩個檔案刪除或改名" & vbCrLf & "(3)關閉本程式，再重新啟動！" & vbCrLf & "(4)點選系統設定-->讀卡機設定,重新設定COM port！")
        End If

        ' This step and JobInitial run only after Load_Cfg_xml has returned.
        WriteLog("DoUpdateJOBSTATUS_DESC")
        DoUpdateJOBSTATUS_DESC()

        '讀取有病例當日未送出給HIS的電子簽章檔案
        WriteLog("JobInitial")
        JobInitial()
        WriteLog("JobInitial done")

        ' The window starts unpaused, so the grid's key commands are off until Button2 or Escape
        ' sets the flag.
        pauseFlag = False

        ComboBox1.Items.Clear()
        Dim comxDir As Object

        ' Format with an empty pattern yields plain digits "1" to "60". The text "1~60" is not one
        ' of the items; it only shows the range.
        For i = 1 To 60
            ComboBox1.Items.Add(Format(i, ""))
        Next
        ComboBox1.Text = "1~60"

        ' COMX entries are listed only when a folder C:\NHI\SAM\COMXn exists, the same folder
        ' Button6 later inspects. Plain ports 1 to 15 always follow.
        ComboBox2.Items.Clear()
        For i = 1 To 9
            comxDir = "C:\NHI\SAM\COMX" & Format(i, "")
            If System.IO.Directory.Exists(comxDir) Then
                ComboBox2.Items.Add("COMX" & Format(i, ""))
            End If
        Next
        For i = 1 To 15
            ComboBox2.Items.Add(Format(i, ""))
        Next

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        WriteLog("EII_View to Hide")
        ' Minimises and hides the window without closing it, so the process keeps running.
        WindowState = FormWindowState.Minimized
        Visible = False
    End Sub


    Private Sub Button2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button2.Click

        ' The caption names what the next click will do: "畫面繼續" while paused, "畫面暫停" while
        ' running.
        If pauseFlag = False Then
            Button2.Text = "畫面繼續"
            pauseFlag = True
        Else
            Button2.Text = "畫面暫停"
            pauseFlag = False
        End If

    End Sub

    Private Sub StopServiceButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StopServiceButton.Click
        WriteLog("StopNHIEIIService")
        Try
            ' Reading Status throws when the service cannot be queried. The stop request goes
            ' through sc.exe without waiting for it to finish.
            Dim sc As New System.ServiceProcess.ServiceController("NHIEIIService")

            If sc.Status = ServiceProcess.ServiceControllerStatus.Running Then
                Process.Start("sc.exe", " " & "stop " & "NHIEIIService")
            Else
                WriteLog("Service is not Running,don't need stop [" & sc.Status.ToString & "]")
            End If

            If pauseFlag = True Then
                Button2.Text = "畫面暫停"
                pauseFlag = False
            End If
        Catch ex As System.Exception
            ' Any failure is logged, and End then terminates the whole application, not just this
            ' handler.
            WriteLog(ex.ToString())
            End
        End Try
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click

        ' End stops the process immediately; the Try block has no effect on that.
        WriteLog("Button4_Click End EII_View")

        Try
            End
        Catch ex As System.Exception
            End
        End Try
    End Sub

    Private Sub DataMain_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles DataMain.KeyDown

        Dim J1 As Integer
        Dim SendStr, CommandMsg As String
        Dim objs As System.Windows.Forms.DataGridViewSelectedRowCollection
        Dim obj As System.Windows.Forms.DataGridViewRow
        Dim proc As Process

        ' Commands apply only while paused and with at least one row selected. When not paused,
        ' Escape can only set the pause, because the flag is always False inside that branch.
        If pauseFlag = True Then 'pause pic
            If DataMain.SelectedRows.Count > 0 Then

                '-------------------------------------
                If e.KeyCode = Keys.Delete And e.Shift = False Then
                    objs = DataMain.SelectedRows
                    obj = objs(0)
                    CommandMsg = obj.Cells(5).Value  'cells(5) 是 JobId
                    SendStr = "將不再執行任務編號 " & CommandMsg
                    If objs.Count > 1 Then
                        For J1 = 1 To objs.Count - 1 Step 1
                            obj = objs(J1)
                            SendStr = SendStr & ", " & obj.Cells(5).Value
                        Next J1
                    End If
                    SendStr = SendStr & " " & "之任務"

                    If (MsgBox(SendStr, vbYesNo) = vbYes) Then
                        ' Doubling single quotes keeps a JobId inside its SQL literal; for
                        ' example, O'N becomes 'O''N'. Each row is updated by a separate ExecSQL
                        ' call.
                        SendStr = "UPDATE NHI_EII_LOG_M SET UpdateDT=now(),JobStatus = 'F10' Where JobId = '" & Replace(CommandMsg, "'", "''") & "'"
                        ExecSQL(SendStr)
                        If objs.Count > 1 Then
                            For J1 = 1 To objs.Count - 1 Step 1
                                obj = objs(J1)
                                CommandMsg = obj.Cells(5).Value  'cells(5) 是 JobId
                                SendStr = "UPDATE NHI_EII_LOG_M SET UpdateDT=now(),JobStatus = 'F10' Where JobId = '" & Replace(CommandMsg, "'", "''") & "'"
                                ExecSQL(SendStr)
                            Next J1
                        End If
                    End If ' (MsgBox(SendStr, vbYesNo) = vbYes)

                    ' The pause is cleared whether the user answered Yes or No.
                    Button2.Text = "畫面暫停"
                    pauseFlag = False
                End If 'pause delete


                '-------------------------------------
                If e.KeyCode = Keys.Insert And e.Shift = False Then
                    objs = DataMain.SelectedRows
                    obj = objs(0)
                    CommandMsg = obj.Cells(5).Value 'cells(5) 是 JobId
                    SendStr = "將重新執行任務編號 " & CommandMsg
                    If objs.Count > 1 Then
                        For J1 = 1 To objs.Count - 1 Step 1
                            obj = objs(J1)
                            SendStr = SendStr & ", " & obj.Cells(5).Value
                        Next J1
                    End If
                    SendStr = SendStr & " " & "之任務"
                    If (MsgBox(SendStr, vbYesNo) = vbYes) Then
                        ' Rows whose status is A99, A10, A11 or A12 match nothing in this WHERE
                        ' clause and stay as they are, with no message.
                        SendStr = "UPDATE NHI_EII_LOG_M SET UpdateDT=now(),JobStatus = 'A00' Where (JobStatus<>'A99' and JobStatus not in ('A10','A11','A12')) AND JobId = '" & Replace(CommandMsg, "'", "''") & "'"
                        ExecSQL(SendStr)
                        If objs.Count > 1 Then
                            For J1 = 1 To objs.Count - 1 Step 1
                                obj = objs(J1)
                                CommandMsg = obj.Cells(5).Value  'cells(5) 是 JobId

                                SendStr = "UPDATE NHI_EII_LOG_M SET UpdateDT=now(),JobStatus = 'A00' Where (JobStatus<>'A99' and JobStatus not in ('A10','A11','A12')) AND JobId = '" & Replace(CommandMsg, "'", "''") & "'"
                                ExecSQL(SendStr)
                            Next J1
                        End If
                    End If ' (MsgBox(SendStr, vbYesNo) = vbYes)

                    ' As with Delete, the display resumes whether or not the reset was confirmed.
                    Button2.Text = "畫面暫停"
                    pauseFlag = False
                End If 'pause add


                '-------------------------------------
                If e.KeyCode = Keys.F7 And e.Shift = False Then
                    objs = DataMain.SelectedRows
                    obj = objs(0)
                    CommandMsg = obj.Cells(5).Value 'cells(5) 是 JobId
                    SendStr = "是否將下列JobID" & CommandMsg
                    If objs.Count > 1 Then
                        For J1 = 1 To objs.Count - 1 Step 1
                            obj = objs(J1)
                            SendStr = SendStr & ", " & obj.Cells(5).Value
                        Next J1
                    End If
                    SendStr = SendStr & " " & "呼叫NHI_Get ?"
                    If (MsgBox(SendStr, vbYesNo) = vbYes) Then
                        If objs.Count >= 1 Then
                            ' The loop starts at 0 and covers every selected row. For JobId 123
                            ' the message is "GET|123"; the CommMessage field is overwritten for
                            ' each row.
                            For J1 = 0 To objs.Count - 1 Step 1
                                obj = objs(J1)
                                CommandMsg = obj.Cells(5).Value
                                ' SENDER  format is  => "GET|JOBID"
                                CommMessage = "GET" & "|" & CommandMsg
                                SendStr = GetRetFrmProcess("SendA", CommMessage)
                                ' After each request the code waits 500 ms, then kills only the
                                ' first process named SendAApp that it finds.
                                Thread.Sleep(500)
                                For Each proc In Process.GetProcesses()
                                    If proc.ProcessName = "SendAApp" Then
                                        proc.Kill()
                                        Exit For
                                    End If
                                Next

                            Next J1
                        End If
                    End If

                    ' The display resumes after F7 whatever the answer.
                    Button2.Text = "畫面暫停"
                    pauseFlag = False
                End If 'pause query


            End If
        Else
            If e.KeyCode = Keys.Escape And e.Shift = False Then
                If pauseFlag = False Then
                    Button2.Text = "畫面繼續"
                    pauseFlag = True
                Else
                    Button2.Text = "畫面暫停"
                    pauseFlag = False
                End If
            End If
        End If
    End Sub

    Private Sub Button5_Click(sender As System.Object, e As System.EventArgs) Handles Button5.Click
        'reader.dll 檔案設定
        If "" = TextBox2.Text Then
            ' With an empty box, the dialog starts at C:\ and suggests reader.dll. GetFileName
            ' returns "" for a path ending in a separator, so reader.dll is suggested then too.
            OpenFileDialog1.InitialDirectory = "C:\"
            OpenFileDialog1.FileName = "reader.dll"
        Else
            OpenFileDialog1.InitialDirectory = System.IO.Path.GetDirectoryName(TextBox2.Text)
            OpenFileDialog1.FileName = System.IO.Path.GetFileName(TextBox2.Text)
            If "" = OpenFileDialog1.FileName Then
                OpenFileDialog1.FileName = "reader.dll"
            End If
        End If


        OpenFileDialog1.Filter = "dll files (*.dll)|*.dll|All files (*.*)|*.*"
        OpenFileDialog1.FilterIndex = 1
        ' RestoreDirectory puts the current directory back after the dialog. The choice only fills
        ' TextBox2; nothing is saved until Button6.
        OpenFileDialog1.RestoreDirectory = True

        If OpenFileDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK Then

            'Open file 

            TextBox2.Text = OpenFileDialog1.FileName

        End If

    End Sub


    Private Sub Button7_Click(sender As System.Object, e As System.EventArgs) Handles Button7.Click
        ' Discards unsaved edits by copying port, path and uploadpath back into the three fields.
        If (ComboBox2.Text <> port) Or (TextBox2.Text <> path) Or (TextBox4.Text <> uploadpath) Then
            ComboBox2.Text = port
            TextBox2.Text = path
            TextBox4.Text = uploadpath
        End If
    End Sub

    Private Sub Button6_Click(sender As System.Object, e As System.EventArgs) Handles Button6.Click
        Dim IsCOMX As Boolean = False
        Dim COM_Port As String
        Dim Val_COM_Port As Double
        '-------------------------------------------------
        '1.  改設定
        COM_Port = ComboBox2.Text
        ' The prefix test ignores case, so "comx3" is also taken as a COMX choice.
        If String.Compare(COM_Port, 0, "COMX", 0, 4, True) = 0 Then
            If System.IO.Directory.Exists("C:\NHI\SAM\" & COM_Port) Then
                Dim di As New DirectoryInfo("C:\NHI\SAM\" & COM_Port)
                ' The folder must contain exactly one entry, and subfolders count. Zero entries
                ' and more than one entry are both refused.
                Dim entryCount As Long = di.GetFileSystemInfos().Count() '包括資料夾
                If entryCount < 1 Then
                    MsgBox(COM_Port & "目錄內無SAM檔！" & vbCrLf & "請把SAM檔放在目錄內。", , "COMX選取錯誤")
                    Exit Sub
                End If
                If entryCount > 1 Then
                    MsgBox(COM_Port & "目錄內有SAM檔以外的檔案！" & vbCrLf & "請把SAM以外的檔案刪除或搬走。", , "COMX選取錯誤")
                    Exit Sub
                End If

                For Each fsiMain As FileSystemInfo In di.GetFileSystemInfos()
                    ' A valid name has 26 characters, ending in ".SAM" (any case) at index 22. A
                    ' "9" at index 10 is refused with the test-module message.
                    If fsiMain.Name.Length <> 26 Then
                        MsgBox(COM_Port & "目錄內的SAM檔有問題！" & vbCrLf & "請重新準備SAM檔放置。", , "COMX選取錯誤")
                        Exit Sub
                    End If
                    If String.Compare(fsiMain.Name.Substring(22), 0, ".SAM", 0, 4, True) <> 0 Then
                        MsgBox("SAM檔檔名『" & fsiMain.Name & "』不合法有問題！" & vbCrLf & "請重新準備SAM檔放置。", MsgBoxStyle.OkOnly, "COMX選取錯誤")
                        Exit Sub
                    End If
                    If fsiMain.Name.Substring(10, 1) = "9" Then
                        MsgBox("正式環境不接受測試版雲端安全模組檔" & vbCrLf & "請重新準備SAM檔放置。", , "COMX選取錯誤")
                        Exit Sub
                    End If
                Next
                IsCOMX = True
                ' IsHis50 is set True here and False on the numeric-port branch, so every saved
                ' choice sets it.
                IsHis50 = True
            Else
                MsgBox("安全模組目錄不存在！", , "COMX選取錯誤")
                Exit Sub
            End If
        Else
            IsHis50 = False
            Val_COM_Port = Val(COM_Port)
            ' And binds tighter than Or. Non-numeric text gives Val 0 and is refused unless the
            ' saved port, not the typed one, is "0". For example, "3" passes and "300" fails.
            If (Val_COM_Port = 0) And port <> "0" Or Val_COM_Port < 0 Or Val_COM_Port > 256 Then
                MsgBox("輸入COM port不符合格式(1,2,3...256)！", , "輸入COM port錯誤")
                Exit Sub
            End If
            Dim FileLeng As Long
            ' This handler covers only the Reader.dll check below; it is switched off after it.
            On Error GoTo L1
            ' A missing or unreadable DLL raises an error that jumps to L1. A file under 1000
            ' bytes goes to L1 directly.
            FileLeng = FileLen(TextBox2.Text)
            If FileLeng < 1000 Then
                GoTo L1
            End If
            On Error GoTo 0
        End If

        ' Cancel leaves both the fields and the saved settings unchanged.
        If MsgBox("確定變更讀卡機設定？", vbOKCancel, "變更設定") <> MsgBoxResult.Ok Then Exit Sub

        '-------------------------------------------------
        '2.找出檔案  EII_ReaderDll_Path  current working directory

        If IsCOMX = True Then
        Else
            ' For COMX the DLL path is not taken from TextBox2; the previous value stays and is
            ' copied into path below.
            EII_ReaderDll_Path = TextBox2.Text
        End If

        ' The stored port is the combo text as typed, for example "COMX3" or "3".
        EII_Reader_Port = ComboBox2.Text
        XUploadPath = TextBox4.Text


        '-----------------------------------------------------
        '3. Save new data to xml 檔案
        Save_Cfg_Xml()

        ' These copies, which Button7 restores from, are updated only after Save_Cfg_Xml returns.
        uploadpath = TextBox4.Text
        port = EII_Reader_Port
        path = EII_ReaderDll_Path

        '-----------------------------------------------------
        ReStartNHIEIIService()
        WriteLog("Set COM:(" & COM_Port & "),[" & EII_ReaderDll_Path & "]")


        ' Exit Sub keeps a successful run from falling through into the L1 error message.
        Exit Sub
L1:     MsgBox("Reader.dll檔案選取錯誤，無法變更讀卡機設定！", , "Reader.dll檔案選取錯誤")
    End Sub

    Private Sub StartServiceButton_Click(sender As System.Object, e As System.EventArgs) Handles StartServiceButton.Click
        WriteLog("StartNHIEIIService")
        Try
            Dim sc As New System.ServiceProcess.ServiceController("NHIEIIService")

            ' Mirrors the stop button, but here a failure is only logged and the application keeps
            ' running.
            If sc.Status <> ServiceProcess.ServiceControllerStatus.Running Then
                Process.Start("sc.exe", " " & "start " & "NHIEIIService")
            Else
                WriteLog("Service is Running,don't need start [" & sc.Status.ToString & "]")
            End If

            If pauseFlag = True Then
                Button2.Text = "畫面暫停"
                pauseFlag = False
            End If
        Catch ex As Exception
            WriteLog(ex.ToString())
        End Try
    End Sub

    Private Sub Button3_Click(sender As System.Object, e As System.EventArgs) Handles Button3.Click
        Dim proc As New Process()
        ' Notepad receives TextBox3's text unchanged as its command-line argument.
        proc.StartInfo = New ProcessStartInfo("notepad.exe", TextBox3.Text)
        proc.Start()
    End Sub

End Class
