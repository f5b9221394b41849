Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test gets a new instance, so every test starts with its own work folder, upload file and
''' zeroed failure and box counters.
''' </summary>
Public Class Form1ExchangeTests
    ''' <summary>
    ''' LayOut also makes this folder the current directory, so relative paths in Form1 and Query
    ''' resolve inside it.
    ''' </summary>
    Private ReadOnly folder As String = WorkFolder.LayOut()
    Private ReadOnly upload As String = Path.Combine(folder, "upload", "claim.XML")

    Public Sub New()
        ' The SEND and DOWNLOAD tests point at this file, so it has to exist before any exchange;
        ' the refusal test names a file that is never written.
        File.WriteAllText(upload, "<claim/>")
    End Sub

    ''' <summary>
    ''' Set on the UI thread and read only after Join returns, which orders the write before the
    ''' read.
    ''' </summary>
    Private failure As Exception
    Private boxesClosed As Integer

    ''' <summary>Shows one Form1 on its own UI thread, as OtherMethod shows it, and closes it once
    ''' shown; a message box it shows is closed as a user would, and counted.</summary>
    Private Function ShowForm() As Thread
        Dim ui As New Thread(Sub()
                                 ' The Windows Forms timer ticks on the UI thread while ShowDialog
                                 ' pumps messages, so it can close message boxes that Form1 opens
                                 ' modally during its start-up.
                                 Dim closer As New Windows.Forms.Timer With {.Interval = 200}
                                 AddHandler closer.Tick, Sub()
                                                             ' ToList takes a snapshot because closing a form
                                                             ' changes OpenForms during the loop.
                                                             For Each box As Windows.Forms.Form In Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form)().Where(Function(f) TypeOf f IsNot SendAApp.Form1).ToList()
                                                                 boxesClosed += 1
                                                                 box.Close()
                                                             Next
                                                         End Sub
                                 closer.Start()
                                 Try
                                     Using form As New SendAApp.Form1
                                         ' Closing on Shown makes ShowDialog return once start-up
                                         ' work has run, so the thread ends without user input.
                                         AddHandler form.Shown, Sub() form.Close()
                                         form.ShowDialog()
                                     End Using
                                 Catch ex As Exception
                                     failure = ex
                                 End Try
                                 closer.Stop()
                             End Sub)
        ui.IsBackground = True
        ' Windows Forms needs a single-threaded apartment; without it the form cannot be shown.
        ui.SetApartmentState(ApartmentState.STA)
        ui.Start()
        Return ui
    End Function

    ''' <summary>Plays the peer on 127.0.0.1:11000 for one Form1 (ShowForm),
    ''' and answers what came back after RD, decoded as UTF-16.</summary>
    Private Function Exchange(command As String) As String
        Dim listener As New TcpListener(IPAddress.Loopback, 11000)
        ' ReuseAddress lets the next test bind port 11000 again straight after this listener
        ' stops.
        listener.Server.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
        listener.Start()
        Try
            ' The listener is started first, so Form1's connection attempt finds it waiting.
            Dim ui As Thread = ShowForm()
            Using peer As Socket = listener.AcceptSocket()
                Dim rd(1) As Byte
                peer.ReceiveTimeout = 15000
                Assert.Equal(2, peer.Receive(rd))
                Assert.Equal("RD", Encoding.ASCII.GetString(rd))
                peer.Send(Encoding.ASCII.GetBytes(command))
                ' The answer is read only after the form has closed, so its reply is already in
                ' the socket buffer and the Available loop can drain it without blocking.
                Assert.True(ui.Join(30000), "Form1 did not close")
                Assert.Null(failure)
                Assert.Equal(0, boxesClosed)
                Dim answer As New List(Of Byte)
                Dim buffer(1023) As Byte
                Do While peer.Available > 0
                    Dim n As Integer = peer.Receive(buffer)
                    answer.AddRange(buffer.Take(n))
                Loop
                ' Encoding.Unicode is UTF-16 little-endian, so "A00" arrives as 6 bytes.
                Return Encoding.Unicode.GetString(answer.ToArray())
            End Using
        Finally
            listener.Stop()
        End Try
    End Function

    <Fact>
    Public Sub SendQueuesTheFileAndGetAnswersItsStatus()
        Dim jobId As String = Exchange("SEND|" & upload & "|claim.XML|03")
        Assert.Matches("^NHI_[0-9A-F]+$", jobId)
        ' The query joins the three columns with '|' into one value to compare.
        Assert.Equal("SendA|claim.XML|03", WorkFolder.Query("SELECT JobType||'|'||sPackName||'|'||sTypeCode FROM NHI_EII_LOG_M WHERE JobId='" & jobId & "'"))
        Assert.Equal("A00", Exchange("GET|" & jobId))
    End Sub

    <Fact>
    Public Sub SendRefusesAMissingFileOrABlankName()
        ' A missing file and a blank package name both get the same refusal text.
        Assert.Equal("檔名錯誤", Exchange("SEND|" & Path.Combine(folder, "none.XML") & "|none.XML|03"))
        Assert.Equal("檔名錯誤", Exchange("SEND|" & upload & "||03"))
    End Sub

    <Fact>
    Public Sub DownloadQueuesAJob()
        Dim jobId As String = Exchange("DOWNLOAD|" & upload & "|claim.XML|03|2024")
        Assert.Matches("^NHI_[0-9A-F]+$", jobId)
        Assert.Equal("Download|NHI_Download 2024", WorkFolder.Query("SELECT m.JobType||'|'||d.Remark FROM NHI_EII_LOG_M m JOIN NHI_EII_LOG_D d ON d.JobId=m.JobId WHERE m.JobId='" & jobId & "'"))
    End Sub

    <Fact>
    Public Sub WithNoPeerTheErrorIsShownAndTheFormStillOpens()
        ' No listener is bound, so the connection fails; the error box must appear exactly once
        ' and the form must still open and close.
        Dim ui As Thread = ShowForm()
        Assert.True(ui.Join(30000), "Form1 did not close")
        Assert.Null(failure)
        Assert.Equal(1, boxesClosed)
    End Sub
End Class
