' Test helper shared by the test projects (linked into each): lays out a fresh working folder with
' stubs/layout.sh, makes it the current folder and puts stubs/ on PATH, as the start scripts do.
Public Module WorkFolder
    Public Function RepoRoot() As String
        Dim dir As String = AppDomain.CurrentDomain.BaseDirectory
        While Not IO.Directory.Exists(IO.Path.Combine(dir, "stubs"))
            dir = IO.Path.GetDirectoryName(dir.TrimEnd("/"c))
        End While
        Return dir
    End Function

    Public Function Run(file As String, arguments As String) As String
        Dim info As New ProcessStartInfo(file, arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using p As Process = Process.Start(info)
            Dim output As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return output
        End Using
    End Function

    Public Function LayOut() As String
        Dim stubs As String = IO.Path.Combine(RepoRoot(), "stubs")
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath, "work-" & Guid.NewGuid.ToString("N"))
        If Not Environment.GetEnvironmentVariable("PATH").StartsWith(stubs) Then
            Environment.SetEnvironmentVariable("PATH", stubs & ":" & Environment.GetEnvironmentVariable("PATH"))
        End If
        Run(IO.Path.Combine(stubs, "layout.sh"), folder)
        IO.Directory.SetCurrentDirectory(folder)
        Return folder
    End Function

    ''' <summary>One value from the log database of the current working folder.</summary>
    Public Function Query(sql As String) As String
        Return Run("sqlite3", """C:\NHI\NHIEII\NHI_EII\NHI_EII.mdb"" """ & sql.Replace("""", "\""") & """").Trim
    End Function
End Module
