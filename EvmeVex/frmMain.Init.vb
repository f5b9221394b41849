' Sets up the job-monitor form: it refreshes the job status descriptions over a short-lived ADO
' connection, then loads unfinished jobs through OleDb into a grid. JobInitial runs the whole
' startup in a fixed order. It needs MyConn and MyConn2 to exist already, which the constructor
' ensures. The four radio-button handlers each store a monitor index and a SQL text in shared
' fields, and lift the display pause. JobInitial starts two worker threads, and closing the form
' ends the whole process.
Imports ADODB
Imports System
Imports System.Xml
Imports System.Threading
Imports System.Data.OleDb
Imports System.Drawing
Imports System.IO
Imports System.IO.Pipes
Imports PipeWorker
Imports System.ServiceProcess


Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Gets the same DataView that DataMain is bound to in JobInitial.
    ''' </summary>
    Private source1 As BindingSource = New BindingSource()
    ''' <summary>
    ''' MethodInvoker is the parameterless delegate type of Windows Forms, so this can be passed to
    ''' Control.Invoke to run DataBindToDataGrid.
    ''' </summary>
    Private CallDataBindToDataGrid As MethodInvoker = New MethodInvoker(AddressOf DataBindToDataGrid)

    Private Property PipeServer As PipeListener = New PipeListener("mPipe", 1024)
    Private mServerClients As List(Of Stream) = New List(Of Stream)
    Private RootPath As Object = "C:\NHI\NHIEII"
    Private mdbPath As Object = "C:\NHI\NHIEII\NHI_EII\"
    Private CfgFile As String = "C:\NHI\NHIEII\NHI_EII\NHI_Config.XML"
    Private AxCfgFile As String = "C:\NHI\NHIEII\NHI_EII\NHI_AX_Config.XML"

    ''' <summary>
    ''' Any exception skips every later step. For example, a failed da.Fill means the probe and poll
    ''' threads are never started.
    ''' </summary>
    Private Sub JobInitial()

        Dim dataView1 As DataView
        Dim logFileInfo As FileInfo
        Try
            opMonitorIndex = 0
            ' The late-bound ADO objects live only for DoUpdateJOBSTATUS_DESC; they are closed and
            ' released before the OleDb connections are configured.
            cConn = CreateObject("ADODB.Connection")
            rRec = CreateObject("ADODB.Recordset")
            cConn.ConnectionString = ConnSrc 'ADO DSN
            cConn.Open()
            WriteLog("cConn.Open()")
            DoUpdateJOBSTATUS_DESC()
            WriteLog("DoUpdateJOBSTATUS_DESC()")
            cConn.Close()
            cConn = Nothing
            rRec = Nothing

            WriteLog("cEII_Main.MainInitial()")
            ' The "Share Deny None" mode opens the Access file without locking out other
            ' connections, so MyConn and MyConn2 can share it with other processes.
            MyConn.ConnectionString = ConnSrc & " ; Mode=Share Deny None;"
            MyConn2.ConnectionString = ConnSrc & " ; Mode=Share Deny None;"

            ds = New DataSet
            tables = ds.Tables
            ' Because ds is new, the "NHI_EII" table filled here is tables(0), which the DataView
            ' wraps.
            da = New OleDbDataAdapter(SELECT_NOT_COMPLETED, MyConn)
            da.Fill(ds, "NHI_EII")
            dataView1 = New DataView(tables(0))
            source1.DataSource = dataView1
            DataMain.DataSource = dataView1
            DataMain.RowHeadersWidth = 20
            ' These indexes assume the column order of the SELECT_NOT_COMPLETED result. Column 3
            ' keeps its default width.
            DataMain.Columns(0).Width = 115
            DataMain.Columns(1).Width = 120
            DataMain.Columns(2).Width = 5
            DataMain.Columns(4).Width = 76
            DataMain.Columns(5).Width = 130
            DataMain.Columns(6).Width = 82
            DataMain.Columns(7).Width = 156
            DataMain.Columns(8).Width = 120
            DataMain.Columns(9).Width = 120
            DataMain.Columns(10).Width = 100
            ' The "N0" format gives thousands separators and no decimals for numeric cells, e.g.
            ' 1234567 shows as 1,234,567 under a comma-grouping culture.
            DataMain.Columns(7).DefaultCellStyle.Format = "N0"
            DataMain.Columns(7).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            DataMain.Columns(8).DefaultCellStyle.Format = "N0"
            DataMain.Columns(8).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            DataMain.Columns(9).DefaultCellStyle.Format = "N0"
            DataMain.Columns(9).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            DataMain.MultiSelect = True
            DataMain.SelectionMode = DataGridViewSelectionMode.FullRowSelect
            COM_Init_Finish_Flag = True
            AP_MaintainFlag = True

            path = EII_ReaderDll_Path
            port = EII_Reader_Port
            uploadpath = XUploadPath
            ComboBox2.Text = port
            TextBox2.Text = path
            ' The upload path is shown only if the folder exists. Otherwise TextBox4 is cleared
            ' and DWDirTextBox keeps whatever text it had.
            If Directory.Exists(uploadpath) Then
                TextBox4.Text = uploadpath
                DWDirTextBox.Text = uploadpath
            Else
                TextBox4.Text = ""
            End If

            logFileInfo = New FileInfo("C:\NHI\NHIEII\NHI_EII\NHI_EII.mdb")

            ' The comparison is on the file length in bytes. The user is warned, but startup
            ' continues.
            If logFileInfo.Length > 1990000000 Then
                WriteLog("mdb Space not enough:" & logFileInfo.Length.ToString)
                MsgBox("C:\NHI\NHIEII\NHI_EII\NHI_EII.mdb 資料庫空間已經剩不到10M！" & vbNewLine & "建議在資料轉置前，暫時不要新增任何傳輸工作。")
            End If

            ' The service is restarted only when today's log file is missing.
            If Not File.Exists(GetTodayLogName) Then ReStartNHIEIIService()

            DataExp_Button14.Visible = False
            ProbeThread = New Thread(New ThreadStart(AddressOf ThreadChkProc))
            PollThread = New Thread(New ThreadStart(AddressOf ThreadPollProc))
            ProbeThread.Start()
            PollThread.Start()

            DataMain.Refresh()
            dataView1 = Nothing
        Catch ex As Exception
            WriteLog(ex.Message)
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub ThreadTask()
    End Sub

    Public Sub New()
        InitializeComponent()
        Icon = My.Resources.TrayIcon
        MyConn = New OleDbConnection()
        MyConn2 = New OleDbConnection()
    End Sub

    Private Sub RadioButton1_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles RadioButton1.CheckedChanged
        ' SELECT_NOT_COMPLETED is the same query JobInitial uses for the first fill. If the
        ' display was paused, the button label goes back and pauseFlag is cleared so the new query
        ' is shown.
        opMonitorIndex = 0
        sSQL = SELECT_NOT_COMPLETED
        If Button2.Text = "畫面繼續" Then
            Button2.Text = "畫面暫停"
            pauseFlag = False
        End If
    End Sub

    Private Sub RadioButton2_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles RadioButton2.CheckedChanged
        opMonitorIndex = 1
        ' Each size is rebuilt from a gigabyte count and a remainder: DataGSize 2 with DataSize
        ' 500 gives 2000000500. The date bound starts at midnight today, so only jobs whose RunDT
        ' is today or later are listed.
        sSQL = "Select sHospID as 機構代碼,sSAMID as 安全模組, EIICode as 作業序號,sTypeCode as 類別,sPackName as 檔名,nhi_eii_log_m.JobId as 執行編號,nhi_eii_jobstatus_desc.Description as 狀態,format(RunDT, 'yy/mm/dd hh:mm:ss') as 預計執行日期,format(UpdateDT, 'mm/dd hh:mm:ss') as 更新時間,str((DataGSize*1000000000)+DataSize) as 檔案大小,str((UploadGsize*1000000000)+Uploadsize) as 已傳送 from nhi_eii_log_m,nhi_eii_log_d,nhi_eii_jobstatus_desc where nhi_eii_log_d.JobStatus = 'A00' And nhi_eii_log_m.JobId = nhi_eii_log_d.JobId And nhi_eii_jobstatus_desc.jobStatus = nhi_eii_log_m.JobStatus And RunDT  >= #" & Format(Now, "yyyy/MM/dd 00:00:00") & "#  order by RunDT desc"
        If Button2.Text = "畫面繼續" Then
            Button2.Text = "畫面暫停"
            pauseFlag = False
        End If
    End Sub

    Private Sub RadioButton3_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles RadioButton3.CheckedChanged
        opMonitorIndex = 2
        ' The lower bound is seven days back at 00:00:00 and is inclusive. Otherwise the query
        ' matches the one in RadioButton2.
        sSQL = "Select sHospID as 機構代碼,sSAMID as 安全模組, EIICode as 作業序號,sTypeCode as 類別,sPackName as 檔名,nhi_eii_log_m.JobId as 執行編號,nhi_eii_jobstatus_desc.Description as 狀態,format(RunDT, 'yy/mm/dd hh:mm:ss') as 預計執行日期,format(UpdateDT, 'mm/dd hh:mm:ss') as 更新時間,str((DataGSize*1000000000)+DataSize) as 檔案大小,str((UploadGsize*1000000000)+Uploadsize) as 已傳送 from nhi_eii_log_m,nhi_eii_log_d,nhi_eii_jobstatus_desc where nhi_eii_log_d.JobStatus = 'A00' And nhi_eii_log_m.JobId = nhi_eii_log_d.JobId And nhi_eii_jobstatus_desc.jobStatus = nhi_eii_log_m.JobStatus And RunDT  >= #" & Format(DateAdd("d", -7, Now), "yyyy/MM/dd 00:00:00") & "#  order by RunDT desc"
        If Button2.Text = "畫面繼續" Then
            Button2.Text = "畫面暫停"
            pauseFlag = False
        End If
    End Sub

    Private Sub RadioButton4_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles RadioButton4.CheckedChanged
        opMonitorIndex = 3
        ' Index 3 selects SELECT_ALL, the query with no status or date filter applied here.
        sSQL = SELECT_ALL
        If Button2.Text = "畫面繼續" Then
            Button2.Text = "畫面暫停"
            pauseFlag = False
        End If
    End Sub

    ''' <summary>
    ''' End stops the whole process. ProbeThread and PollThread are started as foreground threads and
    ''' would otherwise keep it alive.
    ''' </summary>
    Private Sub frmMain_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        WriteLog("EII_View frmMain_FormClosed")
        End
    End Sub

    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
    End Sub

    Private Sub frmMain_Leave(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Leave
    End Sub

End Class
