' Stand-in for System.ServiceProcess.ServiceController, which throws NotImplementedException under
' Mono: compiled into EvmeVex from source. It controls the service through sc.exe on PATH (the
' service manager's stand-in in stubs/), as Windows' service manager would.
Imports System.Text.RegularExpressions
Namespace Global.System.ServiceProcess

    Public Enum ServiceControllerStatus
        Stopped = 1
        StartPending = 2
        StopPending = 3
        Running = 4
        ContinuePending = 5
        PausePending = 6
        Paused = 7
    End Enum

    Public Class ServiceController
        Implements IDisposable
        Private ReadOnly serviceName As String

        Public Sub New(name As String)
            serviceName = name
        End Sub

        Public ReadOnly Property Status As ServiceControllerStatus
            Get
                Dim output As String = Sc("query")
                Dim state As Match = Regex.Match(output, "STATE\s*:\s*(\d+)")
                Return CType(CInt(state.Groups(1).Value), ServiceControllerStatus)
            End Get
        End Property

        Public Sub Start()
            Sc("start")
        End Sub

        Public Sub [Stop]()
            Sc("stop")
        End Sub

        ''' <summary>Nothing to release: each call runs sc.exe to its end.</summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

        Public Sub WaitForStatus(desiredStatus As ServiceControllerStatus, timeout As TimeSpan)
            Dim watch As Stopwatch = Stopwatch.StartNew
            While Status <> desiredStatus
                If watch.Elapsed > timeout Then Throw New TimeoutException("Time out has expired and the operation has not been completed.")
                Threading.Thread.Sleep(250)
            End While
        End Sub

        ''' <summary>Runs sc.exe; a failure (unknown service, wrong state) throws with its output.</summary>
        Private Function Sc(command As String) As String
            Dim info As New ProcessStartInfo("sc.exe", command & " " & serviceName) With {.UseShellExecute = False, .RedirectStandardOutput = True}
            Using p As Process = Process.Start(info)
                Dim output As String = p.StandardOutput.ReadToEnd()
                p.WaitForExit()
                If p.ExitCode <> 0 Then Throw New InvalidOperationException("Cannot " & command & " service " & serviceName & ": " & output)
                Return output
            End Using
        End Function
    End Class

End Namespace
