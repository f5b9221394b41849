Imports Xunit

''' <summary>The job commands of the paused grid, GetButton and the component buttons.</summary>
Public Class CommandTests
    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so WorkFolder.LayOut runs before
    ''' every test here and no test sees jobs or settings left by another.
    ''' </summary>
    Public Sub New()
        WorkFolder.LayOut()
    End Sub

    ''' <summary>
    ''' Reads the status straight from the log database, so the asserts check what the key commands
    ''' wrote rather than what the grid happens to show.
    ''' </summary>
    Private Shared Function Status(jobId As String) As String
        Return WorkFolder.Query("SELECT JobStatus FROM NHI_EII_LOG_M WHERE JobId = '" & jobId & "'")
    End Function

    ''' <summary>Pauses the grid, selects the rows of these jobs and presses the key.</summary>
    Private Shared Sub PressOnRows(main As EvmeVex.frmMain, key As Keys, answer As DialogResult, ParamArray jobIds() As String)
        ' Every caller adds exactly three jobs and shows them all, so waiting for three rows makes
        ' sure the selection below can find each requested job.
        Assert.True(Ui.WaitFor(Function() main.DataMain.Rows.Count = 3))
        ' The grid is paused first, so the polling refresh cannot rebuild the rows and drop the
        ' selection between selecting and pressing.
        Ui.Click(main.Button2)
        Ui.Run(Sub()
                   For Each row As DataGridViewRow In main.DataMain.Rows
                       ' Cell 5 holds the JobId, so only the named jobs end up selected and every
                       ' other row is cleared.
                       row.Selected = jobIds.Contains(row.Cells(5).Value)
                   Next
               End Sub)
        ' The answer is queued before the key press, so Ui's box timer answers the command's
        ' confirmation box with it instead of the default OK.
        Ui.Answers.Enqueue(answer)
        Ui.Press(main.DataMain, key)
        ' Button2 is back to its unpaused caption, so the key command resumes the grid when it
        ' finishes.
        Assert.Equal("畫面暫停", Ui.Run(Function() main.Button2.Text))
    End Sub

    <Fact>
    Public Sub DeleteAbandonsAndInsertRequeuesTheSelectedJobs()
        MonitorTests.AddJob("NHI_FAILED", "A98")
        MonitorTests.AddJob("NHI_DONE", "A99")
        MonitorTests.AddJob("NHI_WAITING", "A00")
        Dim main As EvmeVex.frmMain = Ui.OpenMain()
        Ui.Run(Sub() main.RadioButton4.Checked = True)
        ' Answering No to the confirmation must leave the selected job untouched at A00.
        PressOnRows(main, Keys.Delete, DialogResult.No, "NHI_WAITING")
        Assert.Equal("A00", Status("NHI_WAITING"))
        PressOnRows(main, Keys.Delete, DialogResult.Yes, "NHI_WAITING", "NHI_FAILED")
        ' Both selected jobs become F10, whatever their earlier status (A00 or A98), while the
        ' unselected A99 job keeps its status.
        Assert.Equal({"F10", "F10", "A99"}, {Status("NHI_WAITING"), Status("NHI_FAILED"), Status("NHI_DONE")})
        Assert.Contains(Ui.Messages, Function(m) m.StartsWith("將不再執行任務編號 NHI_"))
        ' All three rows are selected, but only the two F10 jobs go back to A00, so a finished A99
        ' job is never requeued.
        PressOnRows(main, Keys.Insert, DialogResult.Yes, "NHI_WAITING", "NHI_DONE", "NHI_FAILED")
        Assert.Equal({"A00", "A00", "A99"}, {Status("NHI_WAITING"), Status("NHI_FAILED"), Status("NHI_DONE")})
    End Sub

    <Fact>
    Public Sub GetButtonAsksSendAAppOrExplainsTheInput()
        IO.File.WriteAllText("upload/a.xml", "<a/>")
        ' A job queued through the component has a valid id and an A00 status, which GetButton
        ' writes back into JobIDTextBox.
        Dim jobId As String = New NHI_EII_DLLLib.NHI_EII().NHI_SendA("upload/a.xml", "a.xml", "01")
        Dim main As EvmeVex.frmMain = Ui.OpenMain()
        ' For the real job id the text box is checked, and for every other input the single
        ' message box is checked; "log" and "log3" fail because DWDirTextBox names a folder that
        ' does not exist, and "JOB_1" and "ab" fail the id format.
        For Each entry In {(jobId, "A00"), ("log", "抓取log目錄設定有誤！ "), ("log3", "抓取log目錄設定有誤！ "), ("JOB_1", "JobID格式不正確！ "), ("ab", "JobID格式不正確！ ")}
            Ui.Messages.Clear()
            Ui.Run(Sub()
                       main.DWDirTextBox.Text = "missing"
                       main.JobIDTextBox.Text = entry.Item1
                   End Sub)
            Ui.Click(main.GetButton)
            Assert.Equal(entry.Item2, If(entry.Item1 = jobId, Ui.Run(Function() main.JobIDTextBox.Text), Ui.Messages.Single))
        Next
        ' Ends any SendAApp.exe process left running by the job-id case, so it does not outlast
        ' the test.
        WorkFolder.Run("pkill", "-f SendAApp.exe")
    End Sub

    <Fact>
    Public Sub ComponentButtonsShowTheAnswer()
        MonitorTests.AddJob("NHI_SHOWN", "B03")
        Dim main As EvmeVex.frmMain = Ui.OpenMain()
        Ui.Run(Sub() main.JobIDTextBox.Text = "NHI_SHOWN")
        Ui.Click(main.Button16)
        Assert.Equal("B03", Ui.Run(Function() main.JobIDTextBox.Text))
        Ui.Click(main.Button17)
        ' AddJob wrote one master row and one detail row, hence "1 jobs, 1 details" in the answer
        ' EIIResetDB builds.
        Assert.Equal("0:1 jobs, 1 details deleted", Ui.Run(Function() main.JobIDTextBox.Text))
        Assert.Equal("0", WorkFolder.Query("SELECT count(*) FROM NHI_EII_LOG_M"))
        ' The service is stopped first, so Button14's start answers "0" rather than the code for
        ' an already running service.
        WorkFolder.Run("sc.exe", "stop NHIEIIService")
        Ui.Click(main.Button14)
        Assert.Equal("0", Ui.Run(Function() main.JobIDTextBox.Text))
        Assert.Contains("RUNNING", WorkFolder.Run("sc.exe", "query NHIEIIService"))
    End Sub

    <Fact>
    Public Sub APipeClientThatNeverConnectedDisposes()
        ' The client never connected, yet it must dispose without throwing and then report that it
        ' is not connected.
        Dim client As New EvmeVex.PipeClient("\\.\pipe\EvmeVex")
        client.Dispose()
        Assert.False(client.IsConnected)
    End Sub
End Class
