#Region " Imports "

Imports System.Data.Odbc
Imports System.Data.OleDb
Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Threading
Imports Microsoft.Win32

#End Region

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    '為 Windows Form 設計工具的必要項
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents fields bind Handles clauses to the control assigned to them. Replacing a control
    ''' in code rewires its handlers to the new instance.
    ''' </summary>
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents RadioButton4 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton3 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton2 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton1 As System.Windows.Forms.RadioButton
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents DataMain As System.Windows.Forms.DataGridView
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents StopServiceButton As System.Windows.Forms.Button
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Button7 As System.Windows.Forms.Button
    Friend WithEvents Button6 As System.Windows.Forms.Button
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents ServiceController1 As System.ServiceProcess.ServiceController
    Friend WithEvents StartServiceButton As System.Windows.Forms.Button
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents TextBox3 As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Button8 As System.Windows.Forms.Button
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents RadioButton6 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton5 As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Button9 As System.Windows.Forms.Button
    Friend WithEvents TextBox4 As System.Windows.Forms.TextBox
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents Button10 As System.Windows.Forms.Button
    Friend WithEvents Button11 As System.Windows.Forms.Button
    Friend WithEvents Button12 As System.Windows.Forms.Button
    Friend WithEvents SendA_File_TextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Button13 As System.Windows.Forms.Button
    Friend WithEvents DWDirTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents GetButton As System.Windows.Forms.Button
    Friend WithEvents DownloadButton As System.Windows.Forms.Button
    Friend WithEvents SendAButton As System.Windows.Forms.Button
    Friend WithEvents JobIDTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents TypeCodeTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents UpNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents VersionButton As System.Windows.Forms.Button
    Friend WithEvents DataExp_Button14 As System.Windows.Forms.Button
    Friend WithEvents OpenFileDialog2 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents Button15 As System.Windows.Forms.Button
    Friend WithEvents notifyIcon1 As System.Windows.Forms.NotifyIcon
    Friend WithEvents Button14 As System.Windows.Forms.Button
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents Button16 As System.Windows.Forms.Button
    Friend WithEvents Button17 As System.Windows.Forms.Button
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents ComboBox2 As System.Windows.Forms.ComboBox
    Friend WithEvents Label31 As System.Windows.Forms.Label
    Friend WithEvents Label32 As System.Windows.Forms.Label
    Friend WithEvents Button18 As System.Windows.Forms.Button

    Dim COM_Init_Finish_Flag As Boolean '檢查COM PORT 是否設定完成 True (APP)為可結束狀態;False (APP)不可結束
    Dim AP_Exit_Flag As Boolean '檢查主程式是否可以結束 True (APP)為可結束狀態;False (APP)不可結束
    Dim AP_MaintainFlag As Boolean '檢查主程式是否在維護狀態 True 為維護狀態; False 為非維護狀態
    Dim sSQL As String 'ACCESS 語法字串
    Dim MyConn As OleDb.OleDbConnection '連接物件的參考
    Dim MyConn2 As OleDb.OleDbConnection '連接物件的參考
    Dim da As OleDbDataAdapter '資料配接器的參考
    Dim da2 As OleDbDataAdapter '資料配接器的參考
    Dim ds As DataSet '資料集的參考
    Dim tables As DataTableCollection '資料表的參考
    ''' <summary>
    ''' Filled at run time. Empty until set, so anything built from it should not run before startup
    ''' has assigned it.
    ''' </summary>
    Public path As String '儲存本程式執行路徑變數
    Public port As String '儲存本程式介接設備的 Port 號變數
    Public uploadpath As String
    Public b12100state As Boolean '12100 上載狀態
    Public b12200state As Boolean '12200 上載狀態
    Public b12300state As Boolean '12300 上載狀態
    Public b12400state As Boolean '12400 上載狀態
    Public b12500state As Boolean '12500 上載狀態
    Public b12600state As Boolean '12600 上載狀態
    Public pauseFlag As Boolean '暫停傳送中的上載旗號
    Dim ProbeThread As Thread 'Thread 要執行的事項 for daemon
    Dim PollThread As Thread
    Private view As DataView
    Private SID As Integer
    Public CommMessage As String
    Private HostIP As String
    Private AxHostIP As String
    Private SAMHostIP As String
    Private IsHis50 As Boolean
    Private ConnSrc As String
    Private EII_Version As String
    Private EII_ReaderDll_Path As String
    Private EII_Reader_Port As String
    Private XUploadPath As String
    Private EII_ApRoot As String
    Private DLL_Version As String
    Private EII_ReaderDll_Path2 As String
    Private EII_Reader_Port2 As String
    Private XUploadPath2 As String
    Private FileBuffer As String 'String 要寫入檔案內容的緩衝區
    Dim SortColIndex As Integer
    ''' <summary>
    ''' Sizes are kept as a billions part plus a remainder and joined here, e.g. DataGSize 2 and
    ''' DataSize 500 give 2000000500. str() turns the sum into text with a leading space for
    ''' positive values, so the grid sorts this column as text, not by number.
    ''' </summary>
    Public Const SELECT_ALL As String = "Select sHospID as 機構代碼,sSAMID as 安全模組, EIICode as 作業序號,sTypeCode as 類別,sPackName as 檔名, nhi_eii_log_m.JobId as 執行編號,nhi_eii_jobstatus_desc.Description as 狀態,format(RunDT, 'yy/mm/dd hh:mm:ss') as 預計執行日期,format(UpdateDT, 'mm/dd hh:mm:ss') as 更新時間,str((DataGSize*1000000000)+DataSize) as 檔案大小,str((UploadGsize*1000000000)+Uploadsize) as 已傳送 from nhi_eii_log_m,nhi_eii_log_d,nhi_eii_jobstatus_desc where nhi_eii_log_d.JobStatus = 'A00' And nhi_eii_log_m.JobId = nhi_eii_log_d.JobId And nhi_eii_jobstatus_desc.jobStatus = nhi_eii_log_m.JobStatus order by RunDT desc"
    ''' <summary>
    ''' Same columns and joins as SELECT_ALL, but rows whose master JobStatus is 'A99' are left out.
    ''' Keep both strings in step when a column changes.
    ''' </summary>
    Public Const SELECT_NOT_COMPLETED As String = "Select sHospID as 機構代碼,sSAMID as 安全模組, EIICode as 作業序號,sTypeCode as 類別,sPackName as 檔名,nhi_eii_log_m.JobId as 執行編號,nhi_eii_jobstatus_desc.Description as 狀態,format(RunDT, 'yy/mm/dd hh:mm:ss') as 預計執行日期,format(UpdateDT, 'mm/dd hh:mm:ss') as 更新時間,str((DataGSize*1000000000)+DataSize) as 檔案大小,str((UploadGsize*1000000000)+Uploadsize) as 已傳送 from nhi_eii_log_m,nhi_eii_log_d,nhi_eii_jobstatus_desc where nhi_eii_log_m.JobStatus <> 'A99' And nhi_eii_log_d.JobStatus = 'A00' And nhi_eii_log_m.JobId = nhi_eii_log_d.JobId And nhi_eii_jobstatus_desc.jobStatus = nhi_eii_log_m.JobStatus order by RunDT desc"
    ''' <summary>
    ''' This is only the start of a statement: it ends after RunDT, so the caller must append a
    ''' comparison such as a date range. It has no ORDER BY, so row order is whatever Access returns
    ''' unless one is appended.
    ''' </summary>
    Public Const SELECT_RANGE As String = "Select sHospID as 機構代碼,sSAMID as 安全模組, EIICode as 作業序號,sTypeCode as 類別,sPackName as 檔名,nhi_eii_log_m.JobId as 執行編號,nhi_eii_jobstatus_desc.Description as 狀態,format(RunDT, 'yy/mm/dd hh:mm:ss') as 預計執行日期,format(UpdateDT, 'mm/dd hh:mm:ss') as 更新時間,str((DataGSize*1000000000)+DataSize) as 檔案大小,str((UploadGsize*1000000000)+Uploadsize) as 已傳送 from nhi_eii_log_m,nhi_eii_log_d,nhi_eii_jobstatus_desc where nhi_eii_log_d.JobStatus = 'A00' And nhi_eii_log_m.JobId = nhi_eii_log_d.JobId And nhi_eii_jobstatus_desc.jobStatus = nhi_eii_log_m.JobStatus And RunDT "

    Private trd As Thread              '宣告執行緒物件，讓啟動連線的動作在新的thread中執行，避免卡住使用者介面
    Private cConn, rRec As Object      '宣告連線物件，紀錄資料的物件
    Private opMonitorIndex As Long

    ''' <summary>
    ''' Kernel32 Sleep blocks the calling thread. Called on the UI thread, the form stops repainting
    ''' and responding for the whole wait.
    ''' </summary>
    Public Declare Sub Sleep Lib "Kernel32.dll" (ByVal Interval As Long) '設定等待秒數

    'Form 覆寫 Dispose 以清除元件清單。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' components stays Nothing when the designer added no container-owned component, so it
            ' is checked before use.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Placed in Finally so the base form is always disposed, even if disposing a component
            ' throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.StartServiceButton = New System.Windows.Forms.Button()
        Me.StopServiceButton = New System.Windows.Forms.Button()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.RadioButton1 = New System.Windows.Forms.RadioButton()
        Me.RadioButton2 = New System.Windows.Forms.RadioButton()
        Me.RadioButton3 = New System.Windows.Forms.RadioButton()
        Me.RadioButton4 = New System.Windows.Forms.RadioButton()
        Me.DataMain = New System.Windows.Forms.DataGridView()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.ComboBox2 = New System.Windows.Forms.ComboBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.Button5 = New System.Windows.Forms.Button()
        Me.Button6 = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TextBox4 = New System.Windows.Forms.TextBox()
        Me.Button9 = New System.Windows.Forms.Button()
        Me.Button7 = New System.Windows.Forms.Button()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TextBox3 = New System.Windows.Forms.TextBox()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Button18 = New System.Windows.Forms.Button()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.RadioButton5 = New System.Windows.Forms.RadioButton()
        Me.RadioButton6 = New System.Windows.Forms.RadioButton()
        Me.ComboBox1 = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Button8 = New System.Windows.Forms.Button()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.SendA_File_TextBox = New System.Windows.Forms.TextBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.DWDirTextBox = New System.Windows.Forms.TextBox()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.UpNameTextBox = New System.Windows.Forms.TextBox()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.TypeCodeTextBox = New System.Windows.Forms.TextBox()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.JobIDTextBox = New System.Windows.Forms.TextBox()
        Me.Button12 = New System.Windows.Forms.Button()
        Me.SendAButton = New System.Windows.Forms.Button()
        Me.Button13 = New System.Windows.Forms.Button()
        Me.DownloadButton = New System.Windows.Forms.Button()
        Me.GetButton = New System.Windows.Forms.Button()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.VersionButton = New System.Windows.Forms.Button()
        Me.DataExp_Button14 = New System.Windows.Forms.Button()
        Me.Button15 = New System.Windows.Forms.Button()
        Me.Button10 = New System.Windows.Forms.Button()
        Me.Button11 = New System.Windows.Forms.Button()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.Button14 = New System.Windows.Forms.Button()
        Me.Button16 = New System.Windows.Forms.Button()
        Me.Button17 = New System.Windows.Forms.Button()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        CType(Me.DataMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Location = New System.Drawing.Point(9, 9)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(1179, 581)
        Me.TabControl1.TabIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.Label31)
        Me.TabPage1.Controls.Add(Me.Label32)
        Me.TabPage1.Controls.Add(Me.GroupBox1)
        Me.TabPage1.Controls.Add(Me.DataMain)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(1171, 555)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "工作監控"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'Label31
        '
        Me.Label31.AutoSize = True
        Me.Label31.Location = New System.Drawing.Point(1033, 14)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(41, 12)
        Me.Label31.TabIndex = 0
        Me.Label31.Text = "完成："
        '
        'Label32
        '
        Me.Label32.AutoSize = True
        Me.Label32.Location = New System.Drawing.Point(1033, 35)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(41, 12)
        Me.Label32.TabIndex = 1
        Me.Label32.Text = "總數："
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.RadioButton1)
        Me.GroupBox1.Controls.Add(Me.RadioButton2)
        Me.GroupBox1.Controls.Add(Me.RadioButton3)
        Me.GroupBox1.Controls.Add(Me.RadioButton4)
        Me.GroupBox1.Location = New System.Drawing.Point(6, 6)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(1159, 44)
        Me.GroupBox1.TabIndex = 2
        Me.GroupBox1.Text = "顯示範圍"
        '
        'RadioButton1
        '
        Me.RadioButton1.AutoSize = True
        Me.RadioButton1.Checked = True
        Me.RadioButton1.Location = New System.Drawing.Point(16, 18)
        Me.RadioButton1.Name = "RadioButton1"
        Me.RadioButton1.Size = New System.Drawing.Size(99, 16)
        Me.RadioButton1.TabIndex = 0
        Me.RadioButton1.TabStop = True
        Me.RadioButton1.Text = "待處理/未完成"
        Me.RadioButton1.UseVisualStyleBackColor = True
        '
        'RadioButton2
        '
        Me.RadioButton2.AutoSize = True
        Me.RadioButton2.Location = New System.Drawing.Point(140, 18)
        Me.RadioButton2.Name = "RadioButton2"
        Me.RadioButton2.Size = New System.Drawing.Size(47, 16)
        Me.RadioButton2.TabIndex = 1
        Me.RadioButton2.Text = "今日"
        Me.RadioButton2.UseVisualStyleBackColor = True
        '
        'RadioButton3
        '
        Me.RadioButton3.AutoSize = True
        Me.RadioButton3.Location = New System.Drawing.Point(212, 18)
        Me.RadioButton3.Name = "RadioButton3"
        Me.RadioButton3.Size = New System.Drawing.Size(53, 16)
        Me.RadioButton3.TabIndex = 2
        Me.RadioButton3.Text = "7日內"
        Me.RadioButton3.UseVisualStyleBackColor = True
        '
        'RadioButton4
        '
        Me.RadioButton4.AutoSize = True
        Me.RadioButton4.Location = New System.Drawing.Point(290, 18)
        Me.RadioButton4.Name = "RadioButton4"
        Me.RadioButton4.Size = New System.Drawing.Size(47, 16)
        Me.RadioButton4.TabIndex = 3
        Me.RadioButton4.Text = "全部"
        Me.RadioButton4.UseVisualStyleBackColor = True
        '
        'DataMain
        '
        Me.DataMain.AllowUserToAddRows = False
        Me.DataMain.AllowUserToDeleteRows = False
        Me.DataMain.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataMain.Location = New System.Drawing.Point(6, 52)
        Me.DataMain.Name = "DataMain"
        Me.DataMain.ReadOnly = True
        Me.DataMain.RowTemplate.Height = 24
        Me.DataMain.Size = New System.Drawing.Size(1159, 385)
        Me.DataMain.TabIndex = 3
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.GroupBox2)
        Me.TabPage3.Controls.Add(Me.GroupBox3)
        Me.TabPage3.Controls.Add(Me.GroupBox4)
        Me.TabPage3.Controls.Add(Me.GroupBox5)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage3.Size = New System.Drawing.Size(1171, 555)
        Me.TabPage3.TabIndex = 1
        Me.TabPage3.Text = "系統設定"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label2)
        Me.GroupBox2.Controls.Add(Me.ComboBox2)
        Me.GroupBox2.Controls.Add(Me.Label20)
        Me.GroupBox2.Controls.Add(Me.TextBox2)
        Me.GroupBox2.Controls.Add(Me.Button5)
        Me.GroupBox2.Controls.Add(Me.Button6)
        Me.GroupBox2.Controls.Add(Me.Label3)
        Me.GroupBox2.Controls.Add(Me.TextBox4)
        Me.GroupBox2.Controls.Add(Me.Button9)
        Me.GroupBox2.Controls.Add(Me.Button7)
        Me.GroupBox2.Location = New System.Drawing.Point(6, 51)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(1159, 129)
        Me.GroupBox2.TabIndex = 0
        Me.GroupBox2.Text = "讀卡機設定"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(16, 38)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(125, 12)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "讀卡機連接COM Port："
        '
        'ComboBox2
        '
        Me.ComboBox2.FormattingEnabled = True
        Me.ComboBox2.Location = New System.Drawing.Point(231, 33)
        Me.ComboBox2.Name = "ComboBox2"
        Me.ComboBox2.Size = New System.Drawing.Size(96, 20)
        Me.ComboBox2.TabIndex = 1
        '
        'Label20
        '
        Me.Label20.Location = New System.Drawing.Point(388, 38)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(118, 18)
        Me.Label20.TabIndex = 2
        Me.Label20.Text = "Reader.dll 路徑："
        Me.Label20.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TextBox2
        '
        Me.TextBox2.Location = New System.Drawing.Point(554, 35)
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Size = New System.Drawing.Size(331, 22)
        Me.TextBox2.TabIndex = 3
        '
        'Button5
        '
        Me.Button5.Location = New System.Drawing.Point(891, 38)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(62, 23)
        Me.Button5.TabIndex = 4
        Me.Button5.Text = "瀏覽…"
        Me.Button5.UseVisualStyleBackColor = True
        '
        'Button6
        '
        Me.Button6.Location = New System.Drawing.Point(1041, 26)
        Me.Button6.Name = "Button6"
        Me.Button6.Size = New System.Drawing.Size(110, 45)
        Me.Button6.TabIndex = 5
        Me.Button6.Text = "儲存設定"
        Me.Button6.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(16, 88)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(113, 12)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "上傳檔案存放目錄："
        '
        'TextBox4
        '
        Me.TextBox4.Location = New System.Drawing.Point(140, 85)
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.Size = New System.Drawing.Size(793, 22)
        Me.TextBox4.TabIndex = 7
        '
        'Button9
        '
        Me.Button9.Location = New System.Drawing.Point(973, 88)
        Me.Button9.Name = "Button9"
        Me.Button9.Size = New System.Drawing.Size(62, 23)
        Me.Button9.TabIndex = 8
        Me.Button9.Text = "瀏覽…"
        Me.Button9.UseVisualStyleBackColor = True
        '
        'Button7
        '
        Me.Button7.Location = New System.Drawing.Point(1041, 77)
        Me.Button7.Name = "Button7"
        Me.Button7.Size = New System.Drawing.Size(110, 41)
        Me.Button7.TabIndex = 9
        Me.Button7.Text = "還原設定"
        Me.Button7.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.Label5)
        Me.GroupBox3.Controls.Add(Me.TextBox3)
        Me.GroupBox3.Controls.Add(Me.Button3)
        Me.GroupBox3.Location = New System.Drawing.Point(6, 186)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(1159, 93)
        Me.GroupBox3.TabIndex = 1
        Me.GroupBox3.Text = "服務記錄檔"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(14, 33)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(77, 12)
        Me.Label5.TabIndex = 0
        Me.Label5.Text = "今日記錄檔："
        '
        'TextBox3
        '
        Me.TextBox3.Location = New System.Drawing.Point(92, 30)
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.ReadOnly = True
        Me.TextBox3.Size = New System.Drawing.Size(940, 22)
        Me.TextBox3.TabIndex = 1
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(1041, 24)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(110, 36)
        Me.Button3.TabIndex = 2
        Me.Button3.Text = "開啟記錄檔"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.Label7)
        Me.GroupBox4.Controls.Add(Me.Button18)
        Me.GroupBox4.Controls.Add(Me.CheckBox1)
        Me.GroupBox4.Controls.Add(Me.RadioButton5)
        Me.GroupBox4.Controls.Add(Me.RadioButton6)
        Me.GroupBox4.Controls.Add(Me.ComboBox1)
        Me.GroupBox4.Controls.Add(Me.Label6)
        Me.GroupBox4.Controls.Add(Me.Button8)
        Me.GroupBox4.Location = New System.Drawing.Point(6, 294)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(1159, 145)
        Me.GroupBox4.TabIndex = 2
        Me.GroupBox4.Text = "資料庫維護"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(16, 39)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(449, 12)
        Me.Label7.TabIndex = 0
        Me.Label7.Text = "重置資料庫：備份目前的資料庫、建立新的資料庫，並只轉入尚未完成的工作。"
        '
        'Button18
        '
        Me.Button18.Location = New System.Drawing.Point(1041, 39)
        Me.Button18.Name = "Button18"
        Me.Button18.Size = New System.Drawing.Size(110, 36)
        Me.Button18.TabIndex = 1
        Me.Button18.Text = "重置資料庫"
        Me.Button18.UseVisualStyleBackColor = True
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Location = New System.Drawing.Point(16, 99)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(216, 16)
        Me.CheckBox1.TabIndex = 2
        Me.CheckBox1.Text = "重置時一併刪除已完成工作的XML暫存檔"
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'RadioButton5
        '
        Me.RadioButton5.AutoSize = True
        Me.RadioButton5.Checked = True
        Me.RadioButton5.Location = New System.Drawing.Point(250, 98)
        Me.RadioButton5.Name = "RadioButton5"
        Me.RadioButton5.Size = New System.Drawing.Size(119, 16)
        Me.RadioButton5.TabIndex = 3
        Me.RadioButton5.TabStop = True
        Me.RadioButton5.Text = "清除全部已完成工作"
        Me.RadioButton5.UseVisualStyleBackColor = True
        '
        'RadioButton6
        '
        Me.RadioButton6.AutoSize = True
        Me.RadioButton6.Location = New System.Drawing.Point(390, 98)
        Me.RadioButton6.Name = "RadioButton6"
        Me.RadioButton6.Size = New System.Drawing.Size(95, 16)
        Me.RadioButton6.TabIndex = 4
        Me.RadioButton6.Text = "清除已完成超過"
        Me.RadioButton6.UseVisualStyleBackColor = True
        '
        'ComboBox1
        '
        Me.ComboBox1.FormattingEnabled = True
        Me.ComboBox1.Location = New System.Drawing.Point(494, 98)
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(60, 20)
        Me.ComboBox1.TabIndex = 5
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(558, 102)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(53, 12)
        Me.Label6.TabIndex = 6
        Me.Label6.Text = "天的工作"
        '
        'Button8
        '
        Me.Button8.Location = New System.Drawing.Point(1041, 96)
        Me.Button8.Name = "Button8"
        Me.Button8.Size = New System.Drawing.Size(110, 36)
        Me.Button8.TabIndex = 7
        Me.Button8.Text = "清除工作記錄"
        Me.Button8.UseVisualStyleBackColor = True
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.Label8)
        Me.GroupBox5.Controls.Add(Me.Label14)
        Me.GroupBox5.Controls.Add(Me.Label9)
        Me.GroupBox5.Controls.Add(Me.Label15)
        Me.GroupBox5.Controls.Add(Me.Label10)
        Me.GroupBox5.Controls.Add(Me.Label16)
        Me.GroupBox5.Controls.Add(Me.Label11)
        Me.GroupBox5.Controls.Add(Me.Label17)
        Me.GroupBox5.Controls.Add(Me.Label12)
        Me.GroupBox5.Controls.Add(Me.Label18)
        Me.GroupBox5.Controls.Add(Me.Label13)
        Me.GroupBox5.Controls.Add(Me.Label19)
        Me.GroupBox5.Controls.Add(Me.Label29)
        Me.GroupBox5.Controls.Add(Me.Label28)
        Me.GroupBox5.Location = New System.Drawing.Point(6, 445)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(1159, 82)
        Me.GroupBox5.TabIndex = 3
        Me.GroupBox5.Text = "主機連線狀態（每 30 秒檢查一次）"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("PMingLiU", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.Label8.Location = New System.Drawing.Point(16, 42)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(55, 21)
        Me.Label8.TabIndex = 0
        Me.Label8.Text = "12100"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Font = New System.Drawing.Font("PMingLiU", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.Label14.Location = New System.Drawing.Point(103, 42)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(26, 21)
        Me.Label14.TabIndex = 1
        Me.Label14.Text = "--"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("PMingLiU", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.Label9.Location = New System.Drawing.Point(160, 42)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(55, 21)
        Me.Label9.TabIndex = 2
        Me.Label9.Text = "12200"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Font = New System.Drawing.Font("PMingLiU", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.Label15.Location = New System.Drawing.Point(247, 42)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(26, 21)
        Me.Label15.TabIndex = 3
        Me.Label15.Text = "--"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("PMingLiU", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.Label10.Location = New System.Drawing.Point(301, 42)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(55, 21)
        Me.Label10.TabIndex = 4
        Me.Label10.Text = "12300"
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Font = New System.Drawing.Font("PMingLiU", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.Label16.Location = New System.Drawing.Point(388, 42)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(26, 21)
        Me.Label16.TabIndex = 5
        Me.Label16.Text = "--"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("PMingLiU", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.Label11.Location = New System.Drawing.Point(448, 42)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(55, 21)
        Me.Label11.TabIndex = 6
        Me.Label11.Text = "12400"
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Font = New System.Drawing.Font("PMingLiU", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.Label17.Location = New System.Drawing.Point(535, 42)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(26, 21)
        Me.Label17.TabIndex = 7
        Me.Label17.Text = "--"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Font = New System.Drawing.Font("PMingLiU", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.Label12.Location = New System.Drawing.Point(597, 42)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(55, 21)
        Me.Label12.TabIndex = 8
        Me.Label12.Text = "12500"
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Font = New System.Drawing.Font("PMingLiU", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.Label18.Location = New System.Drawing.Point(684, 42)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(26, 21)
        Me.Label18.TabIndex = 9
        Me.Label18.Text = "--"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Font = New System.Drawing.Font("PMingLiU", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.Label13.Location = New System.Drawing.Point(737, 42)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(55, 21)
        Me.Label13.TabIndex = 10
        Me.Label13.Text = "12600"
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Font = New System.Drawing.Font("PMingLiU", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.Label19.Location = New System.Drawing.Point(824, 42)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(26, 21)
        Me.Label19.TabIndex = 11
        Me.Label19.Text = "--"
        '
        'Label29
        '
        Me.Label29.AutoSize = True
        Me.Label29.Font = New System.Drawing.Font("PMingLiU", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.Label29.Location = New System.Drawing.Point(877, 42)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(77, 21)
        Me.Label29.TabIndex = 12
        Me.Label29.Text = "AX12400"
        '
        'Label28
        '
        Me.Label28.AutoSize = True
        Me.Label28.Font = New System.Drawing.Font("PMingLiU", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.Label28.Location = New System.Drawing.Point(964, 42)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(26, 21)
        Me.Label28.TabIndex = 13
        Me.Label28.Text = "--"
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.Label21)
        Me.TabPage2.Controls.Add(Me.SendA_File_TextBox)
        Me.TabPage2.Controls.Add(Me.Label22)
        Me.TabPage2.Controls.Add(Me.DWDirTextBox)
        Me.TabPage2.Controls.Add(Me.Label23)
        Me.TabPage2.Controls.Add(Me.UpNameTextBox)
        Me.TabPage2.Controls.Add(Me.Label24)
        Me.TabPage2.Controls.Add(Me.TypeCodeTextBox)
        Me.TabPage2.Controls.Add(Me.Label25)
        Me.TabPage2.Controls.Add(Me.JobIDTextBox)
        Me.TabPage2.Controls.Add(Me.Button12)
        Me.TabPage2.Controls.Add(Me.SendAButton)
        Me.TabPage2.Controls.Add(Me.Button13)
        Me.TabPage2.Controls.Add(Me.DownloadButton)
        Me.TabPage2.Controls.Add(Me.GetButton)
        Me.TabPage2.Controls.Add(Me.Label27)
        Me.TabPage2.Controls.Add(Me.VersionButton)
        Me.TabPage2.Controls.Add(Me.DataExp_Button14)
        Me.TabPage2.Controls.Add(Me.Button15)
        Me.TabPage2.Controls.Add(Me.Button10)
        Me.TabPage2.Controls.Add(Me.Button11)
        Me.TabPage2.Controls.Add(Me.Label30)
        Me.TabPage2.Controls.Add(Me.Button14)
        Me.TabPage2.Controls.Add(Me.Button16)
        Me.TabPage2.Controls.Add(Me.Button17)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(1171, 555)
        Me.TabPage2.TabIndex = 2
        Me.TabPage2.Text = "測試工具"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(16, 24)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(102, 12)
        Me.Label21.TabIndex = 0
        Me.Label21.Text = "上傳檔案(SendA)："
        '
        'SendA_File_TextBox
        '
        Me.SendA_File_TextBox.Location = New System.Drawing.Point(190, 20)
        Me.SendA_File_TextBox.Name = "SendA_File_TextBox"
        Me.SendA_File_TextBox.Size = New System.Drawing.Size(713, 22)
        Me.SendA_File_TextBox.TabIndex = 1
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Location = New System.Drawing.Point(16, 59)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(120, 12)
        Me.Label22.TabIndex = 2
        Me.Label22.Text = "存放目錄(下載/Log)："
        '
        'DWDirTextBox
        '
        Me.DWDirTextBox.Location = New System.Drawing.Point(190, 55)
        Me.DWDirTextBox.Name = "DWDirTextBox"
        Me.DWDirTextBox.Size = New System.Drawing.Size(713, 22)
        Me.DWDirTextBox.TabIndex = 3
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Location = New System.Drawing.Point(16, 94)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(60, 12)
        Me.Label23.TabIndex = 4
        Me.Label23.Text = "上傳檔名："
        '
        'UpNameTextBox
        '
        Me.UpNameTextBox.Location = New System.Drawing.Point(190, 90)
        Me.UpNameTextBox.Name = "UpNameTextBox"
        Me.UpNameTextBox.Size = New System.Drawing.Size(713, 22)
        Me.UpNameTextBox.TabIndex = 5
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Location = New System.Drawing.Point(16, 129)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(84, 12)
        Me.Label24.TabIndex = 6
        Me.Label24.Text = "檔案類別代碼："
        '
        'TypeCodeTextBox
        '
        Me.TypeCodeTextBox.Location = New System.Drawing.Point(190, 125)
        Me.TypeCodeTextBox.Name = "TypeCodeTextBox"
        Me.TypeCodeTextBox.Size = New System.Drawing.Size(120, 22)
        Me.TypeCodeTextBox.TabIndex = 7
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Location = New System.Drawing.Point(16, 164)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(102, 12)
        Me.Label25.TabIndex = 8
        Me.Label25.Text = "作業編號(JobID)："
        '
        'JobIDTextBox
        '
        Me.JobIDTextBox.Location = New System.Drawing.Point(190, 160)
        Me.JobIDTextBox.Name = "JobIDTextBox"
        Me.JobIDTextBox.Size = New System.Drawing.Size(713, 22)
        Me.JobIDTextBox.TabIndex = 9
        '
        'Button12
        '
        Me.Button12.Location = New System.Drawing.Point(922, 19)
        Me.Button12.Name = "Button12"
        Me.Button12.Size = New System.Drawing.Size(64, 24)
        Me.Button12.TabIndex = 10
        Me.Button12.Text = "選擇…"
        Me.Button12.UseVisualStyleBackColor = True
        '
        'SendAButton
        '
        Me.SendAButton.Location = New System.Drawing.Point(993, 18)
        Me.SendAButton.Name = "SendAButton"
        Me.SendAButton.Size = New System.Drawing.Size(160, 26)
        Me.SendAButton.TabIndex = 11
        Me.SendAButton.Text = "上傳檔案 (SendA)"
        Me.SendAButton.UseVisualStyleBackColor = True
        '
        'Button13
        '
        Me.Button13.Location = New System.Drawing.Point(922, 54)
        Me.Button13.Name = "Button13"
        Me.Button13.Size = New System.Drawing.Size(64, 24)
        Me.Button13.TabIndex = 12
        Me.Button13.Text = "選擇…"
        Me.Button13.UseVisualStyleBackColor = True
        '
        'DownloadButton
        '
        Me.DownloadButton.Location = New System.Drawing.Point(993, 53)
        Me.DownloadButton.Name = "DownloadButton"
        Me.DownloadButton.Size = New System.Drawing.Size(160, 26)
        Me.DownloadButton.TabIndex = 13
        Me.DownloadButton.Text = "下載檔案"
        Me.DownloadButton.UseVisualStyleBackColor = True
        '
        'GetButton
        '
        Me.GetButton.Location = New System.Drawing.Point(993, 158)
        Me.GetButton.Name = "GetButton"
        Me.GetButton.Size = New System.Drawing.Size(160, 26)
        Me.GetButton.TabIndex = 14
        Me.GetButton.Text = "查詢作業狀態 (GET)"
        Me.GetButton.UseVisualStyleBackColor = True
        '
        'Label27
        '
        Me.Label27.AutoSize = True
        Me.Label27.Location = New System.Drawing.Point(190, 190)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(577, 12)
        Me.Label27.TabIndex = 15
        Me.Label27.Text = "作業編號輸入 log 或 logN（N 為天數）再按「查詢作業狀態」，可把最近 N 天的記錄檔打包到存放目錄。"
        '
        'VersionButton
        '
        Me.VersionButton.Location = New System.Drawing.Point(16, 230)
        Me.VersionButton.Name = "VersionButton"
        Me.VersionButton.Size = New System.Drawing.Size(140, 32)
        Me.VersionButton.TabIndex = 16
        Me.VersionButton.Text = "查詢元件版本"
        Me.VersionButton.UseVisualStyleBackColor = True
        '
        'DataExp_Button14
        '
        Me.DataExp_Button14.Location = New System.Drawing.Point(162, 230)
        Me.DataExp_Button14.Name = "DataExp_Button14"
        Me.DataExp_Button14.Size = New System.Drawing.Size(140, 32)
        Me.DataExp_Button14.TabIndex = 17
        Me.DataExp_Button14.Text = "匯出目前清單 (CSV)"
        Me.DataExp_Button14.UseVisualStyleBackColor = True
        '
        'Button15
        '
        Me.Button15.Location = New System.Drawing.Point(308, 230)
        Me.Button15.Name = "Button15"
        Me.Button15.Size = New System.Drawing.Size(140, 32)
        Me.Button15.TabIndex = 18
        Me.Button15.Text = "備用"
        Me.Button15.UseVisualStyleBackColor = True
        '
        'Button10
        '
        Me.Button10.Location = New System.Drawing.Point(454, 230)
        Me.Button10.Name = "Button10"
        Me.Button10.Size = New System.Drawing.Size(140, 32)
        Me.Button10.TabIndex = 19
        Me.Button10.Text = "備用"
        Me.Button10.UseVisualStyleBackColor = True
        '
        'Button11
        '
        Me.Button11.Location = New System.Drawing.Point(600, 230)
        Me.Button11.Name = "Button11"
        Me.Button11.Size = New System.Drawing.Size(140, 32)
        Me.Button11.TabIndex = 20
        Me.Button11.Text = "備用"
        Me.Button11.UseVisualStyleBackColor = True
        '
        'Label30
        '
        Me.Label30.AutoSize = True
        Me.Label30.Location = New System.Drawing.Point(16, 284)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(329, 12)
        Me.Label30.TabIndex = 21
        Me.Label30.Text = "元件介面測試（結果顯示在作業編號欄）："
        '
        'Button14
        '
        Me.Button14.Location = New System.Drawing.Point(16, 305)
        Me.Button14.Name = "Button14"
        Me.Button14.Size = New System.Drawing.Size(200, 32)
        Me.Button14.TabIndex = 22
        Me.Button14.Text = "啟動服務 (EIIServiceStart)"
        Me.Button14.UseVisualStyleBackColor = True
        '
        'Button16
        '
        Me.Button16.Location = New System.Drawing.Point(222, 305)
        Me.Button16.Name = "Button16"
        Me.Button16.Size = New System.Drawing.Size(200, 32)
        Me.Button16.TabIndex = 23
        Me.Button16.Text = "查詢作業 (NHI_Get)"
        Me.Button16.UseVisualStyleBackColor = True
        '
        'Button17
        '
        Me.Button17.Location = New System.Drawing.Point(428, 305)
        Me.Button17.Name = "Button17"
        Me.Button17.Size = New System.Drawing.Size(200, 32)
        Me.Button17.TabIndex = 24
        Me.Button17.Text = "重置資料庫 (EIIResetDB)"
        Me.Button17.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Font = New System.Drawing.Font("PMingLiU", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.Button1.Location = New System.Drawing.Point(551, 612)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(120, 40)
        Me.Button1.TabIndex = 1
        Me.Button1.Text = "隱藏視窗"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.Font = New System.Drawing.Font("PMingLiU", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.Button2.Location = New System.Drawing.Point(680, 612)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(120, 40)
        Me.Button2.TabIndex = 2
        Me.Button2.Text = "畫面暫停"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'StartServiceButton
        '
        Me.StartServiceButton.Font = New System.Drawing.Font("PMingLiU", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.StartServiceButton.Location = New System.Drawing.Point(809, 612)
        Me.StartServiceButton.Name = "StartServiceButton"
        Me.StartServiceButton.Size = New System.Drawing.Size(120, 40)
        Me.StartServiceButton.TabIndex = 3
        Me.StartServiceButton.Text = "啟動傳送服務"
        Me.StartServiceButton.UseVisualStyleBackColor = True
        '
        'StopServiceButton
        '
        Me.StopServiceButton.Font = New System.Drawing.Font("PMingLiU", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.StopServiceButton.Location = New System.Drawing.Point(938, 612)
        Me.StopServiceButton.Name = "StopServiceButton"
        Me.StopServiceButton.Size = New System.Drawing.Size(120, 40)
        Me.StopServiceButton.TabIndex = 4
        Me.StopServiceButton.Text = "停止傳送服務"
        Me.StopServiceButton.UseVisualStyleBackColor = True
        '
        'Button4
        '
        Me.Button4.Font = New System.Drawing.Font("PMingLiU", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.Button4.Location = New System.Drawing.Point(1067, 612)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(120, 40)
        Me.Button4.TabIndex = 5
        Me.Button4.Text = "結束程式"
        Me.Button4.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("PMingLiU", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.Label4.Location = New System.Drawing.Point(12, 603)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(206, 16)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "NHI_EII 服務狀態：檢查中"
        '
        'Label1
        '
        Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("PMingLiU", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.Label1.Location = New System.Drawing.Point(12, 635)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(143, 16)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "C: 磁碟剩餘空間："
        '
        'Label26
        '
        Me.Label26.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label26.AutoSize = True
        Me.Label26.Font = New System.Drawing.Font("PMingLiU", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.Label26.Location = New System.Drawing.Point(158, 635)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(56, 16)
        Me.Label26.TabIndex = 8
        Me.Label26.Text = "計算中"
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "reader.dll"
        Me.OpenFileDialog1.Filter = "dll files (*.dll)|*.dll|All files (*.*)|*.*"
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(1197, 670)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.StartServiceButton)
        Me.Controls.Add(Me.StopServiceButton)
        Me.Controls.Add(Me.Button4)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label26)
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "醫療資料傳輸共通介面"
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        CType(Me.DataMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
