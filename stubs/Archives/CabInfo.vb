' Stand-in for the cabinet library's CabInfo: hands on to gcab. As in the library, each Pack or
' PackFiles call creates the cabinet anew with only the files of that call.

Imports System.IO

Namespace Microsoft.Deployment.Compression.Cab

    Public Class CabInfo

        Private ReadOnly cabPath As String

        Public Sub New(path As String)
            cabPath = IO.Path.GetFullPath(path)
        End Sub

        ' Packs every file of the folder under its path relative to the folder.
        Public Sub Pack(sourceDirectory As String, includeSubdirectories As Boolean, compLevel As CompressionLevel, progressHandler As EventHandler(Of EventArgs))
            Dim root As String = Path.GetFullPath(sourceDirectory).TrimEnd(Path.DirectorySeparatorChar)
            Dim scope As SearchOption = If(includeSubdirectories, SearchOption.AllDirectories, SearchOption.TopDirectoryOnly)
            Dim added As New List(Of KeyValuePair(Of String, String))
            For Each source As String In Directory.GetFiles(root, "*", scope)
                added.Add(New KeyValuePair(Of String, String)(source.Substring(root.Length + 1), source))
            Next
            Create(added, compLevel <> CompressionLevel.None)
        End Sub

        ' Packs sourceFileNames(i) under the name fileNames(i); with no sourceDirectory the source
        ' names are paths.
        Public Sub PackFiles(sourceDirectory As String, sourceFileNames As IList(Of String), fileNames As IList(Of String))
            If sourceFileNames.Count <> fileNames.Count Then
                Throw New ArgumentException("sourceFileNames and fileNames differ in length.")
            End If
            Dim added As New List(Of KeyValuePair(Of String, String))
            For i As Integer = 0 To sourceFileNames.Count - 1
                Dim source As String = sourceFileNames(i)
                If sourceDirectory IsNot Nothing Then source = Path.Combine(sourceDirectory, source)
                added.Add(New KeyValuePair(Of String, String)(fileNames(i), source))
            Next
            Create(added, True)
        End Sub

        ' Entries are stored name -> source file. Names compare without case, as in a cabinet.
        Private Sub Create(added As List(Of KeyValuePair(Of String, String)), useCompression As Boolean)
            Dim names As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            For Each entry In added
                If Not names.Add(entry.Key) Then
                    ' The zh-TW framework message for a repeated key: the caller matches this text.
                    Throw New ArgumentException("已經加入含有相同索引鍵的項目。")
                End If
            Next
            Write(added, useCompression)
        End Sub

        ' Copies the sources under their stored names into a staging folder and runs gcab there.
        Private Sub Write(all As List(Of KeyValuePair(Of String, String)), useCompression As Boolean)
            Dim staging As String = Path.Combine(Path.GetTempPath(), "cabstage_" & Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(staging)
            Try
                For Each entry In all
                    Dim target As String = Path.Combine(staging, entry.Key)
                    Directory.CreateDirectory(Path.GetDirectoryName(target))
                    File.Copy(entry.Value, target)
                Next
                Dim arguments As New List(Of String) From {"-c"}
                If useCompression Then arguments.Add("-z")
                arguments.Add(cabPath)
                arguments.AddRange(all.Select(Function(e) e.Key))
                If File.Exists(cabPath) Then File.Delete(cabPath)
                ExternalTool.Run("gcab", arguments, staging)
            Finally
                Directory.Delete(staging, True)
            End Try
        End Sub

    End Class

End Namespace
