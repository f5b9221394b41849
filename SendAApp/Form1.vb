Imports NHI_EII_DLLLib
Public Class Form1
    Declare Sub Sleep Lib "Kernel32.dll" (ByVal Interval As Long)
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim strRequest, strResult As String
        Dim intI, intJ As Integer
        Dim bytes(1024) As [Byte]
        Dim strFields() As String
        ' The peer must already be listening on loopback port 11000, since the endpoint is built
        ' from the first resolved address.
        Dim lstIP As System.Net.IPHostEntry = System.Net.Dns.Resolve("127.0.0.1")
        Dim ipAddr As System.Net.IPAddress = lstIP.AddressList(0)
        Dim localEndPoint As New System.Net.IPEndPoint(ipAddr, 11000)

        Dim NHI As New NHI_EII_DLLLib.NHI_EII()

        ' The connect attempt is made only after a fixed 1500 ms pause.
        System.Threading.Thread.Sleep(1500)
        Dim sender1 As New System.Net.Sockets.Socket(System.Net.Sockets.AddressFamily.InterNetwork, System.Net.Sockets.SocketType.Stream, System.Net.Sockets.ProtocolType.Tcp)
        sender1.SetSocketOption(System.Net.Sockets.SocketOptionLevel.Socket, System.Net.Sockets.SocketOptionName.ReuseAddress, True)

        ' If the connection fails, the message is shown and the handler returns with the socket
        ' closed, so the form still opens with nothing done.
        Try
            sender1.Connect(localEndPoint)
        Catch ex As Exception
            MsgBox(ex.Message)
            sender1.Close()
            Exit Sub
        End Try
        Dim data() As Byte

        ' The request is read with a single Receive into a 1025-byte buffer (bytes(1024) holds
        ' indexes 0 to 1024) and decoded as ASCII.
        data = System.Text.Encoding.ASCII.GetBytes("RD")
        intI = sender1.Send(data)
        intJ = sender1.Receive(bytes)
        strRequest = System.Text.Encoding.ASCII.GetString(bytes, 0, intJ)

        ' For example, "SEND|C:\a.txt|X|Y" gives fields SEND, C:\a.txt, X, Y; field 1 must be an
        ' existing file and field 2 must not be empty.
        strFields = strRequest.Split("|")
        If strFields(0) = "SEND" Then
            If System.IO.File.Exists(strFields(1)) And strFields(2) <> "" Then
                strResult = NHI.NHI_SendA(strFields(1), strFields(2), strFields(3), "", CType(337, NHI_EII_DLLLib.NHI_OpMethod))
                ' Replies are encoded as UTF-16, two bytes per character, unlike the ASCII
                ' request.
                Dim accept As Byte() = System.Text.Encoding.Unicode.GetBytes(strResult)
                intI = sender1.Send(accept)
            Else
                Dim accept As Byte() = System.Text.Encoding.Unicode.GetBytes("檔名錯誤")
                intI = sender1.Send(accept)
            End If
        End If
        ' DOWNLOAD reads five fields (0 to 4), one more than SEND.
        If strFields(0) = "DOWNLOAD" Then
            If System.IO.File.Exists(strFields(1)) And strFields(2) <> "" Then
                strResult = NHI.NHI_Download(strFields(1), strFields(2), strFields(3), strFields(4), "", CType(337, NHI_EII_DLLLib.NHI_OpMethod))
                Dim accept As Byte() = System.Text.Encoding.Unicode.GetBytes(strResult)
                intI = sender1.Send(accept)
            Else
                Dim accept As Byte() = System.Text.Encoding.Unicode.GetBytes("檔名錯誤")
                intI = sender1.Send(accept)
            End If
        End If
        ' GET passes field 1 as it stands, with no file check.
        If strFields(0) = "GET" Then
            strResult = NHI.NHI_Get(strFields(1))
            Dim accept As Byte() = System.Text.Encoding.Unicode.GetBytes(strResult)
            intI = sender1.Send(accept)
        End If
        ' Any first field other than the three commands gets no reply before the socket closes.
        sender1.Close()

    End Sub

End Class
