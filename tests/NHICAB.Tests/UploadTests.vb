Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>NHI_CAB_LIB's uploads as a COM caller runs them: created by CreateObject.</summary>
Public Class UploadTests
    ''' <summary>
    ''' Declared As Object, so every call below is late-bound and resolved at run time, as a COM
    ''' caller's would be.
    ''' </summary>
    Private ReadOnly cab As Object
    Private ReadOnly source As String
    ''' <summary>
    ''' GetTempPath ends with a separator, so temp &amp; name forms a full path.
    ''' </summary>
    Private ReadOnly temp As String = IO.Path.GetTempPath

    Public Sub New()
        WorkFolder.LayOut()
        ' The object is made from its ProgId, the same way a COM script creates it.
        cab = CreateObject("NHI_CAB.NHI_CAB_LIB")
        source = IO.Path.Combine(IO.Directory.GetCurrentDirectory, "upload")
        ' "<a>1</a>" is 8 bytes, which is the DataSize that Queued expects for this file.
        IO.File.WriteAllText(IO.Path.Combine(source, "a.xml"), "<a>1</a>")
        IO.File.WriteAllText(IO.Path.Combine(source, "b.pdf"), "%PDF-1.4")
        IO.Directory.CreateDirectory(IO.Path.Combine(source, "study", "sub"))
        IO.File.WriteAllText(IO.Path.Combine(source, "study", "DICOMDIR"), "dicomdir")
        ' The nested image lets the archive tests prove that naming DICOMDIR packs its whole
        ' folder.
        IO.File.WriteAllText(IO.Path.Combine(source, "study", "sub", "img.dicom"), "image")
    End Sub

    Private Function Src(name As String) As String
        Return IO.Path.Combine(source, name)
    End Function

    Private Function Queued(packName As String) As String
        ' Joins the job's master and detail rows by pack name and answers "status|DataSize", for
        ' example "A00|8".
        Return WorkFolder.Query("SELECT m.JobStatus || '|' || d.DataSize FROM NHI_EII_LOG_M m, NHI_EII_LOG_D d WHERE m.JobId = d.JobId AND m.sPackName = '" & packName & "'")
    End Function

    <Fact>
    Public Sub FileUploadCopiesIntoTempAndQueuesTheJob()
        Assert.True(cab.isOpen())
        ' A GUID in the name keeps jobs and temp files of different runs apart in the shared temp
        ' folder.
        Dim name As String = "N2_" & Guid.NewGuid.ToString("N")
        ' "0" means success; the file is copied into temp under the given name plus its extension
        ' and queued with that name as its pack name.
        Assert.Equal("0", cab.fileUpload(Src("a.xml"), name, "01"))
        Assert.Equal("<a>1</a>", IO.File.ReadAllText(temp & name & ".xml"))
        Assert.Equal("A00|8", Queued(name & ".xml"))
        Assert.Contains("File upload start", IO.File.ReadAllText("C:\MED\Log\NHI_CAB.txt"))
    End Sub

    <Fact>
    Public Sub FileUploadSendsAFileAlreadyAtItsTempNameInPlace()
        Dim name As String = "SAME_" & Guid.NewGuid.ToString("N")
        IO.File.WriteAllText(temp & name & ".xml", "<same>kept</same>")
        ' The source already sits at the temp target, so it is sent as it stands;
        ' "<same>kept</same>" is 17 bytes.
        Assert.Equal("0", cab.fileUpload(temp & name & ".xml", name, "01"))
        Assert.Equal("<same>kept</same>", IO.File.ReadAllText(temp & name & ".xml"))
        Assert.Equal("A00|17", Queued(name & ".xml"))
    End Sub

    <Fact>
    Public Sub CabUploadPacksFolderWholeAndFilesUnderTheirNames()
        Dim name As String = "N3_" & Guid.NewGuid.ToString("N")
        ' The count must match both comma lists; the DICOMDIR entry brings its whole folder, and
        ' the other files are stored under X1.xml and X2.pdf.
        Assert.Equal("0", cab.cabUpload(3, Src("study/DICOMDIR") & "," & Src("a.xml") & "," & Src("b.pdf"), "DICOMDIR,X1.xml,X2.pdf", name, "02"))
        Dim listing As String = WorkFolder.Run("gcab", "-t """ & temp & name & ".cab""")
        ' The cab listing shows the nested image with a backslash, while the 7z listing below
        ' shows it with a slash.
        For Each entry As String In {"DICOMDIR", "sub\img.dicom", "X1.xml", "X2.pdf"}
            Assert.Contains(entry, listing)
        Next
        Assert.StartsWith("A00|", Queued(name & ".cab"))
    End Sub

    <Fact>
    Public Sub SevenZipUploadPacksIntoTempArchive()
        Dim name As String = "N4_" & Guid.NewGuid.ToString("N")
        Assert.Equal("0", cab.sevenZipUpload(2, Src("study/DICOMDIR") & "," & Src("b.pdf"), "DICOMDIR,b.pdf", name, "03"))
        Dim listing As String = WorkFolder.Run("7zz", "l """ & temp & name & ".7z""")
        For Each entry As String In {"DICOMDIR", "sub/img.dicom", "b.pdf"}
            Assert.Contains(entry, listing)
        Next
        Assert.StartsWith("A00|", Queued(name & ".7z"))
    End Sub

    <Fact>
    Public Sub FileUploadRefusesBadInput()
        ' A blank target name and an empty source path both draw the blank-name message.
        Assert.Equal("檔案名稱不可為空白", cab.fileUpload(Src("a.xml"), " ", "01"))
        Assert.Equal("檔案名稱不可為空白", cab.fileUpload("", "x", "01"))
        Assert.Equal("檔案不存在(" & Src("none.xml") & ")", cab.fileUpload(Src("none.xml"), "x", "01"))
        ' A PDF is refused here, although the archive uploads accept one.
        Assert.Equal("檔案副檔名不正確(" & Src("b.pdf") & ")", cab.fileUpload(Src("b.pdf"), "x", "01"))
        ' A name that climbs out of the temp folder is refused.
        Assert.Equal("檔案名稱不正確(../escape)", cab.fileUpload(Src("a.xml"), "../escape", "01"))
        ' No refused upload may queue a job.
        Assert.Equal("0", WorkFolder.Query("SELECT count(*) FROM NHI_EII_LOG_M"))
    End Sub

    <Fact>
    Public Sub ArchiveUploadsRefuseBadListsAndNames()
        For Each upload As String In {"cabUpload", "sevenZipUpload"}
            ' CallByName runs the same checks against both archive methods, passing "01" as the
            ' type code.
            Dim call3 = Function(count As Integer, files As String, names As String, target As String) CallByName(cab, upload, CallType.Method, count, files, names, target, "01")
            Assert.Equal("檔案數量不可為0", call3(0, Src("a.xml"), "a.xml", "t"))
            ' The file count 2 does not match the single path given; the next case gives a single
            ' file but two names.
            Assert.Equal("檔案數量不符，作業中斷", call3(2, Src("a.xml"), "a.xml,b.xml", "t"))
            Assert.Equal("名稱數量不符，作業中斷", call3(1, Src("a.xml"), "a.xml,b.xml", "t"))
            Assert.Equal("檔案副檔名不正確(" & Src("a.exe") & ")", call3(1, Src("a.exe"), "a.xml", "t"))
            ' The stored name's extension is checked as well as the source file's extension.
            Assert.Equal("檔案副檔名不正確(a.exe)", call3(1, Src("a.xml"), "a.exe", "t"))
            Assert.Equal("檔案名稱不正確(../t)", call3(1, Src("a.xml"), "a.xml", "../t"))
        Next
        Assert.Equal("0", WorkFolder.Query("SELECT count(*) FROM NHI_EII_LOG_M"))
    End Sub

    <Fact>
    Public Sub CabUploadStopsOnAFileAddedTwice()
        ' Two files stored under one name stop the cab before anything is queued.
        Assert.Equal("相同檔案重複加入，作業已中斷", cab.cabUpload(2, Src("a.xml") & "," & Src("b.pdf"), "same.xml,same.xml", "dup", "01"))
    End Sub
End Class
