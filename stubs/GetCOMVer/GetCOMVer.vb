' Stand-in for the platform's GetCOMVer.exe, which EvmeVex's VersionButton starts from its own
' folder: shows the versions of the exchange components found beside it (the stand-ins here).
Imports System.Reflection
Imports System.Windows.Forms

Module GetCOMVer
    Sub Main()
        Dim folder As String = AppDomain.CurrentDomain.BaseDirectory
        Dim lines As New Text.StringBuilder
        For Each component As String In {"NHI_EII_DLLLib.dll", "ADODB.dll"}
            Dim file As String = IO.Path.Combine(folder, component)
            If IO.File.Exists(file) Then lines.AppendLine(component & " : " & AssemblyName.GetAssemblyName(file).Version.ToString)
        Next
        MessageBox.Show(lines.ToString, "GetCOMVer")
    End Sub
End Module
