' Resets the log database from a button. It stops NHIEIIService, renames NHI_EII.mdb to a
' timestamped backup and runs the service briefly so a fresh file is made. It then copies jobs
' back from the backup, optionally cleans up, prunes old logs and restarts the service if it was
' running. Each failed step jumps to RestartService, so the restart and the re-enabled button
' follow on every path after confirmation. Rebuild_mdb_job does the copy through two ADO
' connections, reading each job row and then its detail rows and writing them as literal INSERT
' statements.
Imports System.Threading
Imports System.ServiceProcess
Imports ADODB 'Need to reference the ADO type library in the Project->Add Reference menu.
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    '****************************Rebuild MDB Start****************************
    Private Delegate Sub iHandleClient(ByVal ClientStream As System.IO.Stream)
    Private Delegate Sub iWriteJobID(ByVal sStr As String)

    ''' <summary>
    ''' Turns a field value into text for a single-quoted SQL literal. Nothing and DBNull give an
    ''' empty string, so a null column is copied as empty text rather than NULL, and each quote is
    ''' doubled, so a'b becomes a''b.
    ''' </summary>
    Private Function SqlText(ByVal value As Object) As String
        If value Is Nothing OrElse IsDBNull(value) Then Return ""
        Return Replace(value.ToString, "'", "''")
    End Function

    ''' <summary>
    ''' Copies every job whose status is not A99, with all of its detail rows, from the backup file
    ''' SrcName into DestName. Both files must already hold the NHI_EII_LOG_M and
    ''' NHI_EII_LOG_D tables. The connections are opened before the Try, so an open failure
    ''' goes back to the caller, and so does a failed copy, after the counts are shown.
    ''' </summary>
    Private Sub Rebuild_mdb_job(ByVal SrcName As String, ByVal DestName As String)
        Dim newConn As New ADODB.Connection
        Dim oldConn As New ADODB.Connection
        Dim OLDJOB_M As New ADODB.Recordset
        Dim OLDJOB_D As New ADODB.Recordset
        Dim insertDetailCmd As New ADODB.Command
        Dim selectDetailCmd As New ADODB.Command
        Dim insertJobCmd As New ADODB.Command
        Dim selectJobCmd As New ADODB.Command
        Dim dbs_selectM, dbs_selectD, JOBID, dbs_insert, uploadsize, uploadgsize As String
        Dim CreateDT, updateDT As Date
        Dim RUNDT As Date
        Dim logdetailDT As Date
        Dim dataG_size, data_size As String
        Dim oldPath, newPath, InsertDB As String
        Dim jobCount, detailCount As Int32
        ' Holds a copy failure so the counts are still logged and shown, and both connections are
        ' closed, before it is rethrown.
        Dim copyError As Exception = Nothing

        'Build SQL CMD String for OLD.MDB
        oldPath = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & SrcName
        newPath = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & DestName
        WriteLog("Rebuild_mdb_job from " & SrcName & " to" & DestName)
        oldConn.ConnectionString = oldPath
        oldConn.Open()
        newConn.ConnectionString = newPath
        Try
            ' Closing the source here keeps it from staying open when the destination cannot be
            ' opened, since the cleanup at the end is never reached on that path.
            newConn.Open()
        Catch
            oldConn.Close()
            Throw
        End Try
        ' Reads go through the backup connection and writes through the new one; the four commands
        ' only swap CommandText inside the loops.
        selectJobCmd.ActiveConnection = oldConn
        selectDetailCmd.ActiveConnection = oldConn
        insertJobCmd.ActiveConnection = newConn
        insertDetailCmd.ActiveConnection = newConn
        detailCount = 0
        jobCount = 0
        Try
            ' A null UPLOADSIZE or UPLOADGSIZE becomes 0 because the values are written unquoted
            ' into the INSERT below; so do the detail sizes.
            dbs_selectM = "SELECT JOBID,EIICODE,JOBSTATUS,JOBTYPE,BackFileName,RUNDT,APNAME,USERID,CREATEDT,UPDATEDT,IIf(IsNull(UPLOADSIZE),0,UPLOADSIZE),IIf(IsNull(UPLOADGSIZE),0,UPLOADGSIZE),sPackName,sHospID,sSAMID,sTypeCode FROM NHI_EII_LOG_M where JobStatus<>'A99'"
            selectJobCmd.CommandText = dbs_selectM
            OLDJOB_M = selectJobCmd.Execute()
            While Not OLDJOB_M.EOF
                ' Field indexes follow the SELECT column order, so 10 and 11 are the IIf size
                ' expressions. A null date column fails the conversion to Date and ends the copy
                ' in the Catch, with the rows inserted so far left in the new file.
                JOBID = OLDJOB_M.Fields(0).Value
                RUNDT = OLDJOB_M.Fields(5).Value
                CreateDT = OLDJOB_M.Fields(8).Value
                updateDT = OLDJOB_M.Fields(9).Value
                uploadsize = OLDJOB_M.Fields(10).Value.ToString
                uploadgsize = OLDJOB_M.Fields(11).Value.ToString
                dbs_insert = "INSERT INTO NHI_EII_LOG_M (JOBID,EIICODE,JOBSTATUS,JOBTYPE,BackFileName,RUNDT,APNAME,USERID,CREATEDT,UPDATEDT,UPLOADSIZE,UPLOADGSIZE,sPackName,sHospID,sSAMID,sTypeCode) VALUES ( '" & SqlText(OLDJOB_M.Fields(0).Value) & "','" & SqlText(OLDJOB_M.Fields(1).Value) & "','" & SqlText(OLDJOB_M.Fields(2).Value) & "','" & SqlText(OLDJOB_M.Fields(3).Value) & "','" & SqlText(OLDJOB_M.Fields(4).Value) & "','"
                dbs_insert = dbs_insert & RUNDT.ToString("yyyy/MM/dd HH:mm:ss") & "','" & SqlText(OLDJOB_M.Fields(6).Value) & "','" & SqlText(OLDJOB_M.Fields(7).Value) & "','"
                dbs_insert = dbs_insert & CreateDT.ToString("yyyy/MM/dd HH:mm:ss") & "','"
                dbs_insert = dbs_insert & updateDT.ToString("yyyy/MM/dd HH:mm:ss") & "',"
                dbs_insert = dbs_insert & uploadsize & ","
                dbs_insert = dbs_insert & uploadgsize & ",'"
                dbs_insert = dbs_insert & SqlText(OLDJOB_M.Fields(12).Value) & "','" & SqlText(OLDJOB_M.Fields(13).Value) & "','" & SqlText(OLDJOB_M.Fields(14).Value) & "','" & SqlText(OLDJOB_M.Fields(15).Value) & "')"
                insertJobCmd.CommandText = dbs_insert
                insertJobCmd.Execute()
                jobCount = jobCount + 1
                ' Details are fetched per job after its master row is inserted, so each detail row
                ' lands after its job; the counts include only rows whose INSERT succeeded.
                dbs_selectD = "SELECT JOBID,JOBSTATUS,LOGDT,IIf(IsNull(DATASIZE),0,DATASIZE),IIf(IsNull(DATAGSIZE),0,DATAGSIZE),REMARK FROM NHI_EII_LOG_D WHERE JOBID = '" & SqlText(JOBID) & "'"
                selectDetailCmd.CommandText = dbs_selectD
                OLDJOB_D = selectDetailCmd.Execute()
                While Not OLDJOB_D.EOF
                    logdetailDT = OLDJOB_D.Fields(2).Value
                    data_size = OLDJOB_D.Fields(3).Value.ToString
                    dataG_size = OLDJOB_D.Fields(4).Value.ToString
                    InsertDB = "INSERT INTO NHI_EII_LOG_D (JOBID,JOBSTATUS,LOGDT,DATASIZE,DATAGSIZE,REMARK) VALUES ('" & SqlText(OLDJOB_D.Fields(0).Value) & "','" & SqlText(OLDJOB_D.Fields(1).Value) & "','" & logdetailDT.ToString("yyyy/MM/dd HH:mm:ss") & "'," & data_size & "," & dataG_size & ",'" & SqlText(OLDJOB_D.Fields(5).Value) & "')"
                    insertDetailCmd.CommandText = InsertDB
                    insertDetailCmd.Execute()
                    detailCount = detailCount + 1
                    OLDJOB_D.MoveNext()
                End While
                OLDJOB_D.Close()

                OLDJOB_M.MoveNext()
            End While
            OLDJOB_M.Close()
        Catch ex As Exception
            MsgBox(ex.ToString)
            WriteLog(ex.ToString)
            copyError = ex
        End Try
        WriteLog("Rebuild_mdb_job NHI_EII_LOG_M:" & jobCount.ToString & ", NHI_EII_LOG_D:" & detailCount.ToString)
        MsgBox("重置資料庫，從備份檔" & SrcName & "轉換到" & DestName & "。主要資料:" & jobCount.ToString & "筆，Detail:" & detailCount.ToString & "筆。")
        oldConn.Close()
        oldConn = Nothing
        newConn.Close()
        newConn = Nothing
        If copyError IsNot Nothing Then Throw copyError
    End Sub

    '****************************Rebuild MDB End****************************

    Private Sub Button18_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button18.Click
        ' Stays False unless the service is seen running, and only then is it restarted at
        ' RestartService; if the first status check throws, nothing is restarted.
        Dim wasRunning As Boolean
        Dim oldName As String
        Dim mdbPath2 As String
        Dim timestr As String
        If MsgBox("重置資料庫必需暫停所有共通傳輸平台作業至少10分鐘以上，並且會清除已完成的所有工作，請問您確定要進行嗎？", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
            Button18.Enabled = False
            Label7.Text = "開始資料庫轉置作業，請靜待10分鐘.........."
            WriteLog("Button18_Click")
            Try
                Dim Service As New System.ServiceProcess.ServiceController("NHIEIIService")
                If Service.Status = ServiceProcess.ServiceControllerStatus.Running Then
                    wasRunning = True
                    Service.Stop()
                    ' Stop only requests the stop, so the two-second pause gives the service time
                    ' to stop before the rename; the later step instead waits for the Stopped
                    ' status.
                    System.Threading.Thread.Sleep(2000)
                Else
                    wasRunning = False
                End If
                Service = Nothing
            Catch ex As Exception
                WriteLog(ex.ToString)
                GoTo RestartService
            End Try
            ' The 14-digit timestamp, year through second, gives each backup a distinct name per
            ' second. RenameFile keeps the file in mdbPath, which must end with a separator
            ' because it is joined to the file name without one.
            timestr = Date.Now.ToString("yyyyMMddHHmmss")
            mdbPath2 = mdbPath + "NHI_EII.mdb"
            oldName = "NHI_EII." + timestr + ".bak.mdb"
            Try
                ' A rename failure, such as the file being in use, leaves the database untouched
                ' and skips straight to restarting the service.
                My.Computer.FileSystem.RenameFile(mdbPath2, oldName)
            Catch ex As Exception
                WriteLog(ex.ToString)
                Label7.Text = " 無法改名，資料庫轉置失敗！請確認NHI_EII.mdb有沒有其他程式正在使用?.........."
                MsgBox(oldName & " 無法改名，資料庫轉置失敗！")
                GoTo RestartService
            End Try
            Label7.Text = "備份資料至" & oldName
            Try
                Dim Service As New System.ServiceProcess.ServiceController("NHIEIIService")
                ' The six-second run is what lets the service create a fresh NHI_EII.mdb at
                ' mdbPath2, and the copy below needs that file and its tables.
                Service.Start()
                System.Threading.Thread.Sleep(6000)
                Service.Stop()
                ' If the service is not Stopped within 30 seconds, WaitForStatus throws and the
                ' reset stops here, with the old data only in the backup file.
                Service.WaitForStatus(ServiceControllerStatus.Stopped, TimeSpan.FromSeconds(30))
                Service = Nothing
            Catch ex As Exception
                WriteLog(ex.ToString)
                Label7.Text = ex.ToString
                GoTo RestartService
            End Try

            Label7.Text = "新資料庫產生完成，開始資料轉置.........."

            ' Rebuild_mdb_job needs the full path, while RenameFile took only the new file name.
            oldName = mdbPath + oldName
            Try
                ' A failed copy leaves NHI_EII.mdb holding whatever rows were inserted before the
                ' failure, and the backup file is only read.
                Rebuild_mdb_job(oldName, mdbPath2)
            Catch ex As Exception
                WriteLog(ex.ToString)
                Label7.Text = ex.ToString
                GoTo RestartService
            End Try
            '==========清空資料庫及XML暫存檔
            If CheckBox1.Checked = True Then
                ' Runs only when CheckBox1 is ticked and receives the backup's full path.
                Clean_mdb_xml(oldName)
            End If
            '========== Remove 6個月前的Log
            Remove_6Mon_log()
            Label7.Text = "資料庫轉置完成.........."
' Reached by falling through on success and by GoTo from each failed step.
RestartService:
            If (wasRunning) Then
                Try
                    Dim Service As New System.ServiceProcess.ServiceController("NHIEIIService")
                    Service.Start()
                    Service = Nothing
                Catch ex As Exception
                    WriteLog(ex.ToString)
                End Try
            End If
            ' Re-enabled on every path past the confirmation, including each failure.
            Button18.Enabled = True
        End If
    End Sub
End Class
