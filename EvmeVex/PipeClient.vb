Imports System.IO
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports Microsoft.Win32.SafeHandles
''' <summary>
''' A client for an existing named pipe. Connect once, and call Close before connecting again.
''' </summary>
Public Class PipeClient
    Implements IDisposable

    ' Named pipe client class

    ' Instance Variables
    Private mHandle As New SafeFileHandle(IntPtr.Zero, True)
    Private mBufferSize As Integer
    Private mFullName As String
    ''' <summary>
    ''' This is passed to WaitNamedPipe in milliseconds, so &amp;HFFFF waits up to 65535 ms,
    ''' about 65.5 seconds.
    ''' </summary>
    Private mTimeOut As UInt16 = &HFFFFUS
    Private mStream As Stream

    'Single constructor only
    Public Sub New(ByVal fullName As String, ByVal bufferSize As Integer)
        ' Client constructor
        mBufferSize = bufferSize
        mFullName = fullName
        ' The handle starts invalid, so IsConnected stays False until Connect succeeds.
        mHandle.SetHandleAsInvalid()
    End Sub
    Public Sub New(ByVal fullName As String)
        Me.New(fullName, 2048) 'Default buffer size of 2KB
    End Sub


    'Private methods
    Private Function GetStream() As Stream
        ' We assume that the handle has already been set when this function is called

        If mHandle.IsInvalid Then
            Throw New InvalidOperationException("Client not connected.")
        End If
        ' The last argument opens the stream for asynchronous I/O over the pipe handle.
        Return New FileStream(mHandle, FileAccess.ReadWrite, mBufferSize, True)
    End Function

    Private Sub ThrowUnknownException(ByVal FunctionName As String)
        Dim NativeEx As New Win32Exception(Marshal.GetLastWin32Error)

        ' The error code must be read before any other native call that could overwrite it.
        Throw New InvalidOperationException("Error #" & Marshal.GetLastWin32Error() _
           & " was returned by the operating system while calling " _
           & FunctionName & ". Description: " & NativeEx.Message, NativeEx)
    End Sub
    'Properties
    Public ReadOnly Property IsConnected() As Boolean
        Get
            Return Not mHandle.IsInvalid
        End Get
    End Property


    Public Property FullName() As String
        Get
            Return mFullName
        End Get
        Set(ByVal value As String)
            ' The pipe name can change only while disconnected.
            If Not IsConnected Then mFullName = value _
                 Else Throw New InvalidOperationException("Property is read-only while the client is connected.")
            Dim openSock As New System.Net.Sockets.TcpClient
            openSock.Close()
        End Set
    End Property

    Public Property TimeOut() As UInt16
        Get
            Return mTimeOut
        End Get
        Set(ByVal value As UInt16)
            mTimeOut = value
        End Set
    End Property

    Public ReadOnly Property ClientStream() As Stream
        Get
            If IsConnected Then Return mStream Else Throw New InvalidOperationException("Not connected")
        End Get
    End Property

    'Methods
    Public Sub Connect()
        If IsConnected Then Throw New InvalidOperationException("Already connected. Call Close() first.")
        ' A zero return means failure. File-not-found and semaphore-timeout map to
        ' FileNotFoundException and TimeoutException, and any other code becomes
        ' InvalidOperationException.
        If NativeMethods.WaitNamedPipe(mFullName, TimeOut) = 0 Then
            'The pipe is not connected - call a function to find out why
            Dim LastError As Integer = Marshal.GetLastWin32Error()
            If LastError = NativeMethods.Errors.ERROR_FILE_NOT_FOUND Then Throw New FileNotFoundException("A pipe with the specified name is not open on the target machine.", FullName)
            If LastError = NativeMethods.Errors.ERROR_SEM_TIMEOUT Then Throw New TimeoutException("The connect operation timed out.")
            Me.ThrowUnknownException("WaitNamedPipe") 'This wasn't a documented error return
        Else
            'We can connect - so call CreateFile
            mHandle = New SafeFileHandle(NativeMethods.CreateFile(FullName, _
               NativeMethods.PipeAccessRights.GenericRead Or NativeMethods.PipeAccessRights.GenericWrite, _
               NativeMethods.PipeShare.Read Or NativeMethods.PipeShare.Write, 0, _
               NativeMethods.PipeCreationDisposition.OpenExisting, NativeMethods.FILE_FLAG_OVERLAPPED, 0), True)

            If mHandle.IsInvalid Then
                Me.ThrowUnknownException("CreateFile") 'This wasn't a documented error return
            Else
                'We're connected!!
                mStream = GetStream()
            End If
        End If
    End Sub

    Public Overloads Sub Close()
        ' This needs a prior successful Connect, because mStream is set only there. Closing
        ' the FileStream releases the handle it wraps, and SetHandleAsInvalid then makes
        ' IsConnected False.
        mStream.Close()
        mHandle.SetHandleAsInvalid()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) sub
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    'Implementation of IDisposable
    Private disposedValue As Boolean = False        ' To detect redundant calls
    ''' <summary>
    ''' disposedValue makes repeated calls do nothing after the first one.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' The stream goes first, so it can flush through the handle before that closes;
                ' it is Nothing when Connect never succeeded.
                If mStream IsNot Nothing Then mStream.Dispose()
                mHandle.Close()
            End If
        End If
        Me.disposedValue = True
    End Sub

End Class
