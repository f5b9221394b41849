' Monitoring and configuration code for the main form. Load_Cfg_xml reads two config files by
' plain tag search (FindTag) into form fields, and Save_Cfg_Xml writes edited values back by
' rewriting the shared FileBuffer string through WriteTagtoBuff. Two endless background loops
' drive the display. ThreadPollProc queries the job log every 2 s, builds a DataView in the shared
' view field and queues DataBindToDataGrid on the UI thread, which binds the view and then clears
' it. ThreadChkProc probes host TCP ports every 30 s using host values copied once at its start,
' so Load_Cfg_xml must have run before that thread starts. Both loops change controls through
' UpdateUI or Invoke.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Net.Sockets
Imports System.Threading
Imports System.ServiceProcess
Imports ADODB
Imports System.Data.OleDb

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Edits the config text held in FileBuffer, which the caller must have loaded. If the opening
    ''' tag is absent, the whole element is inserted just before "&lt;/NHI_EII&gt;"; if that marker
    ''' is also missing, IndexOf gives -1 and Substring throws. If the tag exists, only the text
    ''' between its first opening tag and the first closing tag is replaced. Example:
    ''' "&lt;NHI_EII&gt;&lt;A&gt;1&lt;/A&gt;&lt;/NHI_EII&gt;" with Tag "A" and value "2" gives begin
    ''' 9+3=12 and end 13, producing "&lt;NHI_EII&gt;&lt;A&gt;2&lt;/A&gt;&lt;/NHI_EII&gt;". Returns
    ''' "" on success, or the closing tag text when that tag is missing or appears before the
    ''' opening one, leaving the buffer untouched.
    ''' </summary>
    Public Function WriteTagtoBuff(ByVal Tag As String, ByVal WriteVal As String) As String
        Dim TagBegin As String, TagEnd As String
        Dim MinLen As Integer, RepeatPos As Integer

        TagBegin = "<" & Tag & ">"
        TagEnd = "</" + Tag + ">"
        RepeatPos = FileBuffer.IndexOf(TagBegin)
        If RepeatPos < 0 Then
            MinLen = FileBuffer.IndexOf("</NHI_EII>")
            FileBuffer = FileBuffer.Substring(0, MinLen) + TagBegin + WriteVal + TagEnd + FileBuffer.Substring(MinLen)
        Else
            MinLen = FileBuffer.IndexOf(TagEnd)
            ' A closing tag at index 0 or before the opening tag means there is no well-formed
            ' pair, so nothing is written.
            If MinLen <= 0 Or MinLen < RepeatPos Then
                Return TagEnd
            End If
            RepeatPos += TagBegin.Length
            FileBuffer = FileBuffer.Substring(0, RepeatPos) + WriteVal + FileBuffer.Substring(MinLen)
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Returns the text between the first "&lt;Tag&gt;" and the first "&lt;/Tag&gt;" in Src, with
    ''' no XML parsing. Example: "&lt;x&gt;&lt;EII_Version&gt;2&lt;/EII_Version&gt;&lt;/x&gt;" gives
    ''' "2". Returns "" when the opening tag is missing, when the closing tag is missing or at index
    ''' 0, or when it comes before the opening tag, so callers cannot tell an absent tag from an
    ''' empty one.
    ''' </summary>
    Public Function FindTag(ByVal Src As String, ByVal Tag As String) As String
        Dim s As String
        Dim TagBegin As String, TagEnd As String
        Dim MinLen As Integer, RepeatPos As Integer

        TagBegin = "<" & Tag & ">"
        TagEnd = "</" + Tag + ">"
        RepeatPos = Src.IndexOf(TagBegin)
        If RepeatPos < 0 Then
            Return ""
        End If
        MinLen = Src.IndexOf(TagEnd)
        If MinLen <= 0 Or MinLen < RepeatPos Then
            Return ""
        Else
            RepeatPos += TagBegin.Length
            s = Src.Substring(RepeatPos, MinLen - RepeatPos)
        End If

        Return s
    End Function

    ''' <summary>
    ''' No separator is added between EII_ApRoot and the yyyyMMdd_NHIEII.log name, so EII_ApRoot
    ''' must already end with one. The name changes at local midnight.
    ''' </summary>
    Public Function GetTodayLogName() As String

        Return EII_ApRoot & DateTime.Now.ToString("yyyyMMdd") & "_NHIEII.log"
    End Function

    ''' <summary>
    ''' Fields from CfgFile are set before AxCfgFile is read. If the second read fails, the first
    ''' file's values stay loaded, but AxHostIP and DLL_Version keep their previous values.
    ''' </summary>
    Public Sub Load_Cfg_xml()
        Dim xml As String = ""
        Try
            Using sr As New IO.StreamReader(CfgFile)
                xml = sr.ReadToEnd()
            End Using
        Catch ex As Exception
            MsgBox(CfgFile & " read fail," & ex.ToString)
            ' On a failed first read no field is changed, including IsHis50 and the enabled state
            ' of the reader controls.
            Return
        End Try

        HostIP = FindTag(xml, "EII_Remote_Host")

        ConnSrc = FindTag(xml, "EII_Log_DB")
        EII_Version = FindTag(xml, "EII_Version")
        EII_ReaderDll_Path = FindTag(xml, "EII_ReaderDll_Path")
        EII_Reader_Port = FindTag(xml, "EII_Reader_Port")
        XUploadPath = FindTag(xml, "UploadPath")
        EII_ApRoot = FindTag(xml, "EII_ApRoot")

        If EII_Reader_Port = "" Then
            TabControl1.SelectedTab = TabPage3
            MsgBox("讀卡機COM port尚未設定，共通傳輸平台無法運作！" & _
                           vbCrLf & "(若為首次使用或Config檔剛剛刪除，則為正常現象)" & _
                           vbCrLf & "請儘快至系統設定進行讀卡機環境設定")
        End If

        ' This compares up to four characters without regard to case, so "COMX", "comx1" and
        ' "ComX9" all count as the COMX case. An empty port compares unequal and leaves IsHis50
        ' False. When IsHis50 is True, ThreadChkProc probes port 12300 on SAMHostIP instead of
        ' HostIP.
        If String.Compare(EII_Reader_Port, 0, "COMX", 0, 4, True) = 0 Then
            IsHis50 = True
            Me.TextBox2.Enabled = False
            Me.Button5.Enabled = False
        Else
            IsHis50 = False
        End If

        SAMHostIP = FindTag(xml, "EII_Remote_SAMHost")

        '////////////////////////////////////////////////////////////////////////////////////////////////

        Try
            Using sr As New IO.StreamReader(AxCfgFile)
                xml = sr.ReadToEnd()
            End Using
        Catch ex As Exception
            MsgBox(AxCfgFile & " read fail," & ex.ToString)
            Return
        End Try

        AxHostIP = FindTag(xml, "EII_Remote_AX_Host")
        DLL_Version = FindTag(xml, "DLL_Version")
    End Sub
    ''' <summary>
    ''' Rereads CfgFile into FileBuffer before editing, so the other tags in the file are kept and
    ''' only these three are replaced or appended. The strings WriteTagtoBuff returns are ignored,
    ''' so a tag with a malformed pair is silently left unchanged.
    ''' </summary>
    Public Sub Save_Cfg_Xml()
        Try
            Using sr As IO.StreamReader = New IO.StreamReader(CfgFile)
                FileBuffer = sr.ReadToEnd()
            End Using
        Catch ex As Exception
            MsgBox(CfgFile & " read fail," & ex.ToString)
            Return
        End Try

        WriteTagtoBuff("EII_ReaderDll_Path", EII_ReaderDll_Path)
        WriteTagtoBuff("EII_Reader_Port", EII_Reader_Port)
        WriteTagtoBuff("UploadPath", XUploadPath)

        Try
            ' StreamWriter(path) truncates and overwrites the whole file with the edited buffer.
            Using sr As IO.StreamWriter = New IO.StreamWriter(CfgFile)
                sr.Write(FileBuffer)
            End Using
        Catch ex As Exception
            MsgBox(CfgFile & " write fail," & ex.ToString)
            Return
        End Try

    End Sub

    ''' <summary>
    ''' Opens a new ADODB connection to the fixed .mdb path on each call. An error while opening is
    ''' raised to the caller, but from this point on errors are suppressed, so a failing statement
    ''' is ignored and the connection is still closed.
    ''' </summary>
    Private Sub ExecSQL(sSQL As String)
        Dim Conn As New ADODB.Connection

        Conn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=C:\NHI\NHIEII\NHI_EII\NHI_EII.mdb"
        Conn.Open()

        On Error Resume Next
        Conn.Execute(sSQL)

        Conn.Close()
        Conn = Nothing

    End Sub
    ''' <summary>
    ''' Runs on the UI thread, queued by ThreadPollProc through BeginInvoke. The view field is
    ''' filled by that poll and cleared here after binding, so a call with no new poll since the
    ''' last bind returns at once without refreshing the service or disk labels.
    ''' </summary>
    Public Sub DataBindToDataGrid()

        If view Is Nothing Then Return

        DataMain.DataSource = view

        ' In the dated monitor queries, column 2 is the EII code alias and columns 9 and 10 are
        ' the summed file size and sent byte counts, which get thousands separators and right
        ' alignment.
        DataMain.Columns(2).HeaderText = "作業唯一序號(EII code)"
        DataMain.Columns(9).DefaultCellStyle.Format = "N0"
        DataMain.Columns(9).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        DataMain.Columns(10).DefaultCellStyle.Format = "N0"
        DataMain.Columns(10).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        DataMain.Refresh()
        view = Nothing

        '--NHIEIIService-----------------------------------------
        Try
            ' Any exception while reading the service status, such as the service not being
            ' installed, falls to the catch block, which disables both service buttons.
            Using sc As ServiceController = New ServiceController("NHIEIIService")

            If sc.Status <> ServiceControllerStatus.Running Then
                Label4.Text = "NHI_EII 服務狀態：停止中"
                Label4.ForeColor = System.Drawing.Color.Red
                StopServiceButton.Enabled = False
                StartServiceButton.Enabled = True

            Else
                Label4.Text = "NHI_EII 服務狀態：執行中"
                Label4.ForeColor = System.Drawing.Color.Green
                StopServiceButton.Enabled = True
                StartServiceButton.Enabled = False
            End If
            End Using

        Catch ex As Exception
            Label4.Text = "NHI_EII 服務：停止中,且無法啟動"
            Label4.ForeColor = System.Drawing.Color.Red
            StopServiceButton.Enabled = False
            StartServiceButton.Enabled = False
        End Try
        '-----------------------------------------

        Dim drive As System.IO.DriveInfo = My.Computer.FileSystem.GetDriveInfo("C:\")
        ' Units are decimal powers of 1000. For example, 523,456,789,012 free bytes is above 10^9,
        ' so it becomes 523.456789012 and is rounded to "523.457 G Bytes" in black. 250,000,000
        ' bytes gives 250 M in red, because it is below 300 M, and 500,000,000 gives 500 M in
        ' orange-red.
        Dim total As Double = drive.TotalFreeSpace
        Dim freeBytes As Double = total
        Dim unit As String

        If total > (1000 * 1000 * 1000) Then
            unit = " G Bytes"

            total = total / (1000 * 1000 * 1000)
            Label26.ForeColor = Color.Black
        ElseIf total > (1000 * 1000) Then
            unit = " M Bytes"

            total = total / (1000 * 1000)
            If total < 300 Then
                Label26.ForeColor = Color.Red
            Else
                Label26.ForeColor = Color.OrangeRed
            End If

        ElseIf total > 1000 Then
            unit = " k Bytes"

            total = total / 1000
            Label26.ForeColor = Color.Red
        Else
            unit = " Bytes"

            Label26.ForeColor = Color.Red
        End If
        ' The byte count before scaling decides the rounding: anything above 1000 bytes was
        ' divided and keeps three decimals, while a plain byte count is shown as a whole number.
        If freeBytes > 1000 Then
            total = Math.Round(total, 3)
        Else
            total = Math.Round(total, 0)
        End If

        Label26.Text = total.ToString + unit


    End Sub
    ''' <summary>
    ''' Loops forever, running seven connection probes and then sleeping 30 s. Host values are
    ''' copied once at entry, so later config changes only apply to a new thread. A successful
    ''' connect sets the label to green "OK" and closes the socket. Only SocketException is caught,
    ''' so any other exception from a probe ends the loop and the thread. Port 12100 drives Label14,
    ''' 12200 Label15, 12300 Label16, 12400 Label17, 12500 Label18, 12600 Label19, and 12400 on
    ''' AxHostIP drives Label28.
    ''' </summary>
    Public Sub ThreadChkProc()
        Dim HostIP As String
        Dim AxHostIP As String
        HostIP = Me.HostIP
        AxHostIP = Me.AxHostIP

        Dim C As TcpClient
        Dim Ex As SocketException
        While (1)

            Try
                C = New System.Net.Sockets.TcpClient
                C.SendTimeout = 500
                C.ReceiveTimeout = 500
                C.Connect(HostIP, 12100)
                UpdateUI("OK", Label14)
                Invoke(New MethodInvoker(Sub() Label14.ForeColor = Color.Green))
                C.Close()
                C = Nothing
            Catch Ex
                If C IsNot Nothing Then C.Close()
                UpdateUI("NG", Label14)
                Invoke(New MethodInvoker(Sub() Label14.ForeColor = Color.Red))
            End Try
            Try
                C = New System.Net.Sockets.TcpClient
                C.SendTimeout = 500
                C.ReceiveTimeout = 500
                C.Connect(HostIP, 12200)
                UpdateUI("OK", Label15)
                Invoke(New MethodInvoker(Sub() Label15.ForeColor = Color.Green))
                C.Close()
                C = Nothing
            Catch Ex
                If C IsNot Nothing Then C.Close()
                UpdateUI("NG", Label15)
                Invoke(New MethodInvoker(Sub() Label15.ForeColor = Color.Red))
            End Try
            Try
                C = New System.Net.Sockets.TcpClient
                C.SendTimeout = 500
                C.ReceiveTimeout = 500
                ' This is the only probe whose host depends on IsHis50, which Load_Cfg_xml sets
                ' from the reader port prefix.
                If IsHis50 Then
                    C.Connect(Me.SAMHostIP, 12300)
                Else
                    C.Connect(HostIP, 12300)
                End If

                UpdateUI("OK", Label16)
                Invoke(New MethodInvoker(Sub() Label16.ForeColor = Color.Green))
                C.Close()
                C = Nothing
            Catch Ex
                If C IsNot Nothing Then C.Close()
                UpdateUI("NG", Label16)
                Invoke(New MethodInvoker(Sub() Label16.ForeColor = Color.Red))
            End Try

            Try
                C = New System.Net.Sockets.TcpClient
                C.SendTimeout = 500
                C.ReceiveTimeout = 500
                C.Connect(HostIP, 12400)
                UpdateUI("OK", Label17)
                Invoke(New MethodInvoker(Sub() Label17.ForeColor = Color.Green))
                C.Close()
                C = Nothing
            Catch Ex
                If C IsNot Nothing Then C.Close()
                UpdateUI("NG", Label17)
                Invoke(New MethodInvoker(Sub() Label17.ForeColor = Color.Red))
            End Try
            Try
                C = New System.Net.Sockets.TcpClient
                C.SendTimeout = 500
                C.ReceiveTimeout = 500
                C.Connect(HostIP, 12500)
                UpdateUI("OK", Label18)
                Invoke(New MethodInvoker(Sub() Label18.ForeColor = Color.Green))
                C.Close()
                C = Nothing
            Catch Ex
                If C IsNot Nothing Then C.Close()
                UpdateUI("NG", Label18)
                Invoke(New MethodInvoker(Sub() Label18.ForeColor = Color.Red))
            End Try
            Try
                C = New System.Net.Sockets.TcpClient
                C.SendTimeout = 500
                C.ReceiveTimeout = 500
                C.Connect(HostIP, 12600)
                UpdateUI("OK", Label19)
                Invoke(New MethodInvoker(Sub() Label19.ForeColor = Color.Green))
                C.Close()
                C = Nothing
            Catch Ex
                If C IsNot Nothing Then C.Close()
                UpdateUI("NG", Label19)
                Invoke(New MethodInvoker(Sub() Label19.ForeColor = Color.Red))
            End Try

            Try
                C = New System.Net.Sockets.TcpClient
                C.SendTimeout = 500
                C.ReceiveTimeout = 500
                C.Connect(AxHostIP, 12400)
                UpdateUI("OK", Label28)
                Invoke(New MethodInvoker(Sub() Label28.ForeColor = Color.Green))
                C.Close()
                C = Nothing
            Catch Ex
                If C IsNot Nothing Then C.Close()
                UpdateUI("NG", Label28)
                Invoke(New MethodInvoker(Sub() Label28.ForeColor = Color.Red))
            End Try
            System.Threading.Thread.Sleep(30000)
        End While

    End Sub

    ''' <summary>
    ''' Polls every 2 s. While pauseFlag is False, it reads the grid's current sort, runs the query
    ''' chosen by opMonitorIndex (0 not completed, 1 since midnight today, 2 since midnight seven
    ''' days ago, 3 all), and updates the completed and total counts. It then hands the new view to
    ''' the UI through BeginInvoke. The log file name box is updated even while paused.
    ''' </summary>
    Public Sub ThreadPollProc()
        Dim SortStr As String

        Dim Ex As Exception


        ' Any exception in the loop, whether from the grid or the database, is logged here, and
        ' polling starts again after the usual 2 s.
Poll:
        Try
            While (1)
                ' The sorted column's DataPropertyName is used so that the same sort is reapplied
                ' to the freshly loaded view.
                If DataMain.SortedColumn IsNot Nothing Then
                    SortColIndex = DataMain.SortedColumn.Index
                    If DataMain.SortOrder = SortOrder.Ascending Then
                        SortStr = DataMain.Columns(SortColIndex).DataPropertyName & " ASC"
                    Else
                        SortStr = DataMain.Columns(SortColIndex).DataPropertyName & " DESC"
                    End If

                Else
                    ' Sort strings use the columns' data property names, which are the SQL
                    ' aliases, so the default must match the 更新時間 alias.
                    SortStr = "更新時間 DESC"
                End If
                '----Monitor Select2------------------------------------
                If (pauseFlag = False) Then

                    ds = New DataSet
                    tables = ds.Tables

                    If (opMonitorIndex = 0) Then
                        sSQL = SELECT_NOT_COMPLETED
                        da = New OleDbDataAdapter(sSQL, MyConn)

                    End If

                    If (opMonitorIndex = 1) Then
                        ' Truncates to midnight, so option 1 covers every job whose RunDT is today
                        ' regardless of the current time.
                        Dim M1 As DateTime = New DateTime(Now().Year, Now().Month, Now().Day)
                        ' Size columns combine a gigabyte count and a byte remainder. For example,
                        ' DataGSize 2 and DataSize 345 give 2000000345, which str() returns as
                        ' text.
                        sSQL = "Select sHospID as 機構代碼,sSAMID as 安全模組, EIICode as 作業序號,sTypeCode as 類別,sPackName as 檔名," & _
                        "nhi_eii_log_m.JobId as 執行編號,nhi_eii_jobstatus_desc.Description as 狀態,format(RunDT, 'yy/mm/dd hh:mm:ss') as 預計執行日期,format(UpdateDT, 'mm/dd hh:mm:ss') as 更新時間,str((DataGSize*1000000000)+DataSize) as 檔案大小,str((UploadGsize*1000000000)+Uploadsize) as 已傳送 from nhi_eii_log_m,nhi_eii_log_d,nhi_eii_jobstatus_desc " & _
                        "where nhi_eii_log_d.JobStatus = 'A00' And nhi_eii_log_m.JobId = nhi_eii_log_d.JobId And nhi_eii_jobstatus_desc.jobStatus = nhi_eii_log_m.JobStatus And RunDT  >= ?  order by RunDT desc"
                        da = New OleDbDataAdapter(sSQL, MyConn)
                        ' OLE DB uses positional "?" parameters, so the name passed here does not
                        ' matter; only the order of the parameters does.
                        da.SelectCommand.Parameters.AddWithValue("?", M1)
                    End If


                    If (opMonitorIndex = 2) Then
                        ' For example, if the current time is the 15th at 14:00, M7 is the 8th at
                        ' 00:00, so seven full days plus today are shown.
                        Dim M7 As DateTime = New DateTime(DateAdd("d", -7, Now()).Year, DateAdd("d", -7, Now()).Month, DateAdd("d", -7, Now()).Day)
                        sSQL = "Select sHospID as 機構代碼,sSAMID as 安全模組, EIICode as 作業序號,sTypeCode as 類別,sPackName as 檔名," & _
                        "nhi_eii_log_m.JobId as 執行編號,nhi_eii_jobstatus_desc.Description as 狀態,format(RunDT, 'yy/mm/dd hh:mm:ss') as 預計執行日期,format(UpdateDT, 'mm/dd hh:mm:ss') as 更新時間,str((DataGSize*1000000000)+DataSize) as 檔案大小,str((UploadGsize*1000000000)+Uploadsize) as 已傳送 from nhi_eii_log_m,nhi_eii_log_d,nhi_eii_jobstatus_desc " & _
                        "where nhi_eii_log_d.JobStatus = 'A00' And nhi_eii_log_m.JobId = nhi_eii_log_d.JobId And nhi_eii_jobstatus_desc.jobStatus = nhi_eii_log_m.JobStatus And RunDT  >= ?  order by RunDT desc"
                        da = New OleDbDataAdapter(sSQL, MyConn)
                        da.SelectCommand.Parameters.AddWithValue("?", M7)
                    End If

                    If (opMonitorIndex = 3) Then
                        sSQL = SELECT_ALL
                        da = New OleDbDataAdapter(sSQL, MyConn)
                    End If
                    ' da is reset to Nothing after every poll, so an opMonitorIndex outside 0–3
                    ' leaves it unset and Fill throws a NullReferenceException, which the catch
                    ' block logs before polling resumes.
                    da.Fill(ds, "NHI_EII")

                    view = New DataView(tables(0))
                    source1.DataSource = view
                    ' The sort is only applied when SortColIndex is non-negative and within the
                    ' column count.
                    If SortColIndex >= 0 And SortColIndex <= DataMain.Columns.Count Then
                        source1.Sort = SortStr
                    End If

                    Dim v As DataView = New DataView(tables(0))
                    ' Counts rows whose description is 已完成, which DoUpdateJOBSTATUS_DESC assigns
                    ' to status A99. The total uses the unfiltered table's row count.
                    v.RowFilter = "狀態 = '已完成' "
                    UpdateUI("完成：" & v.Count.ToString, Label31)
                    UpdateUI("總數：" & v.Table.Rows.Count.ToString, Label32)
                    v.Dispose()
                    v = Nothing

                    da.Dispose()
                    da = Nothing
                    DataMain.Columns(0).Name = "Hello"
                    ' BeginInvoke returns without waiting, so view may be replaced by the next
                    ' poll before the UI binds it; DataBindToDataGrid binds whatever view holds
                    ' when it runs.
                    Me.BeginInvoke(CallDataBindToDataGrid)
                End If

                UpdateUI(GetTodayLogName(), TextBox3)
                System.Threading.Thread.Sleep(2000)
            End While
        Catch Ex
            WriteLog(Ex.ToString)
            System.Threading.Thread.Sleep(2000)
            GoTo Poll
        End Try
    End Sub

    Private Delegate Sub UpdateUICallBack(ByVal newText As String, ByVal c As Control)
    ''' <summary>
    ''' Sets a control's text from any thread. Off the UI thread it calls itself through the form's
    ''' Invoke, which blocks until the UI applies the change. On the UI thread, where InvokeRequired
    ''' is False, it assigns the text directly.
    ''' </summary>
    Private Sub UpdateUI(ByVal newText As String, ByVal c As Control)

        If InvokeRequired Then
            Dim d As New UpdateUICallBack(AddressOf UpdateUI)
            Invoke(d, New Object() {newText, c})
        Else
            c.Text = newText
        End If
    End Sub

    ''' <summary>
    ''' Seeds the status code to description table that the monitor queries join on through
    ''' jobStatus. Errors are ignored, so a failing insert is skipped and the remaining inserts
    ''' still run.
    ''' </summary>
    Public Sub DoUpdateJOBSTATUS_DESC()
        Dim sSQL As String(), i As Integer
        On Error Resume Next
        sSQL = {"INSERT INTO NHI_EII_JOBSTATUS_DESC VALUES('A00','待處理'        )", _
                "INSERT INTO NHI_EII_JOBSTATUS_DESC VALUES('A98','失敗'          )", _
                "INSERT INTO NHI_EII_JOBSTATUS_DESC VALUES('A99','已完成'        )", _
                "INSERT INTO NHI_EII_JOBSTATUS_DESC VALUES('B00','認證中'        )", _
                "INSERT INTO NHI_EII_JOBSTATUS_DESC VALUES('B01','認證完成'      )", _
                "INSERT INTO NHI_EII_JOBSTATUS_DESC VALUES('B02','檔案加簽'      )", _
                "INSERT INTO NHI_EII_JOBSTATUS_DESC VALUES('B03','傳送中'        )", _
                "INSERT INTO NHI_EII_JOBSTATUS_DESC VALUES('F00','重試次數過多'  )", _
                "INSERT INTO NHI_EII_JOBSTATUS_DESC VALUES('E01','資料庫寫入異常')", _
                "INSERT INTO NHI_EII_JOBSTATUS_DESC VALUES('E02','通訊異常'      )", _
                "INSERT INTO NHI_EII_JOBSTATUS_DESC VALUES('F03','檔案無法存取'  )", _
                "INSERT INTO NHI_EII_JOBSTATUS_DESC VALUES('E04','認證失敗'      )", _
                "INSERT INTO NHI_EII_JOBSTATUS_DESC VALUES('E05','簽章失敗'      )", _
                "INSERT INTO NHI_EII_JOBSTATUS_DESC VALUES('F06','檔案大小異常'  )", _
                "INSERT INTO NHI_EII_JOBSTATUS_DESC VALUES('E07','認證失敗1'     )", _
                "INSERT INTO NHI_EII_JOBSTATUS_DESC VALUES('E08','認證失敗2'     )", _
                "INSERT INTO NHI_EII_JOBSTATUS_DESC VALUES('E09','認證失敗3'     )", _
                "INSERT INTO NHI_EII_JOBSTATUS_DESC VALUES('E10','認證失敗4'     )", _
                "INSERT INTO NHI_EII_JOBSTATUS_DESC VALUES('E11','認證失敗5'     )", _
                "INSERT INTO NHI_EII_JOBSTATUS_DESC VALUES('E20','傳送失敗1'     )", _
                "INSERT INTO NHI_EII_JOBSTATUS_DESC VALUES('E21','傳送失敗2'     )", _
                "INSERT INTO NHI_EII_JOBSTATUS_DESC VALUES('E22','傳送失敗3'     )", _
                "INSERT INTO NHI_EII_JOBSTATUS_DESC VALUES('F10','放棄執行'      )", _
                "INSERT INTO NHI_EII_JOBSTATUS_DESC VALUES('F11','檔案超出接收限定範圍')", _
                "INSERT INTO NHI_EII_JOBSTATUS_DESC VALUES('F12','系統記憶體不足無法傳送該檔案')", _
                "INSERT INTO NHI_EII_JOBSTATUS_DESC VALUES('E50','主機端無回應'      )", _
                "INSERT INTO NHI_EII_JOBSTATUS_DESC VALUES('E51','主機端作業逾時'      )", _
                "INSERT INTO NHI_EII_JOBSTATUS_DESC VALUES('A10','上傳完成等待處理中'      )", _
                "INSERT INTO NHI_EII_JOBSTATUS_DESC VALUES('A11','等待處理中'      )", _
                "INSERT INTO NHI_EII_JOBSTATUS_DESC VALUES('A12','檔案已就緒'      )", _
                "INSERT INTO NHI_EII_JOBSTATUS_DESC VALUES('G01','連線異常')", _
                "INSERT INTO NHI_EII_JOBSTATUS_DESC VALUES('G02','連線異常')", _
                "INSERT INTO NHI_EII_JOBSTATUS_DESC VALUES('G03','仍在處理中(MED)，請稍候')", _
                "INSERT INTO NHI_EII_JOBSTATUS_DESC VALUES('G04','仍在處理中(EII)，請稍候')", _
                "INSERT INTO NHI_EII_JOBSTATUS_DESC VALUES('G05','存檔失敗，請檢查')", _
                "INSERT INTO NHI_EII_JOBSTATUS_DESC VALUES('G06','存檔寫入異常，請檢查')", _
                "INSERT INTO NHI_EII_JOBSTATUS_DESC VALUES('G07','檔案接收失敗')", _
                "INSERT INTO NHI_EII_JOBSTATUS_DESC VALUES('G08','檔案接收完成')", _
                "INSERT INTO NHI_EII_JOBSTATUS_DESC VALUES('F20','重試次數過多'  )", _
                "INSERT INTO NHI_EII_JOBSTATUS_DESC VALUES('F21','重試次數過多'  )", _
                "INSERT INTO NHI_EII_JOBSTATUS_DESC VALUES('A13','啟動下載作業'  )", _
                "INSERT INTO NHI_EII_JOBSTATUS_DESC VALUES('A14','下載作業進行中'  )"}

        ' The upper bound 41 matches the 42 statements in the array, indices 0 to 41; adding a
        ' statement requires raising this bound.
        For i = 0 To 41
            cConn.Execute(sSQL(i))
        Next
    End Sub
    ''' <summary>
    ''' Restarts the service only if it is running; a stopped service is left stopped and nothing is
    ''' reported. Failures are logged and shown in a message box.
    ''' </summary>
    Public Sub ReStartNHIEIIService()
        Try
            Dim sc As ServiceController = New ServiceController("NHIEIIService")
            If sc.Status <> ServiceControllerStatus.Running Then

            Else
                sc.Stop()
                ' If the service does not stop within 30 s, WaitForStatus throws and the catch
                ' below logs and shows it, so Start is never called.
                sc.WaitForStatus(ServiceControllerStatus.Stopped, TimeSpan.FromSeconds(30))
                ' Start is only reached after the stop has been confirmed, since starting a
                ' service that is still stopping would fail.
                sc.Start()
            End If
            sc = Nothing

        Catch ex As Exception
            WriteLog(ex.ToString)
            MsgBox(ex.Message)
        End Try
    End Sub

End Class
