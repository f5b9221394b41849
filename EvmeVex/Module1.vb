' Entry point for a tray application. Startup kills other copies of itself and of several helper
' tools, and stops if a process with its own name is still listed. Otherwise it offers to disable
' an older install found under Program Files, then runs the tray context until the application
' exits. WriteLog gives the rest of the program a daily log file.
Imports System.IO
Imports Microsoft
Imports Microsoft.Win32.SafeHandles
Imports System.Runtime.InteropServices
Imports System.Net.Sockets 'TcpListener、TcpClient

Imports System.Net 'IPAdress,Dns,IpHostEntry,IpEndPoint
Imports System.Xml 'XmlDocument、XmlElement、XmlTextWriter
Imports System.Security.Cryptography
Public Module Module1
    Dim ProgPath = "C:\NHI\NHIEII" '~~~Prog Path
    Dim CfgFile As String = "C:\BRANONIA\NHIEII\BRANONIA_EII\BRANONIA_Config.XML"
    ''' <summary>
    ''' GetProcessesByName returns every process sharing this one's name, including itself, so
    ''' UBound is 0 when it runs alone and 1 or more when another copy exists; with two copies
    ''' UBound is 1 and the result is True.
    ''' </summary>
    Function PrevInstance() As Boolean
        PrevInstance = False
        If UBound(Process.GetProcessesByName(Process.GetCurrentProcess.ProcessName)) > 0 Then PrevInstance = True
    End Function
    Sub Main()
        Dim ThisPID As Process = Process.GetCurrentProcess()
        Dim p As Process
        ' Other EvmeVex and AlteMex processes are killed, but this one is skipped by Id. The
        ' helper tools below are killed without that check.
        For Each p In Process.GetProcessesByName("EvmeVex")
            If ThisPID.Id <> p.Id Then p.Kill()
        Next
        For Each p In Process.GetProcessesByName("AlteMex")
            If ThisPID.Id <> p.Id Then p.Kill()
        Next
        For Each p In Process.GetProcessesByName("SendAApp")
            p.Kill()
        Next
        For Each p In Process.GetProcessesByName("GetSAMID")
            p.Kill()
        Next
        For Each p In Process.GetProcessesByName("GetCOMVer")
            p.Kill()
        Next
        For Each p In Process.GetProcessesByName("GetIP")
            p.Kill()
        Next

        ' Main has already tried to kill other EvmeVex processes, so this is True only when
        ' another process with the current name is still listed, such as one still exiting or one
        ' whose process name is not EvmeVex.
        If PrevInstance() Then
            MsgBox("程式執行中，請檢查｢狀態區域｣!!")
        Else
            Dim oldExists As Boolean = File.Exists("C:\Program Files\EvmeVex\EvmeVex.exe")
            Dim oldExistsX86 As Boolean = File.Exists("C:\Program Files (x86)\EvmeVex\EvmeVex.exe")
            ' Renaming both executables to .ex_ disables the older install at either Program Files
            ' location. A failed rename, for example a locked or absent loader, is shown, and the
            ' tray context starts all the same.
            If oldExists Or oldExistsX86 Then
                Dim debugStr As String = "偵測到您的電腦同時執行「醫療資料傳輸共通介面API」兩個版本，為確保作業正常運作，請問是否由本系統協助停止舊版（2.3版）?" _
                & vbCrLf & "[註] 若按「否」，請自行將舊版停用，才可確保作業正常運作。"
                If MsgBox(debugStr, MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo, "發現舊版程式") = MsgBoxResult.Yes Then
                    Try
                    If oldExists Then
                        My.Computer.FileSystem.RenameFile("C:\Program Files\EvmeVex\EvmeVex.exe", "EvmeVex.ex_")
                        My.Computer.FileSystem.RenameFile("C:\Program Files\EvmeVex\BRANONIA_EII_Loader.exe", "BRANONIA_EII_Loader.ex_")
                    End If
                    If oldExistsX86 Then
                        My.Computer.FileSystem.RenameFile("C:\Program Files (x86)\EvmeVex\EvmeVex.exe", "EvmeVex.ex_")
                        My.Computer.FileSystem.RenameFile("C:\Program Files (x86)\EvmeVex\BRANONIA_EII_Loader.exe", "BRANONIA_EII_Loader.ex_")
                    End If
                    Catch ex As Exception
                        MsgBox(ex.Message)
                    End Try
                End If
            End If
            ' Application.Run blocks Main and pumps messages for AppContext until Application.Exit
            ' is called, so the process lives as long as that context.
            Application.EnableVisualStyles()
            Application.Run(New AppContext)
        End If
    End Sub
    ''' <summary>
    ''' Appends one timestamped line per call to a file under ProgPath named after the current day,
    ''' so each day gets its own log; any failure to create or write the file reaches the caller.
    ''' </summary>
    Public Sub WriteLog(ByVal Arg As String)
        Dim LogPath As String
        Dim logfilename As String
        Dim pException As String
        Try
            LogPath = ProgPath & "\"
            pException = ""
        Catch e As Exception
            LogPath = Application.StartupPath & "\"
            pException = e.ToString
        End Try

        logfilename = Date.Now.ToString("yyyy-MM-dd") & ".log"
        Using sw As StreamWriter = New StreamWriter((LogPath & logfilename), True)
            If pException <> "" Then
                sw.WriteLine("get Exception : " & pException)
            End If
            sw.WriteLine(Date.Now.ToString("yyyy-MM-dd HH:mm:ss") & " : " & Arg)
        End Using
    End Sub
End Module
