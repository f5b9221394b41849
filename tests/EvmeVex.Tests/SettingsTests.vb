Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>Reader settings (Button6, Button7, ComboBox2) and database reset (Button18).</summary>
Public Class SettingsTests
    ''' <summary>
    ''' xUnit creates a fresh instance for each test, so every test starts from a newly laid-out
    ''' work folder.
    ''' </summary>
    Public Sub New()
        WorkFolder.LayOut()
    End Sub

    Private Const Config As String = MonitorTests.Config
    Private Const ApRoot As String = "C:\NHI\NHIEII\NHI_EII\"
    Private Const Sam As String = "C:\NHI\SAM\COMX3"

    ''' <summary>
    ''' The folder is removed and made again, so only the named files are in it; with no names it
    ''' stays empty.
    ''' </summary>
    Private Shared Sub SamFiles(ParamArray names() As String)
        If IO.Directory.Exists(Sam) Then IO.Directory.Delete(Sam, True)
        IO.Directory.CreateDirectory(Sam)
        For Each name As String In names
            IO.File.WriteAllText(IO.Path.Combine(Sam, name), "SAM")
        Next
    End Sub

    Private Shared Function ServiceLog() As String
        ' The service log is named by today's date; tests measure its length first and read only
        ' what a command appends.
        Return IO.File.ReadAllText(ApRoot & Date.Now.ToString("yyyyMMdd") & "_NHIEII.log")
    End Function

    Private Shared Function Running() As Boolean
        ' The service counts as running only when sc.exe's query output contains RUNNING.
        Return WorkFolder.Run("sc.exe", "query NHIEIIService").Contains("RUNNING")
    End Function

    ''' <summary>Service logs of a day some months ago, under the three names the platform gives them.</summary>
    Private Shared Function Logs(monthsAgo As Integer) As String()
        Dim day As Date = Date.Now.AddMonths(-monthsAgo)
        ' The three paths are a prefixed service log, a suffixed service log and a dashed-date day
        ' log, all for the same day.
        Return {ApRoot & "NHIEII_" & day.ToString("yyyyMMdd") & ".log", ApRoot & day.ToString("yyyyMMdd") & "_NHIEII.log", "C:\NHI\NHIEII\" & day.ToString("yyyy-MM-dd") & ".log"}
    End Function

    <Fact>
    Public Sub Button6RejectsEachBadSettingThenSavesAGoodSamPort()
        SamFiles()
        ' New Byte(998) holds 999 bytes, one short of the 1000-byte Reader.dll that the
        ' numeric-port test accepts.
        IO.File.WriteAllBytes("small.dll", New Byte(998) {})
        Dim original As String = IO.File.ReadAllText(Config)
        Dim main As EvmeVex.frmMain = Ui.OpenMain()
        Ui.Run(Sub() main.ComboBox2.SelectedItem = "COMX3")
        ' Choosing a COMX port disables TextBox2 and Button5, the reader DLL controls that only a
        ' numeric port uses.
        Assert.Equal({False, False}, Ui.Run(Function() {main.TextBox2.Enabled, main.Button5.Enabled}))

        ' The accepted SAM name has 22 characters before ".SAM"; the rejected test-version name
        ' differs only in its eleventh character, 0 against 9.
        Const Good As String = "ABCDEFGHIJ0LMNOPQRSTUV.SAM"
        ' The rules run in this order: missing COMX4 folder, empty folder, an extra file, a SAM
        ' name of the wrong length, a wrong extension, the test-version name, port 300 beyond 1 to
        ' 256, and the 999-byte DLL with port 5.
        For Each rule In {("COMX4", {Good}, "安全模組目錄不存在！"),
                          ("COMX3", New String() {}, "COMX3目錄內無SAM檔！"),
                          ("COMX3", {Good, "readme.txt"}, "COMX3目錄內有SAM檔以外的檔案！"),
                          ("COMX3", {"ABC.SAM"}, "COMX3目錄內的SAM檔有問題！"),
                          ("COMX3", {"ABCDEFGHIJ0LMNOPQRSTUV.TXT"}, "SAM檔檔名『ABCDEFGHIJ0LMNOPQRSTUV.TXT』不合法有問題！"),
                          ("COMX3", {"ABCDEFGHIJ9LMNOPQRSTUV.SAM"}, "正式環境不接受測試版雲端安全模組檔"),
                          ("300", {Good}, "輸入COM port不符合格式(1,2,3...256)！"),
                          ("5", {Good}, "Reader.dll檔案選取錯誤，無法變更讀卡機設定！")}
            SamFiles(rule.Item2)
            Ui.Run(Sub()
                       main.ComboBox2.Text = rule.Item1
                       main.TextBox2.Text = "small.dll"
                   End Sub)
            Ui.Messages.Clear()
            Ui.Click(main.Button6)
            ' Each rejection shows exactly one message box and leaves the config file byte for
            ' byte as it was.
            Assert.Equal(1, Ui.Messages.Count)
            Assert.StartsWith(rule.Item3, Ui.Messages(0))
            Assert.Equal(original, IO.File.ReadAllText(Config))
        Next

        ' A COMX port keeps the saved DLL path whatever TextBox2 holds.
        Ui.Run(Sub() main.ComboBox2.Text = "COMX3")
        ' The loop's last rule left a valid SAM file in the COMX3 folder, so this save passes
        ' every check.
        Ui.Messages.Clear()
        ' OK answers the confirmation box, which is then the only message shown.
        Ui.Answers.Enqueue(DialogResult.OK)
        Ui.Click(main.Button6)
        Assert.Equal({"確定變更讀卡機設定？"}, Ui.Messages.ToArray)
        ' Only the port tag changes; the small.dll still in TextBox2 is not written for a COMX
        ' port.
        Assert.Equal(original.Replace("<EII_Reader_Port>1<", "<EII_Reader_Port>COMX3<"), IO.File.ReadAllText(Config))
    End Sub

    <Fact>
    Public Sub Button6SavesANumericPortAndRestartsTheServiceAndButton7RestoresIt()
        IO.Directory.CreateDirectory("incoming")
        Dim dll As String = "C:\NHI\Reader\Reader.dll"
        ' New Byte(999) gives a 1000-byte reader DLL at a path other than ApRoot's Reader.dll.
        IO.File.WriteAllBytes(dll, New Byte(999) {})
        Dim original As String = IO.File.ReadAllText(Config)
        Dim main As EvmeVex.frmMain = Ui.OpenMain()
        ' The log's length is taken before the click, so the check below sees only the lines this
        ' save appends.
        Dim logBefore As Integer = ServiceLog().Length
        Ui.Run(Sub()
                   main.ComboBox2.Text = "5"
                   main.TextBox2.Text = dll
                   main.TextBox4.Text = "incoming"
               End Sub)
        Ui.Answers.Enqueue(DialogResult.OK)
        Ui.Click(main.Button6)

        Assert.Equal({"確定變更讀卡機設定？"}, Ui.Messages.ToArray)
        ' A numeric port writes three tags: the port, the upload folder from TextBox4 and the DLL
        ' path that replaces ApRoot's Reader.dll.
        Assert.Equal(original.Replace("<EII_Reader_Port>1<", "<EII_Reader_Port>5<").Replace(">upload<", ">incoming<").Replace(ApRoot & "Reader.dll<", dll & "<"), IO.File.ReadAllText(Config))
        ' The appended log must hold the stop line and then the start line, with the start line
        ' last.
        Assert.Matches("NHIEIIService stopped\n.*NHIEIIService started\n$", ServiceLog().Substring(logBefore))
        Assert.True(Running())

        Ui.Run(Sub()
                   main.ComboBox2.Text = "7"
                   main.TextBox2.Text = "other.dll"
                   main.TextBox4.Text = "elsewhere"
               End Sub)
        ' Button7 reloads the values last saved, not the edits just typed, so all three fields
        ' return to 5, the DLL path and "incoming".
        Ui.Click(main.Button7)
        Assert.Equal({"5", dll, "incoming"}, Ui.Run(Function() {main.ComboBox2.Text, main.TextBox2.Text, main.TextBox4.Text}))
    End Sub

    <Fact>
    Public Sub Button18KeepsTheUnfinishedJobsInANewDatabaseBesideABackupAndCleansUp()
        MonitorTests.AddJob("NHI_A00", "A00")
        MonitorTests.AddJob("NHI_B03", "B03", 1)
        MonitorTests.AddJob("NHI_A99", "A99", 2)
        ' A second detail row for NHI_B03 with DataSize 20 checks that a kept job keeps all of its
        ' detail rows.
        WorkFolder.Query("INSERT INTO NHI_EII_LOG_D VALUES ('NHI_B03','B03','" & Date.Now.ToString("yyyy/MM/dd HH:mm:ss") & "',20,0,'retry')")
        MonitorTests.AddJob("NHI_B05", "B05")
        ' NULL sizes on NHI_B05 check that the copy to the new database turns them into 0.
        WorkFolder.Query("UPDATE NHI_EII_LOG_M SET UploadGSize=NULL WHERE JobId='NHI_B05';UPDATE NHI_EII_LOG_D SET DataSize=NULL,DataGSize=NULL WHERE JobId='NHI_B05'")
        For Each job As String In {"NHI_A00", "NHI_B03", "NHI_A99"}
            ' Each job gets a definition file; after the reset only the files of the jobs still
            ' kept may remain.
            IO.File.WriteAllText(ApRoot & "NHI_AP\" & job & ".def.xml", "<def/>")
        Next
        ' The three logs from seven months ago must be deleted, and the three from five months ago
        ' must stay.
        Dim dated As String() = Logs(7).Concat(Logs(5)).ToArray
        For Each log As String In dated
            IO.File.WriteAllText(log, "old")
        Next
        Dim main As EvmeVex.frmMain = Ui.OpenMain()
        Ui.Run(Sub() main.CheckBox1.Checked = True)
        ' Yes answers the reset confirmation; the second message box is the reset report.
        Ui.Answers.Enqueue(DialogResult.Yes)
        Ui.Click(main.Button18)

        ' The backup is looked for among the current folder's file names, matched as the whole
        ' C:\... path followed by a 14-digit stamp and ".bak.mdb".
        Dim backups = IO.Directory.GetFiles(".").Select(Function(f) IO.Path.GetFileName(f)).Where(Function(f) Regex.IsMatch(f, "^C:\\NHI\\NHIEII\\NHI_EII\\NHI_EII\.\d{14}\.bak\.mdb$")).ToList
        Dim backup As String = Assert.Single(backups)
        ' The backup holds all four jobs, including the finished A99 job.
        Assert.Equal("NHI_A00,NHI_A99,NHI_B03,NHI_B05", WorkFolder.Run("sqlite3", """" & backup & """ ""SELECT group_concat(JobId) FROM (SELECT JobId FROM NHI_EII_LOG_M ORDER BY JobId)""").Trim)
        ' The new database keeps only the unfinished jobs; NHI_A99 is dropped.
        Assert.Equal("NHI_A00,NHI_B03,NHI_B05", WorkFolder.Query("SELECT group_concat(JobId) FROM (SELECT JobId FROM NHI_EII_LOG_M ORDER BY JobId)"))
        ' Sorted "JobId status size" strings show both details of NHI_B03 kept and NHI_B05's NULL
        ' DataSize stored as 0.
        Assert.Equal("NHI_A00 A00 10,NHI_B03 A00 10,NHI_B03 B03 20,NHI_B05 A00 0", WorkFolder.Query("SELECT group_concat(d) FROM (SELECT JobId||' '||JobStatus||' '||DataSize d FROM NHI_EII_LOG_D ORDER BY d)"))
        Assert.Equal({True, True, False}, {"NHI_A00", "NHI_B03", "NHI_A99"}.Select(Function(job) IO.File.Exists(ApRoot & "NHI_AP\" & job & ".def.xml")).ToArray)
        ' The first three entries come from seven months ago and are deleted; the last three come
        ' from five months ago and are kept.
        Assert.Equal({False, False, False, True, True, True}, dated.Select(Function(log) IO.File.Exists(log)).ToArray)
        Assert.True(Running())
        Assert.Equal(2, Ui.Messages.Count)
        ' The report counts 3 master rows and 4 detail rows, matching the two lists checked above.
        Assert.Equal("重置資料庫，從備份檔" & backup & "轉換到" & ApRoot & "NHI_EII.mdb。主要資料:3筆，Detail:4筆。", Ui.Messages(1))
        Assert.Equal("資料庫轉置完成..........", Ui.Run(Function() main.Label7.Text))
    End Sub

    <Fact>
    Public Sub Button18ShowsAFailedCopyOrAMissingNewDatabaseAsAFailureAndRestartsTheService()
        MonitorTests.AddJob("NHI_A99", "A99", 2)
        IO.File.WriteAllText(ApRoot & "NHI_AP\NHI_A99.def.xml", "<def/>")
        Dim main As EvmeVex.frmMain = Ui.OpenMain()
        Ui.Run(Sub() main.CheckBox1.Checked = True)
        ' After a failed reset, Button18 must be usable again, no definition file may be lost and
        ' the service must run; Label7 begins with the exception's type name.
        Dim reset = Sub(expected As String)
                        Ui.Answers.Enqueue(DialogResult.Yes)
                        Ui.Click(main.Button18)
                        Assert.StartsWith(expected, Ui.Run(Function() main.Label7.Text))
                        Assert.True(Ui.Run(Function() main.Button18.Enabled))
                        Assert.True(IO.File.Exists(ApRoot & "NHI_AP\NHI_A99.def.xml"))
                        Assert.True(Running())
                    End Sub
        ' A job that has not run yet has no run date, and its copy fails.
        WorkFolder.Query("INSERT INTO NHI_EII_LOG_M (JobId,JobStatus) VALUES ('NHI_UNRUN','A00')")
        reset("System.InvalidCastException")
        ' The service makes its database elsewhere, so no new NHI_EII.mdb stands.
        IO.File.WriteAllText(Config, IO.File.ReadAllText(Config).Replace("NHI_EII.mdb<", "NHI_EII_NEW.mdb<"))
        reset("System.IO.FileNotFoundException")
    End Sub

    <Fact>
    Public Sub GetButtonLogStagesADayWithoutItsSuffixedLogAndRejectsOtherText()
        Dim day As String = Date.Now.AddDays(-1).ToString("yyyyMMdd")
        ' Only the NHIEII_-prefixed log exists for yesterday; the suffixed log for that day is
        ' missing.
        IO.File.WriteAllText(ApRoot & "NHIEII_" & day & ".log", "log")
        Dim main As EvmeVex.frmMain = Ui.OpenMain()
        ' Each press clears the messages, clicks, and requires GetButton to be enabled again and
        ' exactly one message box, which it returns.
        Dim press = Function(text As String) As String
                        Ui.Messages.Clear()
                        Ui.Run(Sub() main.JobIDTextBox.Text = text)
                        Ui.Click(main.GetButton)
                        Assert.True(Ui.Run(Function() main.GetButton.Enabled))
                        Return Assert.Single(Ui.Messages)
                    End Function
        ' "logx" fails the id format check, while "log1" and "log" are taken as log requests
        ' below.
        Assert.Equal("JobID格式不正確！ ", press("logx"))

        ' Here the archive step stops at cscript.exe, a Windows program, after staging the files.
        Assert.Contains("ArchiveFolder.vbs", press("log1"))
        ' Staging copies yesterday's prefixed log and both config files into upload\DebugLog.
        For Each staged As String In {ApRoot & "NHIEII_" & day & ".log", ApRoot & "NHI_Config.XML", ApRoot & "NHI_AX_Config.XML"}
            Assert.True(IO.File.Exists("upload\DebugLog\" & New IO.FileInfo(staged).Name), staged)
        Next
        Assert.True(Running())

        ' With no service manager the service status cannot be read.
        Dim path As String = Environment.GetEnvironmentVariable("PATH")
        ' With PATH cut down to the system folders, sc.exe cannot be found, so the "log" request
        ' fails; the Finally restores PATH for the tests after this one.
        Environment.SetEnvironmentVariable("PATH", "/usr/bin:/bin")
        Try
            Assert.StartsWith("產生log失敗於", press("log"))
        Finally
            Environment.SetEnvironmentVariable("PATH", path)
        End Try
    End Sub
End Class
