' Program entry point: it refuses to start while another process with the same name runs,
' otherwise it enables visual styles and shows the form through OtherMethod.
Imports System.Net.Sockets
Imports System.Text.Encoding
Imports System.IO 'Streams, Files, etc.
Public Module Module1
    Public Function PrevInstance() As Boolean
        '檢查是否有前一個實體在執行...
        Dim procs() As Process = Process.GetProcessesByName(Process.GetCurrentProcess.ProcessName)
        ' The current process is in the list too, so an upper bound above 0 means another copy
        ' exists.
        If UBound(procs) > 0 Then Return True
        Return False
    End Function

    <STAThread()> _
    Sub Main()
        If PrevInstance() = True Then
            MsgBox("程式執行中，請檢查｢狀態區域｣!!")
            Return
        End If
        Application.EnableVisualStyles()

        OtherMethod.ShowDialog()
    End Sub
End Module
