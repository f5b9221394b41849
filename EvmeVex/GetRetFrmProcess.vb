Imports System.Net
Imports System.Net.Sockets

Module ProcessExchange
    ''' <summary>
    ''' Runs one command through the helper program &lt;name&gt;App.exe beside this one, e.g. ("SendA",
    ''' "GET|NHI_…"): listens on 127.0.0.1:11000, starts the helper, accepts its connection, reads its
    ''' RD, sends the message and returns its one answer (UTF-16). The helper stays open; the callers
    ''' end it.
    ''' </summary>
    Public Function GetRetFrmProcess(ByVal name As String, ByVal message As String) As String
        Dim listener As New TcpListener(IPAddress.Loopback, 11000)
        Dim buffer(4095) As Byte
        Dim count As Integer
        listener.Server.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReuseAddress, True)
        listener.Start()
        Try
            Process.Start(IO.Path.Combine(IO.Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly.Location), name & "App.exe"))
            Dim waited As Stopwatch = Stopwatch.StartNew
            While Not listener.Pending
                If waited.Elapsed.TotalSeconds > 30 Then Throw New TimeoutException(name & "App.exe did not connect to 127.0.0.1:11000")
                Threading.Thread.Sleep(100)
            End While
            Using client As TcpClient = listener.AcceptTcpClient()
                Dim stream As NetworkStream = client.GetStream()
                stream.ReadTimeout = 30000
                stream.Read(buffer, 0, buffer.Length)
                Dim data() As Byte = Text.Encoding.ASCII.GetBytes(message)
                stream.Write(data, 0, data.Length)
                count = stream.Read(buffer, 0, buffer.Length)
                Return Text.Encoding.Unicode.GetString(buffer, 0, count)
            End Using
        Finally
            listener.Stop()
        End Try
    End Function
End Module
