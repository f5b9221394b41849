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
    Dim Thread1 As Thread 'Thread 要執行的事項 for daemon
    Dim Thread2 As Thread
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
End Class
