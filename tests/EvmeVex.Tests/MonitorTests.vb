Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>The main window's load, job monitor and connection probes.</summary>
Public Class MonitorTests
    ''' <summary>
    ''' xUnit creates a fresh instance for each test, so the work folder is laid out anew before
    ''' every test.
    ''' </summary>
    Public Sub New()
        WorkFolder.LayOut()
    End Sub

    ''' <summary>
    ''' This is the same path NHI_EII.ConfigFile names, so editing it here changes both the settings
    ''' the window loads and the log database the component opens.
    ''' </summary>
    Public Const Config As String = "C:\NHI\NHIEII\NHI_EII\NHI_Config.XML"

    ''' <summary>A job as the service leaves it: master and detail rows, run days ago.</summary>
    Public Shared Sub AddJob(jobId As String, status As String, Optional daysAgo As Integer = 0)
        ' The run date is written as text; for example, with daysAgo = 3 it is three days before
        ' now, which is what the date filters below rely on.
        Dim run As String = Date.Now.AddDays(-daysAgo).ToString("yyyy/MM/dd HH:mm:ss")
        ' The detail row is filled by column order (JobId, JobStatus, LogDT, DataSize, DataGSize,
        ' Remark) and always gets A00 and size 10, whatever status the master row has.
        WorkFolder.Query("INSERT INTO NHI_EII_LOG_M (JobId,JobStatus,RunDT,UpdateDT,CreateDT,UploadSize,UploadGSize,sPackName) VALUES ('" & jobId & "','" & status & "','" & run & "','" & run & "','" & run & "',0,0,'" & jobId & ".xml');" &
                         "INSERT INTO NHI_EII_LOG_D VALUES ('" & jobId & "','A00','" & run & "',10,0,'')")
    End Sub

    Private Shared Function Rows(main As EvmeVex.frmMain) As Integer
        ' The row count is read through Ui.Run, on the UI thread that owns the grid.
        Return Ui.Run(Function() main.DataMain.Rows.Count)
    End Function

    <Fact>
    Public Sub LoadReadsTheConfigAndListsTheQueuedJobs()
        IO.Directory.CreateDirectory("incoming")
        ' The reader port 1 becomes 7 and the upload folder becomes "incoming", which the asserts
        ' then expect in ComboBox2, TextBox4 and DWDirTextBox.
        IO.File.WriteAllText(Config, IO.File.ReadAllText(Config).Replace("<EII_Reader_Port>1<", "<EII_Reader_Port>7<").Replace(">upload<", ">incoming<"))
        IO.File.WriteAllText("upload/a.xml", "<a/>")
        Dim component As New NHI_EII_DLLLib.NHI_EII
        Dim jobId As String = component.NHI_SendA("upload/a.xml", "a.xml", "01")
        ' The same file is queued twice under different pack names, which gives two A00 jobs and
        ' so two rows with none completed.
        component.NHI_SendA("upload/a.xml", "b.xml", "01")
        Dim main As EvmeVex.frmMain = Ui.OpenMain()
        Assert.Empty(Ui.Messages)
        Assert.True(Ui.WaitFor(Function() Rows(main) = 2 AndAlso main.Label32.Text = "總數：2"))
        Assert.Contains(jobId, Ui.Run(Function() main.DataMain.Rows.Cast(Of DataGridViewRow).Select(Function(row) row.Cells(5).Value).ToList))
        Assert.Equal({"7", "incoming", "incoming", "完成：0"}, Ui.Run(Function() {main.ComboBox2.Text, main.TextBox4.Text, main.DWDirTextBox.Text, main.Label31.Text}))
        ' Loading the window writes a day log named by today's date in yyyy-MM-dd form.
        Assert.True(IO.File.Exists("C:\NHI\NHIEII\" & Date.Now.ToString("yyyy-MM-dd") & ".log"))
    End Sub

    <Fact>
    Public Sub EachFilterShowsItsRowsAndCounts()
        AddJob("NHI_TODAY", "A00")
        AddJob("NHI_TODAY_DONE", "A99")
        AddJob("NHI_3DAYS", "B03", 3)
        AddJob("NHI_20DAYS_DONE", "A99", 20)
        Dim main As EvmeVex.frmMain = Ui.OpenMain()
        Assert.True(Ui.WaitFor(Function() Rows(main) = 2))
        ' Each tuple holds a filter button, the rows it shows and its completed count; only
        ' RadioButton4 shows the 20-day-old job, and RadioButton1 shows two rows but counts none
        ' of them completed.
        For Each choice In {(main.RadioButton2, 2, "完成：1"), (main.RadioButton3, 3, "完成：1"), (main.RadioButton4, 4, "完成：2"), (main.RadioButton1, 2, "完成：0")}
            Ui.Run(Sub() choice.Item1.Checked = True)
            Assert.True(Ui.WaitFor(Function() Rows(main) = choice.Item2 AndAlso main.Label31.Text = choice.Item3 AndAlso main.Label32.Text = "總數：" & choice.Item2), choice.Item1.Name)
        Next
    End Sub

    <Fact>
    Public Sub PausedGridKeepsItsRowsUntilResumed()
        AddJob("NHI_FIRST", "A00")
        Dim main As EvmeVex.frmMain = Ui.OpenMain()
        Assert.True(Ui.WaitFor(Function() Rows(main) = 1))
        Ui.Click(main.Button2)
        Assert.Equal("畫面繼續", Ui.Run(Function() main.Button2.Text))
        AddJob("NHI_SECOND", "A00")
        ' The wait gives polling several seconds to find the second job; a paused grid must still
        ' show only the first.
        Threading.Thread.Sleep(4500)
        Assert.Equal(1, Rows(main))
        Ui.Click(main.Button2)
        Assert.True(Ui.WaitFor(Function() Rows(main) = 2))
        ' Escape on the paused grid must not resume it, so the caption stays the same.
        Ui.Press(main.DataMain, Keys.Escape)
        Assert.Equal("畫面繼續", Ui.Run(Function() main.Button2.Text))
    End Sub

    <Fact>
    Public Sub PollingGoesOnAfterTheDatabaseWasAwayForAMoment()
        AddJob("NHI_1", "A00")
        Dim main As EvmeVex.frmMain = Ui.OpenMain()
        Assert.True(Ui.WaitFor(Function() Rows(main) = 1))
        ' As while Button18 renames it and the service makes a new one.
        Const Db As String = "C:\NHI\NHIEII\NHI_EII\NHI_EII.mdb"
        ' While the database file is away, polls fail; once it is back, the new job must still
        ' appear, which proves the poll thread outlived the failure.
        IO.File.Move(Db, "away.mdb")
        Threading.Thread.Sleep(3000)
        IO.File.Move("away.mdb", Db)
        AddJob("NHI_2", "A00")
        Assert.True(Ui.WaitFor(Function() Rows(main) = 2))
    End Sub

    <Fact>
    Public Sub ProbesShowOkWhereAListenerAnswersAndNgElsewhere()
        ' Only the probe aimed at loopback port 12100 gets an answer, so one label shows OK in
        ' green and the other shows NG in red.
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 12100)
        listener.Start()
        Try
            Dim main As EvmeVex.frmMain = Ui.OpenMain()
            Assert.True(Ui.WaitFor(Function() main.Label14.Text = "OK" AndAlso main.Label15.Text = "NG"))
            Assert.Equal({Drawing.Color.Green, Drawing.Color.Red}, Ui.Run(Function() {main.Label14.ForeColor, main.Label15.ForeColor}))
        Finally
            listener.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub ConfigRulesWarnAndSaveKeepsOtherTags()
        ' The reader port tag is dropped, which draws the warning about an unset COM port, and the
        ' UploadPath tags are reshaped so that no upload folder is read.
        Dim xml As String = IO.File.ReadAllText(Config).Replace("<EII_Reader_Port>1</EII_Reader_Port>", "").Replace("<UploadPath>upload</UploadPath>", "</UploadPath><UploadPath>upload")
        IO.File.WriteAllText(Config, xml)
        ' A DLL_Version of 49 in the AX config draws the old-version warning.
        IO.File.WriteAllText("C:\NHI\NHIEII\NHI_EII\NHI_AX_Config.XML", "<NHI_EII><DLL_Version>49</DLL_Version></NHI_EII>")
        Dim main As EvmeVex.frmMain = Ui.OpenMain()
        Assert.Contains(Ui.Messages, Function(m) m.StartsWith("讀卡機COM port尚未設定"))
        Assert.Contains(Ui.Messages, Function(m) m.Contains("版本過舊"))
        Assert.Equal("", Ui.Run(Function() main.TextBox4.Text))
        Ui.Run(Sub() main.Save_Cfg_Xml())
        ' Saving keeps every other tag exactly as it stands, the reshaped UploadPath included, and
        ' only appends an empty reader port tag before the closing root tag.
        Assert.Equal(xml.Replace("</NHI_EII>", "<EII_Reader_Port></EII_Reader_Port></NHI_EII>"), IO.File.ReadAllText(Config))
    End Sub
End Class
