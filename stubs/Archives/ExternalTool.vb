' Helper for the archive stand-ins: runs a command-line archiver (gcab, 7zz) and fails with its output.

Imports System.Diagnostics
Imports System.Text

Friend Module ExternalTool

    ' Runs the tool in the given working folder and waits for it; a non-zero exit code throws
    ' with everything the tool wrote.
    Friend Sub Run(toolName As String, arguments As IEnumerable(Of String), workingDirectory As String)
        Dim info As New ProcessStartInfo(toolName, String.Join(" ", arguments.Select(Function(a) Quote(a))))
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        info.RedirectStandardError = True
        info.WorkingDirectory = workingDirectory
        Using p As Process = Process.Start(info)
            Dim stdout = p.StandardOutput.ReadToEndAsync()
            Dim stderr = p.StandardError.ReadToEndAsync()
            p.WaitForExit()
            If p.ExitCode <> 0 Then
                Throw New InvalidOperationException(toolName & " failed (exit code " & p.ExitCode & "): " &
                                                    stderr.Result.Trim() & " " & stdout.Result.Trim())
            End If
        End Using
    End Sub

    ' Quotes one argument for Mono, which splits the command line the way a POSIX shell reads
    ' double quotes: a backslash escapes \, ", $ and `. File names here may hold backslashes.
    Private Function Quote(argument As String) As String
        Dim sb As New StringBuilder("""")
        For Each c As Char In argument
            If c = "\"c OrElse c = """"c OrElse c = "$"c OrElse c = "`"c Then sb.Append("\"c)
            sb.Append(c)
        Next
        sb.Append(""""c)
        Return sb.ToString()
    End Function

End Module
