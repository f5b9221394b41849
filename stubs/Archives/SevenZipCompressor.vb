' Stand-in for SevenZipSharp's SevenZipCompressor: hands on to 7zz (7-Zip's command line).

Imports System.IO

Namespace SevenZip

    Public Enum CompressionMode
        Create
        Append
    End Enum

    Public Enum OutArchiveFormat
        SevenZip
    End Enum

    Public Class SevenZipCompressor

        Public Property CompressionMode As CompressionMode = CompressionMode.Create
        Public Property TempFolderPath As String
        Public Property ArchiveFormat As OutArchiveFormat = OutArchiveFormat.SevenZip

        ' Packs the folder's contents under their paths relative to the folder.
        Public Sub CompressDirectory(directory As String, archiveName As String)
            Dim archive As String = Path.GetFullPath(archiveName)
            StartArchive(archive)
            Run(archive, {"*"}, Path.GetFullPath(directory))
        End Sub

        ' Packs each file under its file name alone.
        Public Sub CompressFiles(archiveName As String, ParamArray fileFullNames() As String)
            Dim archive As String = Path.GetFullPath(archiveName)
            StartArchive(archive)
            For Each folder In fileFullNames.Select(Function(f) Path.GetFullPath(f)).GroupBy(Function(f) Path.GetDirectoryName(f))
                Run(archive, folder.Select(Function(f) Path.GetFileName(f)), folder.Key)
            Next
        End Sub

        ' Create starts from an empty archive; Append adds to the one there.
        Private Sub StartArchive(archive As String)
            If CompressionMode = CompressionMode.Create AndAlso File.Exists(archive) Then File.Delete(archive)
        End Sub

        Private Sub Run(archive As String, names As IEnumerable(Of String), workingDirectory As String)
            Dim arguments As New List(Of String) From {"a", "-t7z", "-y"}
            If Not String.IsNullOrEmpty(TempFolderPath) Then arguments.Add("-w" & TempFolderPath)
            arguments.Add(archive)
            arguments.Add("--")
            arguments.AddRange(names)
            ExternalTool.Run("7zz", arguments, workingDirectory)
        End Sub

    End Class

End Namespace
