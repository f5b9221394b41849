' Provides maintenance tools for the main form: pruning old log files, collecting recent logs and
' config files into a zip archive, exporting the monitor query to CSV, calling NHI_EII_DLLLib
' methods, and deleting XML files for jobs recorded in an Access database. GetButton_Click routes
' the JobID text either to an external SendA request or to Get_NHIEII_log. Remove_6Mon_log and
' Get_NHIEII_log build log names from the same day-stamped patterns, so a new log pattern has to
' be added to both. The form fields pauseFlag, da2, sSQL, MyConn2, opMonitorIndex and mdbPath are
' shared with the rest of the class.
Imports System.IO
Imports System.Data.SqlTypes
Imports System.Data.OleDb
Imports System.Threading
Imports ADODB

Imports System.Xml

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    'Function Declaration


    Private Sub Remove_6Mon_log()

        ' Deletes day-stamped logs for 1000 consecutive days, starting six months before now and
        ' walking backward, so newer logs are kept and only files inside that 1000-day window are
        ' removed. LogFilePath is declared outside the Try so the Catch can report which file
        ' failed.
        Dim LogFilePath As String = ""

        Dim nowDate As New Date
        ' For example, a run on 2024-09-15 checks 2024-03-15 first and then each of the 999 days
        ' before it.
        nowDate = DateTime.Now.AddMonths(-6)
        Dim YY As String
        Dim yearNum As String
        Dim MM As String
        Dim DD As String

        Dim TempDir As String
        Dim Temp_WINDIR As String

        Temp_WINDIR = Environment.GetEnvironmentVariable("WINDIR")
        TempDir = Temp_WINDIR & "\TEMP\"
        Try
            Dim i As Integer
            For i = 1 To 1000
                YY = nowDate.ToString("yyyy")
                ' Some logs are named with the year minus 1911 instead of the Gregorian year: 2024
                ' gives "113", so the PROC log for 2024-03-15 is ZALDELIN_EII_PROC_1130315.log.
                yearNum = nowDate.AddYears(-1911).Year.ToString()
                MM = nowDate.ToString("MM")
                DD = nowDate.ToString("dd")
                LogFilePath = "C:\NHI\NHIEII\NHI_EII\" & "NHIEII_" & YY & MM & DD & ".log"
                ' Each of the eight name patterns is checked on its own, and a missing file is
                ' skipped without error.
                If File.Exists(LogFilePath) Then
                    File.Delete(LogFilePath)
                End If

                LogFilePath = "C:\NHI\NHIEII\NHI_EII\" & YY & MM & DD & "_NHIEII.log"
                If File.Exists(LogFilePath) Then
                    File.Delete(LogFilePath)
                End If

                LogFilePath = "C:\NHI\NHIEII\" & YY & "-" & MM & "-" & DD & ".log"
                If File.Exists(LogFilePath) Then
                    File.Delete(LogFilePath)
                End If

                LogFilePath = TempDir & "ZALDELIN_EII_PROC_" & yearNum & MM & DD & ".log"
                If File.Exists(LogFilePath) Then
                    File.Delete(LogFilePath)
                End If

                LogFilePath = TempDir & "ZALDELIN_EII_GEN_" & YY & MM & DD & ".log"
                If File.Exists(LogFilePath) Then
                    File.Delete(LogFilePath)
                End If

                LogFilePath = TempDir & "ZALDELIN_EII_TRACE_" & yearNum & MM & DD & ".log"
                If File.Exists(LogFilePath) Then
                    File.Delete(LogFilePath)
                End If

                LogFilePath = TempDir & "NHIEIIService.err." & YY & MM & DD & ".log"
                If File.Exists(LogFilePath) Then
                    File.Delete(LogFilePath)
                End If

                LogFilePath = TempDir & "EII_COMX_" & YY & MM & DD & ".log"
                If File.Exists(LogFilePath) Then
                    File.Delete(LogFilePath)
                End If

                ' Steps back one day per iteration; AddDays carries the change across month and
                ' year boundaries.
                nowDate = nowDate.AddDays(-1)

            Next


        Catch ex As Exception
            ' Any exception, such as a locked file, ends the whole loop, so older days stay on
            ' disk until the next run.
            MsgBox("Clean log Fail of" & LogFilePath & " ==> " & ex.ToString)
            WriteLog(LogFilePath & "," & ex.ToString())
        End Try


    End Sub

    ''' <summary>
    ''' Stops NHIEIIService if it is running, gathers up to LogNumber days that have a main NHIEII
    ''' log into DWDir\DebugLog, adds the two config XML files, zips the folder with an external
    ''' script and deletes the staging folder, then restarts the service only if this method stopped
    ''' it.
    ''' </summary>
    Private Sub Get_NHIEII_log(ByVal LogNumber As String)
        ' The caller passes only integer text, so this conversion outside the Try does not throw.
        Dim LogNum As Integer = Convert.ToInt32(LogNumber)
        Dim i As Integer
        Dim TargetDir As String = DWDirTextBox.Text & "\DebugLog"
        Dim ZipTarget As String
        Dim YY As String
        Dim yearNum As String
        Dim MM As String
        Dim DD As String
        Dim Abort_counter As Integer
        Dim LogFilePath As String = ""
        Dim ArchiveCMDStr As String
        Dim nowDate As Date
        Dim TempDir As String
        Dim isRestartService As Boolean
        Dim Temp_WINDIR As String
        Dim service As Object
        isRestartService = False
        Temp_WINDIR = Environment.GetEnvironmentVariable("WINDIR")
        TempDir = Temp_WINDIR & "\TEMP\"

        Try
            ' Status is read late-bound through Object; if the service cannot be queried, the
            ' exception goes to the Catch with isRestartService still False, so nothing is
            ' restarted.
            service = New ServiceProcess.ServiceController("NHIEIIService")

            If service.Status = ServiceProcess.ServiceControllerStatus.Running Then
                isRestartService = True
                service.Stop()
                ' Waits a fixed two seconds after Stop rather than waiting for the Stopped status.
                System.Threading.Thread.Sleep(2000)
            Else
                isRestartService = False
            End If

            If Not Directory.Exists(TargetDir) Then
                Directory.CreateDirectory(TargetDir)
            End If

            ' The zip sits beside the staging folder and is named after today's date: with DWDir
            ' "D:\Out" on 2024-03-15 it is D:\Out\DebugLog.20240315.zip.
            ZipTarget = TargetDir & "."
            TargetDir = TargetDir & "\"
            Abort_counter = 0
            nowDate = Date.Now
            ZipTarget = ZipTarget & nowDate.ToString("yyyyMMdd") & ".zip"
            ' A zero or negative count, as from "log-3", collects one day.
            If LogNum < 1 Then
                LogNum = 1
            End If

            ' Each iteration collects one day that has a main log, and days without one are
            ' skipped, so "log3" gathers the three most recent logged days, not the last three
            ' calendar days.
            For i = 1 To LogNum

                LogFilePath = "C:\NHI\NHIEII\NHI_EII\" & "NHIEII_" & nowDate.ToString("yyyyMMdd") & ".log"
                Do While Not File.Exists(LogFilePath)
                    nowDate = nowDate.AddDays(-1)
                    LogFilePath = "C:\NHI\NHIEII\NHI_EII\" & "NHIEII_" & nowDate.ToString("yyyyMMdd") & ".log"

                    ' Abort_counter is never reset between iterations, so 1000 caps the total
                    ' number of skipped days across the whole collection; going past it abandons
                    ' further days but still copies the configs and builds the zip.
                    Abort_counter = Abort_counter + 1
                    If Abort_counter > 1000 Then
                        WriteLog("Search End on " & Abort_counter & "," & nowDate.ToString("yyyyMMdd") & ",Not Found!")
                        GoTo SearchLog
                    End If
                Loop

                YY = nowDate.ToString("yyyy")
                yearNum = nowDate.AddYears(-1911).Year.ToString()
                MM = nowDate.ToString("MM")
                DD = nowDate.ToString("dd")

                LogFilePath = "C:\NHI\NHIEII\NHI_EII\" & "NHIEII_" & YY & MM & DD & ".log"
                Dim logFile As New System.IO.FileInfo(LogFilePath)
                ' The search loop has just confirmed this main log exists, so it is copied without
                ' a check, overwriting any same-named file already in the staging folder.
                System.IO.File.Copy(LogFilePath, TargetDir & logFile.Name, True)

                LogFilePath = "C:\NHI\NHIEII\NHI_EII\" & YY & MM & DD & "_NHIEII.log"

                If File.Exists(LogFilePath) Then
                    logFile = New System.IO.FileInfo(LogFilePath)
                    System.IO.File.Copy(LogFilePath, TargetDir & logFile.Name, True)
                End If

                LogFilePath = "C:\NHI\NHIEII\" & YY & "-" & MM & "-" & DD & ".log"

                If File.Exists(LogFilePath) Then
                    logFile = New System.IO.FileInfo(LogFilePath)
                    System.IO.File.Copy(LogFilePath, TargetDir & logFile.Name, True)
                End If

                ' Reset for each day because the fallback below may have switched TempDir to
                ' %TEMP% on the previous day.
                TempDir = Temp_WINDIR & "\TEMP\"
                LogFilePath = TempDir & "ZALDELIN_EII_PROC_" & yearNum & MM & DD & ".log"
                ' When the PROC log is missing from the Windows temp folder, TempDir switches to
                ' %TEMP% for the rest of this day.
                If Not File.Exists(LogFilePath) Then
                    TempDir = Environment.GetEnvironmentVariable("TEMP") & "\"
                    LogFilePath = TempDir & "ZALDELIN_EII_PROC_" & yearNum & MM & DD & ".log"
                End If
                If File.Exists(LogFilePath) Then
                    logFile = New System.IO.FileInfo(LogFilePath)
                    System.IO.File.Copy(LogFilePath, TargetDir & logFile.Name, True)
                End If

                LogFilePath = TempDir & "ZALDELIN_EII_GEN_" & YY & MM & DD & ".log"
                If File.Exists(LogFilePath) Then
                    logFile = New System.IO.FileInfo(LogFilePath)
                    System.IO.File.Copy(LogFilePath, TargetDir & logFile.Name, True)
                End If

                LogFilePath = TempDir & "ZALDELIN_EII_TRACE_" & yearNum & MM & DD & ".log"
                If File.Exists(LogFilePath) Then
                    logFile = New System.IO.FileInfo(LogFilePath)
                    System.IO.File.Copy(LogFilePath, TargetDir & logFile.Name, True)
                End If

                LogFilePath = TempDir & "NHIEIIService.err." & YY & MM & DD & ".log"
                If File.Exists(LogFilePath) Then
                    logFile = New System.IO.FileInfo(LogFilePath)
                    System.IO.File.Copy(LogFilePath, TargetDir & logFile.Name, True)
                End If

                LogFilePath = TempDir & "EII_COMX_" & YY & MM & DD & ".log"
                If File.Exists(LogFilePath) Then
                    logFile = New System.IO.FileInfo(LogFilePath)
                    System.IO.File.Copy(LogFilePath, TargetDir & logFile.Name, True)
                End If

                ' Moves past the collected day so the next search starts from the day before it.
                nowDate = nowDate.AddDays(-1)
            Next
SearchLog:

            ' Both config files are copied without an existence check; if either is missing, the
            ' copy throws, the archive is not built and the staging folder is left in place.
            LogFilePath = "C:\NHI\NHIEII\NHI_EII\" & "NHI_AX_Config" & ".XML"
            Dim configFile As New System.IO.FileInfo(LogFilePath)
            System.IO.File.Copy(LogFilePath, TargetDir & configFile.Name, True)

            LogFilePath = "C:\NHI\NHIEII\NHI_EII\NHI_Config" & ".XML"
            configFile = New System.IO.FileInfo(LogFilePath)
            System.IO.File.Copy(LogFilePath, TargetDir & configFile.Name, True)

            ' Quotes each argument: the script path, then the zip path, then the source folder
            ' with its trailing backslash. It is stored in LogFilePath so a failure message shows
            ' the command.
            ArchiveCMDStr = """C:\NHI\NHIEII\ArchiveFolder.vbs"" """ & ZipTarget & """ """ & TargetDir & """"
            LogFilePath = ArchiveCMDStr

            Dim startInfo As New System.Diagnostics.ProcessStartInfo()
            Dim process As New System.Diagnostics.Process()

            startInfo.FileName = Temp_WINDIR & "\system32\cscript.exe"
            startInfo.Arguments = ArchiveCMDStr

            startInfo.UseShellExecute = False
            startInfo.RedirectStandardOutput = True
            startInfo.RedirectStandardError = False

            process.StartInfo = startInfo
            process.Start()
            ' Blocks the UI thread until the script exits; the staging folder is deleted only
            ' after that, once the script has finished reading it.
            process.WaitForExit()

            IO.Directory.Delete(TargetDir, True)

        Catch ex As Exception
            MsgBox("產生log失敗於" & LogFilePath & "，請檢查硬碟空間是否足夠？參數是否過大？" & ex.ToString)
            WriteLog(LogFilePath & "," & ex.ToString())
        End Try
        ' Runs after the Try/Catch, so the service is restarted even when collection failed.
        If isRestartService = True Then
            service = New ServiceProcess.ServiceController("NHIEIIService")
            service.start()
        End If
    End Sub

    ''' <summary>
    ''' Text starting with "NHI_" (case-sensitive) is sent as a GET request. "log" followed by an
    ''' integer, in any case such as "LOG5", collects that many days of logs, and "log" alone
    ''' collects one day. The button stays disabled while this runs.
    ''' </summary>
    Private Sub GetButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GetButton.Click
        GetButton.Enabled = False
        Dim ret As String
        Dim JobIDStrLen As Integer
        JobIDStrLen = JobIDTextBox.Text.Length
        WriteLog("GetButton_Click," & JobIDTextBox.Text)

        ' Substring(0, 4) needs at least four characters, hence the length check; the three-letter
        ' "log" is handled in the Else branch.
        If 3 < JobIDStrLen Then
            If JobIDTextBox.Text.Substring(0, 4) = "NHI_" Then
                CommMessage = "GET|" & JobIDTextBox.Text

                ' The reply replaces the JobID in the box.
                ret = GetRetFrmProcess("SendA", CommMessage)

                JobIDTextBox.Text = ret

                System.Threading.Thread.Sleep(500)

                Dim p As Process
                ' After a half-second pause, only the first process found named SendAApp is
                ' killed.
                For Each p In Process.GetProcesses
                    If p.ProcessName = "SendAApp" Then
                        p.Kill()
                        Exit For
                    End If
                Next p

            Else

                ' TryParse rejects a non-numeric tail such as "logx", which keeps the
                ' Convert.ToInt32 call in Get_NHIEII_log from failing.
                If String.Compare(JobIDTextBox.Text.Substring(0, 3), "log", True) = 0 AndAlso Integer.TryParse(JobIDTextBox.Text.Substring(3), Nothing) Then
                    ' DWDir must already exist; Get_NHIEII_log creates only its DebugLog subfolder
                    ' when needed.
                    If Directory.Exists(DWDirTextBox.Text) Then
                        Get_NHIEII_log(JobIDTextBox.Text.Substring(3))
                    Else
                        MsgBox("抓取log目錄設定有誤！ ")
                    End If
                Else
                    MsgBox("JobID格式不正確！ ")
                End If
            End If
        Else
            If String.Compare(JobIDTextBox.Text, "log", True) = 0 Then
                If Directory.Exists(DWDirTextBox.Text) Then
                    Get_NHIEII_log("1")
                Else
                    MsgBox("抓取log目錄設定有誤！ ")
                End If
            Else
                MsgBox("JobID格式不正確！ ")
            End If
        End If
        GetButton.Enabled = True

    End Sub

    ''' <summary>
    ''' Launches GetCOMVer.exe from the application folder and does not wait for it to finish.
    ''' </summary>
    Private Sub VersionButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles VersionButton.Click
        Dim AppDir As String
        AppDir = Application.StartupPath
        System.Diagnostics.Process.Start(AppDir & "/GetCOMVer.exe")
        System.Threading.Thread.Sleep(500)
    End Sub

    ''' <summary>
    ''' Exports the rows of the current monitor query (sSQL over MyConn2) to a CSV file the user
    ''' chooses.
    ''' </summary>
    Private Sub DataExp_Button14_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DataExp_Button14.Click
        Dim filecount As Integer = 0
        Dim showDt As DataTable
        Dim column As DataColumn
        Dim row As DataRow

        Dim btemp As String
        Dim pauseFlagbak As Boolean
        Dim RowCount As Integer = 0

        showDt = New DataTable

        Dim sfd As SaveFileDialog = New SaveFileDialog

        sfd.Filter = "csv files (*.csv)|*.csv"
        sfd.Title = "Export show item to CSV File"
        sfd.FilterIndex = 1
        sfd.RestoreDirectory = True

        ' pauseFlag is held True during the export and then set back to its earlier value, also
        ' when the dialog is cancelled.
        pauseFlagbak = pauseFlag
        pauseFlag = True

        If sfd.ShowDialog() = Windows.Forms.DialogResult.OK And sfd.FileName <> "" Then
            btemp = sfd.FileName
            da2 = New OleDbDataAdapter(sSQL, MyConn2)
            ' Modes 1 and 2 bind the query's single positional parameter to midnight today or to
            ' midnight seven days ago; a run at 2024-03-15 14:00 in mode 2 binds 2024-03-08 00:00.
            ' Other modes bind nothing.
            If opMonitorIndex = 1 Then
                Dim fromDate As New DateTime(Now.Year, Now.Month, Now.Day)
                da2.SelectCommand.Parameters.AddWithValue("?", fromDate)
            End If

            If opMonitorIndex = 2 Then
                Dim fromDate As New DateTime(DateAdd("d", -7, Now).Year, DateAdd("d", -7, Now).Month, DateAdd("d", -7, Now).Day)
                da2.SelectCommand.Parameters.AddWithValue("?", fromDate)
            End If


            da2.Fill(showDt)

            'create a file instance
            Using myFile As StreamWriter = New StreamWriter(btemp, False, System.Text.Encoding.Default)

                'write columns' name
                For Each column In showDt.Columns
                    filecount = filecount + 1
                    ' Every header and value is quoted and followed by a comma, so each line ends
                    ' with a trailing comma; the file is written in the system's default ANSI code
                    ' page.
                    myFile.Write("""" & column.ColumnName & """,")
                Next
                myFile.Write(vbCrLf)

                'write rows' value
                For Each row In showDt.Rows
                    RowCount = RowCount + 1
                    filecount = 0
                    For Each column In showDt.Columns
                        filecount = filecount + 1
                        ' Embedded double quotes are doubled, so the value He said "hi" is written
                        ' as "He said ""hi""",.
                        myFile.Write("""" & Replace(row(column.ColumnName).ToString, """", """""") & """,")
                    Next
                    myFile.Write(vbCrLf)
                Next
            End Using
            ' da2 is released only when an export actually ran.
            da2.Dispose()
            da2 = Nothing
        End If
        pauseFlag = pauseFlagbak

    End Sub

    Private Sub Button15_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button15.Click

    End Sub

    ''' <summary>
    ''' Calls EIIServiceStart on a new NHI_EII instance and shows the returned string in the JobID
    ''' box.
    ''' </summary>
    Private Sub Button14_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button14.Click
        Dim NHI_EII_DLLLibPtr As New NHI_EII_DLLLib.NHI_EII
        Dim ret As String
        ret = NHI_EII_DLLLibPtr.EIIServiceStart()
        JobIDTextBox.Text = ret
        NHI_EII_DLLLibPtr = Nothing
    End Sub

    Private Sub Button16_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button16.Click
        Dim NHI_EII_DLLLibPtr As New NHI_EII_DLLLib.NHI_EII
        Dim ret As String
        ' Passes the JobID box text to NHI_Get and replaces it with the result.
        ret = NHI_EII_DLLLibPtr.NHI_Get(JobIDTextBox.Text)
        JobIDTextBox.Text = ret
        NHI_EII_DLLLibPtr = Nothing
    End Sub

    Private Sub Button17_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button17.Click
        Dim NHI_EII_DLLLibPtr As New NHI_EII_DLLLib.NHI_EII
        Dim sRet As String

        Try
            ' An exception from the reset is shown in a message box, and execution then goes on to
            ' the text update below.
            sRet = NHI_EII_DLLLibPtr.EIIResetDB()
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try

        JobIDTextBox.Text = sRet
        NHI_EII_DLLLibPtr = Nothing
    End Sub

    ''' <summary>
    ''' TextBox2 and Button5 are disabled only for entries longer than four characters that start
    ''' with "COMX" in any case: "comx1" disables them, while "COMX" alone leaves them enabled.
    ''' </summary>
    Private Sub ComboBox2_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox2.SelectedIndexChanged
        If ComboBox2.Text.Length > 4 Then
            If String.Compare(ComboBox2.Text, 0, "COMX", 0, 4, True) = 0 Then
                TextBox2.Enabled = False
                Button5.Enabled = False
            Else
                TextBox2.Enabled = True
                Button5.Enabled = True
            End If
        Else
            TextBox2.Enabled = True
            Button5.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Opens the Jet database at SrcName, reads the JOBID of each NHI_EII_LOG_M row with JobStatus
    ''' 'A99', and deletes the file mdbPath\NHI_AP\&lt;JOBID&gt;.def.xml for each one.
    ''' </summary>
    Private Sub Clean_mdb_xml(ByVal SrcName As String)
        Dim DelFileName As String
        Dim sFileName As String
        Dim MyConn As New ADODB.Connection
        Dim MyCommand1 As New ADODB.Command

        Dim MyRecord As ADODB.Recordset
        Dim delCount As Integer
        Dim Filename As String
        Dim ConnectionStr As String
        Dim SQLStr As String


        sFileName = mdbPath + "\NHI_AP\"
        ConnectionStr = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & SrcName

        WriteLog("Clean_mdb_xml from " & SrcName)
        MyConn.ConnectionString = ConnectionStr
        ' The connection is opened before the Try, so an open failure goes back to the caller.
        MyConn.Open()
        MyCommand1.ActiveConnection = MyConn
        delCount = 0
        Try
            SQLStr = "SELECT JOBID FROM NHI_EII_LOG_M where JobStatus='A99'"

            MyCommand1.CommandText = SQLStr
            MyRecord = MyCommand1.Execute

            While Not MyRecord.EOF
                Filename = MyRecord.Fields(0).Value
                DelFileName = sFileName & Filename & ".def.xml"

                ' Each delete has its own handler, so a missing or locked file is logged and the
                ' scan goes on; delCount counts only the files actually deleted.
                Try
                    My.Computer.FileSystem.DeleteFile(DelFileName)
                    delCount = delCount + 1
                Catch ex As Exception
                    WriteLog(ex.ToString & ",File: " & DelFileName & vbCrLf)
                End Try

                MyRecord.MoveNext()
            End While
        Catch ex2 As Exception
            MsgBox(ex2.ToString)
            WriteLog(ex2.ToString())
        End Try
        WriteLog("Clean_mdb_xml NHI_EII_LOG_M:" & delCount.ToString)
        ' The close comes after the outer Try, so the connection is also closed when the query
        ' fails.
        MyConn.Close()
        MyConn = Nothing
    End Sub


End Class
