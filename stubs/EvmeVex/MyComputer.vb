' Stand-in for the parts of My.Computer.FileSystem that fail under Mono, where there are no drive
' letters and "\" is an ordinary file-name character: compiled into EvmeVex, it shadows FileSystem
' with the members the code calls, keeping Windows' meaning of a backslash path.
Namespace My

    Partial Friend Class MyComputer
        Public Shadows ReadOnly Property FileSystem As New WindowsFileSystem
    End Class

    Friend Class WindowsFileSystem
        ''' <summary>"C:\" is the drive that holds the working folder.</summary>
        Public Function GetDriveInfo(drive As String) As IO.DriveInfo
            Dim here As String = IO.Directory.GetCurrentDirectory
            Return IO.DriveInfo.GetDrives.Where(Function(d) here.StartsWith(d.Name)).OrderBy(Function(d) d.Name.Length).Last
        End Function

        ''' <summary>Renames a file within its folder; a backslash path's folder ends at its last "\".</summary>
        Public Sub RenameFile(file As String, newName As String)
            Dim target As String = file.Substring(0, file.LastIndexOfAny({"\"c, "/"c}) + 1) & newName
            If IO.File.Exists(target) Then Throw New IO.IOException("Could not complete operation since a file already exists in this path '" & target & "'.")
            IO.File.Move(file, target)
        End Sub

        ''' <summary>Deletes a file; as on Windows, a doubled "\" in the path counts once.</summary>
        Public Sub DeleteFile(file As String)
            While file.Contains("\\")
                file = file.Replace("\\", "\")
            End While
            If Not IO.File.Exists(file) Then Throw New IO.FileNotFoundException("Could not find file '" & file & "'.", file)
            IO.File.Delete(file)
        End Sub
    End Class

End Namespace
