' Client end of a Windows named pipe. Connect waits for a free pipe instance with WaitNamedPipe
' and the TimeOut value, opens it with CreateFile in overlapped mode, and wraps the handle in an
' asynchronous FileStream returned by ClientStream. Whether the handle is valid is the only
' connection state: it gates FullName changes, ClientStream and repeat Connect calls. Close or
' Dispose releases the stream and handle.
Option Explicit On
Option Strict On
Option Infer Off

Imports Microsoft.Win32.SafeHandles
Imports System.Runtime.InteropServices ' for Marshal
Imports System.ComponentModel ' for Win32Exception

Public Class PipeClient
    Implements IDisposable

    ''' <summary>
    ''' It starts as a zero handle that the constructor marks invalid, so IsConnected begins False.
    ''' </summary>
    Private mHandle As New SafeFileHandle(IntPtr.Zero, True)
    Private mBufferSize As Integer
    Private mFullName As String
    ''' <summary>
    ''' The default of 65535 is the largest UInt16; it goes to WaitNamedPipe as the wait in
    ''' milliseconds.
    ''' </summary>
    Private mTimeOut As UInt16 = UInt16.MaxValue
    Private mStream As IO.Stream

#Region " New Method Declared "
    Public Sub New(ByVal fullName As String, ByVal bufferSize As Integer)
        Me.mBufferSize = bufferSize
        Me.mFullName = fullName
        ' for safety until we know that we can relinquish ownership.
        Me.mHandle.SetHandleAsInvalid()
    End Sub
    ''' <summary>
    ''' The default buffer for the FileStream is 2048 bytes.
    ''' </summary>
    Public Sub New(ByVal fullName As String)
        Me.New(fullName, 2048)
    End Sub
#End Region

    Private Function GetStream() As IO.Stream
        If mHandle.IsInvalid Then Throw New InvalidOperationException("Client not connected.")
        ' isAsync True matches the FILE_FLAG_OVERLAPPED flag used when Connect opens the handle.
        Return New IO.FileStream(mHandle, IO.FileAccess.ReadWrite, mBufferSize, True)
    End Function


    ''' <summary>
    ''' It always throws, wrapping the last Win32 error in an InvalidOperationException whose inner
    ''' exception is the Win32Exception. Connect depends on it never returning.
    ''' </summary>
    Private Sub ThrowUnknownException(ByVal FunctionName As String)
        Dim ex As New Win32Exception(Marshal.GetLastWin32Error)
        Throw New InvalidOperationException("Error #" & Marshal.GetLastWin32Error & " was returned by the operating system while calling " & _
                    FunctionName & ". Description: " & ex.Message, ex)
    End Sub

#Region "Public Properties"
    Public ReadOnly Property IsConnected() As Boolean
        Get
            Return Not Me.mHandle.IsInvalid
        End Get
    End Property

    Public Property FullName() As String
        Get
            Return Me.mFullName
        End Get
        Set(ByVal value As String)
            ' The name can be changed only before Connect or after Close.
            If Not Me.IsConnected Then
                Me.mFullName = value
            Else
                Throw New InvalidOperationException("Property is read-only while the client is connected.")
            End If

            Dim client As New System.Net.Sockets.TcpClient
            client.Close()
        End Set
    End Property
    Public Property TimeOut() As UInt16
        Get
            Return Me.mTimeOut
        End Get
        Set(ByVal value As UInt16)
            Me.mTimeOut = value
        End Set
    End Property
    ''' <summary>
    ''' While disconnected it throws rather than returning Nothing.
    ''' </summary>
    Public ReadOnly Property ClientStream() As IO.Stream
        Get
            If Me.IsConnected Then Return mStream
            Throw New InvalidOperationException("Not connected")
        End Get
    End Property

#End Region

#Region "Methods"
    Public Sub Connect()
        If Me.IsConnected Then Throw New InvalidOperationException("Already connected. Call Close() first.")

        ' A nonzero result means an instance of the pipe became available within TimeOut.
        If NativeMethods.WaitNamedPipe(mFullName, TimeOut) <> 0 Then
            Me.mHandle = New SafeFileHandle(NativeMethods.CreateFile(Me.FullName, _
                     3, _
                     NativeMethods.PipeShare.Read Or NativeMethods.PipeShare.Write, 0, NativeMethods.PipeCreationDisposition.OpenExisting, _
                     NativeMethods.FILE_FLAG_OVERLAPPED, 0), True)

            ' The stream is built as soon as the handle is valid, so ClientStream works whenever
            ' IsConnected is True.
            If Me.mHandle.IsInvalid Then
                ThrowUnknownException("CreateFile")
            Else
                ' try to get the stream now so we can set our state
                Me.mStream = Me.GetStream()
            End If
        Else
            ' The error code is read straight after the failed call so that no later call replaces
            ' it.
            Dim err As Integer = Marshal.GetLastWin32Error
            ' A missing pipe and a timeout have their own exceptions. Every other code goes
            ' through ThrowUnknownException.
            Select Case err
                Case NativeMethods.Errors.ERROR_FILE_NOT_FOUND
                    Throw New IO.FileNotFoundException("A pipe with the specified name is not open on the target machine.", Me.FullName)
                Case NativeMethods.Errors.ERROR_SEM_TIMEOUT
                    Throw New TimeoutException("The connect operation timed out.")
                Case Else
                    ThrowUnknownException("WaitNamedPipe")
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Closing the FileStream releases the handle it wraps. Marking the handle invalid then makes
    ''' IsConnected False, so Connect can be called again.
    ''' </summary>
    Public Sub Close()
        Me.mStream.Close()
        Me.mHandle.SetHandleAsInvalid()
    End Sub
#End Region

#Region " IDisposable Support "
    ' IDisposable
    Private disposedValue As Boolean = False        ' To detect redundant calls
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        ' disposedValue makes repeated Dispose calls do nothing. The stream is disposed (and
        ' flushed) before the handle is closed.
        If Not Me.disposedValue Then
            If disposing Then
                If mStream IsNot Nothing Then mStream.Dispose()
                ' dispose of the handle
                mHandle.Close()
            End If

            ' make sure this is impossible to use again.
            Me.disposedValue = True
        End If
    End Sub

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        ' The object has no finalizer of its own, so telling the GC to skip finalization loses no
        ' cleanup.
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
