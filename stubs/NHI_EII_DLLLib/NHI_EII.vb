' Stand-in for the NHI EII platform's exchange component (COM ProgId NHI_EII_DLL.NHI_EII.1). It
' does not talk to the exchange servers: NHI_SendA and NHI_Download queue a job in the log
' database named by EII_Log_DB of NHI_Config.XML, which the platform's service would then carry
' out; NHI_Get answers a job's status; EIIServiceStart starts the service through sc.exe;
' EIIResetDB empties the job tables.
Imports System.Runtime.InteropServices
Imports ADODB
Imports Mono.Data.Sqlite

Namespace NHI_EII_DLLLib

    Public Enum NHI_OpMethod
        [Default] = 0
    End Enum

    <ProgId("NHI_EII_DLL.NHI_EII.1"), ComVisible(True)>
    Public Class NHI_EII
        Public Const ConfigFile As String = "C:\NHI\NHIEII\NHI_EII\NHI_Config.XML"

        Private Function OpenLogDb() As SqliteConnection
            Dim config As New Xml.XmlDocument
            config.Load(ConfigFile)
            Return JetEngine.Open(config.SelectSingleNode("//EII_Log_DB").InnerText)
        End Function

        Private Function QueueJob(jobType As String, file As String, packName As String, typeCode As String, hospID As String, remark As String) As String
            Dim size As Long = New IO.FileInfo(file).Length
            Dim now As Date = Date.Now
            Dim jobId As String = "NHI_" & now.ToString("yyyyMMddHHmmssfff") & Guid.NewGuid.ToString("N").Substring(0, 4).ToUpper
            Using db As SqliteConnection = OpenLogDb()
                Using tx As SqliteTransaction = db.BeginTransaction()
                    JetEngine.NewCommand(db, "INSERT INTO NHI_EII_LOG_M (JobId,EIICode,JobStatus,JobType,BackFileName,RunDT,APName,UserID,CreateDT,UpdateDT,UploadSize,UploadGSize,sPackName,sHospID,sSAMID,sTypeCode) VALUES (?,?,'A00',?,?,?,?,?,?,?,0,0,?,?,'',?)",
                        jobId, jobId.Substring(4), jobType, file, now, Process.GetCurrentProcess.ProcessName, Environment.UserName, now, now, packName, hospID, typeCode).ExecuteNonQuery()
                    JetEngine.NewCommand(db, "INSERT INTO NHI_EII_LOG_D (JobId,JobStatus,LogDT,DataSize,DataGSize,Remark) VALUES (?,'A00',?,?,?,?)",
                        jobId, now, size Mod 1000000000, size \ 1000000000, remark).ExecuteNonQuery()
                    tx.Commit()
                End Using
            End Using
            Return jobId
        End Function

        Public Function NHI_SendA(sFileName As String, sPackName As String, sTypeCode As String, Optional sHospID As String = "", Optional opMethod As NHI_OpMethod = NHI_OpMethod.[Default]) As String
            Return QueueJob("SendA", sFileName, sPackName, sTypeCode, sHospID, "NHI_SendA")
        End Function

        Public Function NHI_Download(sFileName As String, sPackName As String, sTypeCode As String, sParam As String, Optional sHospID As String = "", Optional opMethod As NHI_OpMethod = NHI_OpMethod.[Default]) As String
            Return QueueJob("Download", sFileName, sPackName, sTypeCode, sHospID, "NHI_Download " & sParam)
        End Function

        ''' <summary>The job's status code (A00, A99, F10 …); blank for an unknown job.</summary>
        Public Function NHI_Get(sJobID As String) As String
            Using db As SqliteConnection = OpenLogDb()
                Dim status As Object = JetEngine.NewCommand(db, "SELECT JobStatus FROM NHI_EII_LOG_M WHERE JobId = ?", sJobID).ExecuteScalar()
                Return If(status Is Nothing OrElse IsDBNull(status), "", status.ToString)
            End Using
        End Function

        ''' <summary>"0" once started, else the service manager's error code (1056: already running).</summary>
        Public Function EIIServiceStart() As String
            Dim info As New ProcessStartInfo("sc.exe", "start NHIEIIService") With {.UseShellExecute = False, .RedirectStandardOutput = True}
            Using sc As Process = Process.Start(info)
                Dim failed As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(sc.StandardOutput.ReadToEnd(), "FAILED (\d+)")
                sc.WaitForExit()
                Return If(failed.Success, failed.Groups(1).Value, "0")
            End Using
        End Function

        ''' <summary>Empties the job tables and answers how many rows went.</summary>
        Public Function EIIResetDB() As String
            Using db As SqliteConnection = OpenLogDb()
                Dim details As Integer = JetEngine.NewCommand(db, "DELETE FROM NHI_EII_LOG_D").ExecuteNonQuery()
                Dim jobs As Integer = JetEngine.NewCommand(db, "DELETE FROM NHI_EII_LOG_M").ExecuteNonQuery()
                Return "0:" & jobs & " jobs, " & details & " details deleted"
            End Using
        End Function
    End Class

End Namespace
