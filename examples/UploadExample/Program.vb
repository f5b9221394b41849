' A caller's part, as a hospital system would do it: create the library by its COM name, upload
' one file and print the answer ("0" or the message).
' Usage: UploadExample.exe <file> <newName> [typeCode]
Module Program
    Sub Main(args As String())
        Dim cab As Object = CreateObject("NHI_CAB.NHI_CAB_LIB")
        Console.WriteLine(cab.fileUpload(args(0), args(1), If(args.Length > 2, args(2), "01")))
    End Sub
End Module
