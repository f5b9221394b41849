' Exposes a COM-visible class that prepares files in the temp folder and hands them to a
' late-bound COM object created in the constructor, whose NHI_SendA method takes a path, a name
' and a type code. fileUpload copies one file under a new name and sends it. cabUpload and
' sevenZipUpload take comma-separated file and name lists of equal length and pack them into one
' archive, adding whole folders for DICOMDIR entries, then send it. Each public method validates
' its input first and returns an error message string, or "0" once the send call has returned
' without an exception. The private helpers check extension lists, keep output paths inside the
' temp folder and append to a log file.
Option Compare Text

Imports System
Imports Microsoft.Deployment.Compression
Imports Microsoft.Deployment.Compression.Cab
Imports System.Runtime.InteropServices
Imports SevenZip

''' <summary>
''' The fixed GUID gives the COM class a stable identity across builds and registrations.
''' </summary>
<Guid("B22D9993-718C-4D9A-817D-601F96603896"), _
 ComVisible(True)> _
Public Class NHI_CAB_LIB

    ''' <summary>
    ''' Declared without a type, so calls such as NHI_SendA bind late at run time; isOpen reports
    ''' whether it has been set.
    ''' </summary>
    Dim NHI_EII_DLL



#Region "public Function"

    Public Sub New()
        WriteLog("NHI_CAB.New()")
        ' A new instance's field is always Nothing here, so each instance creates its own COM
        ' object by ProgID; CreateObject throws if that ProgID cannot be created, which makes
        ' construction fail.
        If NHI_EII_DLL Is Nothing Then
            WriteLog("CreateObject NHI_EII_DLL")
            NHI_EII_DLL = CreateObject("NHI_EII_DLL.NHI_EII.1")
        End If

    End Sub

    <ComVisible(True)>
    Function isOpen() As Boolean
        Return NHI_EII_DLL IsNot Nothing
    End Function

    <ComVisible(True)>
    Function fileUpload(file As String, newName As String, typaCode As String) As String
        WriteLog("File upload start")
        Dim retResult As String
        Dim NewfilePath As String
        Dim ret As String

        If String.IsNullOrWhiteSpace(file) Or String.IsNullOrWhiteSpace(newName) Then
            Return "檔案名稱不可為空白"
        End If

        If Not IO.File.Exists(file) Then
            Return "檔案不存在(" & file & ")"
        End If

        ' Only .XML, .CAB, .ATT, .DCF and .EMR sources pass here, a different list from the one
        ' used for archive members.
        If checkFileUploadExtension(file) = False Then
            Return "檔案副檔名不正確(" & file & ")"
        End If

        Try
            '產生新檔案名稱與路徑

            NewfilePath = IO.Path.GetTempPath & newName & IO.Path.GetExtension(file)
            ' Example: file D:\in\report.xml with newName R01 gives %TEMP%R01.xml, since
            ' GetTempPath already ends with a separator, and it is sent under the name R01.xml.
            WriteLog("New Path: " & NewfilePath)
            ' A newName with .. segments or a rooted path can resolve outside the temp folder; it
            ' is rejected before anything is deleted or copied.
            If Not isInTempFolder(NewfilePath) Then
                WriteLog("檔案名稱不正確(" & newName & ")")
                Return "檔案名稱不正確(" & newName & ")"
            End If
            ' File.Copy without overwrite throws if the target exists, so a leftover file with the
            ' same name, other than the caller's own file, is removed first.
            If IO.File.Exists(NewfilePath) AndAlso NewfilePath <> file Then
                IO.File.Delete(NewfilePath)
            End If
            ' Option Compare Text makes this <> case-insensitive, so a source that already is the
            ' target path, in any letter case, is sent in place without a copy.
            If NewfilePath <> file Then IO.File.Copy(file, NewfilePath)
            ret = NHI_EII_DLL.NHI_SendA(NewfilePath, newName & IO.Path.GetExtension(file), typaCode)
            WriteLog("NHI_Send Return:" & ret)


            ' The value from NHI_SendA is only logged; success is reported as "0" whenever no
            ' exception was thrown.
            retResult = "0"

        Catch ex As Exception
            ' A failure in delete, copy or the COM call ends up here, and the exception message
            ' becomes the return value.
            WriteLog("Exception:" & ex.ToString)
            retResult = ex.Message

        End Try

        Return retResult
    End Function

    ''' <summary>
    ''' Packs the listed files into %TEMP%fileName.cab and sends it; fileList and nameList pair up
    ''' by position, and name n is the name file n gets inside the cabinet.
    ''' </summary>
    <ComVisible(True)>
    Public Function cabUpload(fileCount As Integer, fileList As String, nameList As String, fileName As String, typeCode As String) As String
        WriteLog("Cab upload start")
        Dim retResult As String
        Dim cabPath As String
        Dim cabName As String

        If fileCount = 0 Or String.IsNullOrWhiteSpace(fileList) Or String.IsNullOrWhiteSpace(nameList) Then
            WriteLog("檔案數量不可為0")
            Return "檔案數量不可為0"
        End If
        WriteLog("檔案數量 ok")


        Dim filelist_temp As New List(Of String)
        ' Splitting on commas yields one entry more than the number of commas, so "a.pdf,b.txt"
        ' needs fileCount 2 and no path or name can contain a comma.
        filelist_temp = fileList.Split(",").ToList
        If fileCount <> filelist_temp.Count Then
            WriteLog("檔案數量不符，作業中斷")
            Return "檔案數量不符，作業中斷"
        End If
        WriteLog("files count ok")

        Dim namelist_temp As New List(Of String)
        namelist_temp = nameList.Split(",").ToList
        If fileCount <> namelist_temp.Count Then
            WriteLog("名稱數量不符，作業中斷")
            Return "名稱數量不符，作業中斷"
        End If
        WriteLog("names count ok")

        Dim dicomdirlist_temp As New List(Of String)
        Dim names_temp As New List(Of String)
        Dim ret As String
        For num = 0 To fileCount - 1
            ' Both the source path and its cabinet name must pass checkExtension; an extensionless
            ' name such as DICOMDIR passes because the list holds the empty extension.
            If checkExtension(filelist_temp.Item(num)) = False Then
                Return "檔案副檔名不正確(" & filelist_temp.Item(num) & ")"
            End If
            If checkExtension(namelist_temp.Item(num)) = False Then
                Return "檔案副檔名不正確(" & namelist_temp.Item(num) & ")"
            End If

            ' The match is on the whole upper-cased path, so any path containing DICOMDIR marks
            ' its folder for packing as a whole; the paired name is kept so it can be removed
            ' later.
            If filelist_temp.Item(num).ToUpper.Contains("DICOMDIR") Then
                dicomdirlist_temp.Add(filelist_temp.Item(num))
                names_temp.Add(namelist_temp.Item(num))
            End If
        Next
        WriteLog("副檔名 ok")

        '轉成Cab
        cabPath = IO.Path.GetTempPath
        cabName = fileName & ".cab"
        cabPath = cabPath & cabName 

        WriteLog("CAB Name: " & cabName)
        WriteLog("CAB Path: " & cabPath)
        Try
            ' This is the same containment test as in fileUpload, applied to the cabinet path
            ' before anything is written.
            If Not isInTempFolder(cabPath) Then
                WriteLog("檔案名稱不正確(" & fileName & ")")
                Return "檔案名稱不正確(" & fileName & ")"
            End If
            '創立CAB檔
            Dim cab As CabInfo = New CabInfo(cabPath)
            '將檔案裝入CAB檔內
            For i = 0 To dicomdirlist_temp.Count - 1
                WriteLog("Pack " & i & " start")
                ' Each Pack or PackFiles call creates the cabinet anew, so the folder's files join
                ' the lists under their paths in the folder and are packed in one call below.
                Dim dicomFolder As String = IO.Path.GetDirectoryName(dicomdirlist_temp.Item(i))
                For Each dicomFile As String In IO.Directory.GetFiles(dicomFolder, "*", IO.SearchOption.AllDirectories)
                    filelist_temp.Add(dicomFile)
                    ' Example: folder D:\study and file D:\study\IMG\1.dcm give the cabinet name
                    ' IMG\1.dcm; the DICOMDIR file itself comes back here under its relative name.
                    namelist_temp.Add(dicomFile.Substring(dicomFolder.Length + 1))
                Next
                ' List.Remove drops only the first equal string, so the caller's DICOMDIR path and
                ' name leave the lists while the copies from the folder scan stay.
                filelist_temp.Remove(dicomdirlist_temp.Item(i))
                namelist_temp.Remove(names_temp.Item(i))
                WriteLog("Pack " & i & " ok")
            Next
            '將普通檔案裝入CAB檔內
            If filelist_temp.Count > 0 Then
                WriteLog("PackFiles start")
                ' A null source directory means the file list is taken as full paths, matched by
                ' position with the cabinet names.
                cab.PackFiles(Nothing, filelist_temp, namelist_temp)
                WriteLog("PackFiles ok")
            End If
            WriteLog("CAB create ok")


            ret = NHI_EII_DLL.NHI_SendA(cabPath, cabName, typeCode)
            WriteLog("NHI_Send Return:" & ret)


            retResult = "0"

        Catch ex As Exception
            WriteLog("Exception:" & ex.ToString)
            ' The localized duplicate-key message, raised when the same key is added twice, for
            ' example one cabinet name appearing twice, is turned into a fixed message about files
            ' added twice.
            If ex.ToString.Contains("已經加入含有相同索引鍵的項目") Then
                retResult = "相同檔案重複加入，作業已中斷"
            Else

                retResult = ex.Message
            End If

        End Try

        Return retResult
    End Function

    ''' <summary>
    ''' Validates and groups DICOMDIR entries exactly as cabUpload does but writes
    ''' %TEMP%fileName.7z; nameList only serves the checks and list bookkeeping, since no names are
    ''' passed to the compressor.
    ''' </summary>
    Function sevenZipUpload(fileCount As Integer, fileList As String, nameList As String, fileName As String, typeCode As String) As String
        WriteLog("7z upload start")
        Dim retResult As String
        Dim path7z As String
        Dim name7z As String
        If fileCount = 0 Or String.IsNullOrWhiteSpace(fileList) Or String.IsNullOrWhiteSpace(nameList) Then
            WriteLog("檔案數量不可為0")
            Return "檔案數量不可為0"
        End If
        WriteLog("檔案數量 ok")


        Dim filelist_temp As New List(Of String)
        filelist_temp = fileList.Split(",").ToList
        If fileCount <> filelist_temp.Count Then
            WriteLog("檔案數量不符，作業中斷")
            Return "檔案數量不符，作業中斷"
        End If
        WriteLog("files count ok")

        Dim namelist_temp As New List(Of String)
        namelist_temp = nameList.Split(",").ToList
        If fileCount <> namelist_temp.Count Then
            WriteLog("名稱數量不符，作業中斷")
            Return "名稱數量不符，作業中斷"
        End If
        WriteLog("names count ok")

        Dim dicomdirlist_temp As New List(Of String)
        Dim names_temp As New List(Of String)
        Dim ret As String
        For num = 0 To fileCount - 1
            If checkExtension(filelist_temp.Item(num)) = False Then
                Return "檔案副檔名不正確(" & filelist_temp.Item(num) & ")"
            End If
            If checkExtension(namelist_temp.Item(num)) = False Then
                Return "檔案副檔名不正確(" & namelist_temp.Item(num) & ")"
            End If

            If filelist_temp.Item(num).ToUpper.Contains("DICOMDIR") Then
                dicomdirlist_temp.Add(filelist_temp.Item(num))
                names_temp.Add(namelist_temp.Item(num))
            End If
        Next
        WriteLog("副檔名 ok")

        '轉成7z
        path7z = IO.Path.GetTempPath
        name7z = fileName & ".7z"
        path7z = path7z & name7z

        WriteLog("7z Name: " & name7z)
        WriteLog("7z Path: " & path7z)
        Try
            If Not isInTempFolder(path7z) Then
                WriteLog("檔案名稱不正確(" & fileName & ")")
                Return "檔案名稱不正確(" & fileName & ")"
            End If
            Dim szr As SevenZipCompressor
            szr = New SevenZipCompressor
            '將檔案裝入7z檔內
            For i = 0 To dicomdirlist_temp.Count - 1
                WriteLog("Pack " & i & " start")
                ' The first folder creates the archive and later ones append to it; with two
                ' DICOMDIR entries, i = 0 uses Create and i = 1 uses Append.
                szr.CompressionMode = If(i = 0, CompressionMode.Create, CompressionMode.Append)
                szr.TempFolderPath = IO.Path.GetTempPath
                szr.ArchiveFormat = OutArchiveFormat.SevenZip
                szr.CompressDirectory(IO.Path.GetDirectoryName(dicomdirlist_temp.Item(i)), path7z)
                ' Unlike cabUpload, the folder's files are not added to the lists, because
                ' CompressDirectory has already written them.
                filelist_temp.Remove(dicomdirlist_temp.Item(i))
                namelist_temp.Remove(names_temp.Item(i))
                WriteLog("Pack " & i & " ok")
            Next
            '將普通檔案裝入7z檔內
            If filelist_temp.Count > 0 Then
                Dim filelist_array() As String = filelist_temp.ToArray
                WriteLog("PackFiles start")
                ' Plain files append when at least one folder was written before; otherwise they
                ' create the archive themselves.
                szr.CompressionMode = If(dicomdirlist_temp.Count > 0, CompressionMode.Append, CompressionMode.Create)
                szr.ArchiveFormat = OutArchiveFormat.SevenZip
                szr.CompressFiles(path7z, filelist_array)
                WriteLog("PackFiles ok")
            End If
            WriteLog("7z create ok")
            ret = NHI_EII_DLL.NHI_SendA(path7z, name7z, typeCode)
            WriteLog("NHI_Send Return:" & ret)


            retResult = "0"

        Catch ex As Exception
            WriteLog("Exception:" & ex.ToString)
            If ex.ToString.Contains("已經加入含有相同索引鍵的項目") Then
                retResult = "相同檔案重複加入，作業已中斷"
            Else

                retResult = ex.Message
            End If

        End Try

        Return retResult
    End Function

#End Region

#Region "private Function"

    ''' <summary>
    ''' Compares the upper-cased extension with a fixed list; the empty entry admits names without
    ''' an extension, such as DICOMDIR.
    ''' </summary>
    Private Function checkExtension(fileName As String) As Boolean
        Dim fileE As String = IO.Path.GetExtension(fileName).ToUpper
        Dim ELst() As String = {".DICOM", ".TXT", ".TEXT", ".GIF", ".JPG", ".JPEG", ".PICT", ".TIF", ".TIFF", ".BMP", ".PDF", ".HTML", ".HTM", ".DOC", ".DOCX", ".XLS", ".XLSX", ".MPEG", ".MPG", ".MP4", ".XML", ".ZIP", ""}

        Return ELst.Contains(fileE)
    End Function
    ''' <summary>
    ''' Resolves both paths with GetFullPath so .. segments apply before the prefix test, and the
    ''' trailing separator stops C:\Temp2\x from matching a base of C:\Temp. Example:
    ''' C:\Temp\..\a.cab resolves to C:\a.cab and fails.
    ''' </summary>
    Private Function isInTempFolder(path As String) As Boolean
        Dim baseDir As String = IO.Path.GetFullPath(IO.Path.GetTempPath)
        If Not baseDir.EndsWith(IO.Path.DirectorySeparatorChar.ToString) Then
            baseDir &= IO.Path.DirectorySeparatorChar
        End If
        Return IO.Path.GetFullPath(path).StartsWith(baseDir, StringComparison.OrdinalIgnoreCase)
    End Function
    Private Function checkFileUploadExtension(fileName As String) As Boolean
        Dim fileE As String = IO.Path.GetExtension(fileName).ToUpper
        Dim ELst() As String = {".XML", ".CAB", ".ATT", ".DCF", ".EMR"}

        Return ELst.Contains(fileE)
    End Function

    ''' <summary>
    ''' Appends one UTF-8 line, prefixed by a yyyyMMddHHmmss timestamp and a space, to a fixed log
    ''' file and creates its folder when missing; every exception is swallowed, so a logging failure
    ''' never interrupts an upload.
    ''' </summary>
    Sub WriteLog(ByVal msg As String)
        Try
            If Not IO.Directory.Exists("C:\MED\Log\") Then
                IO.Directory.CreateDirectory("C:\MED\Log\")
            End If

            Using sw As New IO.StreamWriter("C:\MED\Log\NHI_CAB.txt", True, System.Text.Encoding.UTF8)
                sw.WriteLine(Now.ToString("yyyyMMddHHmmss ") & msg)
            End Using
        Catch ex As Exception

        End Try
    End Sub

#End Region

End Class
