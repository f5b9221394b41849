Imports Microsoft.Win32.SafeHandles, System.IO
Imports System.ComponentModel, System.Runtime.InteropServices
Imports System.Threading

''' <summary>
''' Wraps one instance of a named pipe created by CreateNamedPipe; one instance serves one client.
''' </summary>
Friend Class ServerPipeInstance
Implements IDisposable

    '// Internal fields holding pipe information.
    Private mAccess As FileAccess
    ''' <summary>
    ''' These values are kept so GetStream opens its FileStream with the same access, buffer size
    ''' and async mode as the pipe.
    ''' </summary>
    Private mBufferSize As Integer
    Private mIsAsync As Boolean

    '// Returns the stream used to do I/O with the
    '// client.
    Public Function GetStream() As Stream
        ' The async flag must match how the handle was opened; both use mIsAsync. Each call makes
        ' a new FileStream over the same handle.
        Return New FileStream(Me.Handle, Me.mAccess, Me.mBufferSize, Me.mIsAsync)
    End Function

    '// Pipe name.
    Private mName As String
    ''' <summary>
    ''' Setting Name after construction changes only FullName. The pipe already exists under the
    ''' name given to the constructor.
    ''' </summary>
    Public Property Name() As String
        Set(ByVal Value As String)
            mName = Value
        End Set
        Get
            Return mName
        End Get
    End Property

    '// Returns the fullname of the pipe.
    Public ReadOnly Property FullName() As String
        Get
            ' For example, Name "abc" gives "\\.\pipe\abc", a pipe on the local machine.
            Return "\\.\pipe\" & Me.Name
        End Get
    End Property

    '// SafeFileHandle that represends the pipe.
    Private mHandle As SafeFileHandle
    ''' <summary>
    ''' The handle is created with ownsHandle True, so closing it closes the pipe instance.
    ''' </summary>
    Public ReadOnly Property Handle() As SafeFileHandle
        Get
            Return Me.mHandle
        End Get
    End Property

    '// Constructor.
    Public Sub New(ByVal name As String, _
                   ByVal access As FileAccess, _
                   ByVal bufferSize As Integer, _
                   ByVal isAsync As Boolean)
        '// Check that the pipe name is correct.
        If name.Contains("\") Or name = "" _
          Or name.Length > 247 Then
            ' The 9-character "\\.\pipe\" prefix plus 247 characters gives a full name of at most
            ' 256 characters.
            Throw New _
            ArgumentException("Pipe name must be between 1 and 247 characters " _
              & "long and it cannot contain backslash (\).")
        End If

        '// Set the pipe properties.
        Me.mAccess = access
        Me.mBufferSize = bufferSize
        Me.mIsAsync = isAsync
        Me.mName = name

        '// Set the access constant.
        Dim openMode As Integer = access

        ' openMode starts as the FileAccess value: Read 1, Write 2 and ReadWrite 3 match the inbound,
        ' outbound and duplex pipe modes. The overlapped flag is needed for BeginConnect.
        If isAsync Then
            '// Set the async flag.
            openMode = openMode Or NativeMethods.FILE_FLAG_OVERLAPPED
        End If

        '// Returns the new pipe instance (byte type,
        '// byte read mode, blocking).
        Me.mHandle = New SafeFileHandle(NativeMethods.CreateNamedPipe _
                                                      (Me.FullName, _
                                                       openMode, _
                                                       0, _
                                                       NativeMethods.PIPE_UNLIMITED_INSTANCES, _
                                                       bufferSize, _
                                                       bufferSize, _
                                                       65535, _
                                                       Nothing), _
                                       True)
        '// Test whether the call succeeded.
        If Me.Handle.IsInvalid Then
            ' The invalid handle holds nothing, so throwing here leaks no pipe.
            Me.ThrowUnknownException("CreateNamedPipe")
        End If
    End Sub

    '// Wrapper function, for common code used when
    '// an unknown error occurs.
    Private Sub ThrowUnknownException(ByVal FunctionName As String)
        ' No native call occurs between the two reads, so both report the same error code.
        Throw New InvalidOperationException _
          ("Error #" & _
            CStr(Marshal.GetLastWin32Error) & _
           " was returned by the operating system while calling " _
            & FunctionName & ".", _
           New Win32Exception(Marshal.GetLastWin32Error))
    End Sub

    '// The Connect() function opens the pipe and
    '// waits for a client to connect.
    Public Sub Connect()
        '// The result RetVal is set to True when a 
        '// client connects.
        Dim RetVal As Integer
        ' Blocks the calling thread until a client connects or an error occurs. Error 535 means
        ' the client connected before this call.
        RetVal = NativeMethods.ConnectNamedPipe(Me.Handle.DangerousGetHandle, Nothing)
        If RetVal = 0 AndAlso Err.LastDllError <> 535 Then
            Me.ThrowUnknownException("ConnectNamedPipe")
        End If
    End Sub

    '// The BeginConnect() function opens the pipe and
    '// waits for a client to connect in an async
    '// operation. It must be used with the EndConnect()
    '// function to finalize the connection.
    Public Function BeginConnect(ByVal DelegateCallback As AsyncCallback, _
                                 ByVal DelegateAsyncState As Object) As IAsyncResult
        '// In this case, this function is only available
        '// for pipes opened with the isAsync parameter
        '// set to True.
        If Not Me.mIsAsync Then
            ' Overlapped ConnectNamedPipe needs a handle opened with FILE_FLAG_OVERLAPPED, which
            ' only isAsync adds.
            Throw New InvalidOperationException _
              ("This function cannot be used unless the isAsync parameter in the constructor " _
               & "is set to True.")
        End If

        '// Internal object used to keep track of the async
        '// operation.
        Dim ao As New AsyncOperationInfo(Me.Handle, DelegateAsyncState, _
                                         DelegateCallback)

        '// Begin connecting client in an async operation.
        '// A nonzero result indicates that the operation
        '// succeeded and it was completed synchronously and 
        '// no need to wait. Error 535 indicates that the
        '// client is already connected. Error 997 indicates
        '// that the operation is pending and will complete
        '// asynchronously.
        If NativeMethods.ConnectNamedPipe(Me.Handle.DangerousGetHandle, _
                                          ao.Overlapped) = 0 Then
            ' LastDllError holds the error from the ConnectNamedPipe call just made.
            Select Case Err.LastDllError
                Case NativeMethods.ERROR_IO_PENDING
                    Return ao
                ' The client connected between creation and this call. The OS does not signal the
                ' event in this case, so it is set here for a callback's wait, and the result is
                ' marked synchronous.
                Case 535
                    DirectCast(ao.AsyncWaitHandle, ManualResetEvent).Set()
                    ao.SetCompletedSynchronously()
                    Return ao
                Case Else
                    Try
                        Me.ThrowUnknownException("ConnectNamedPipe")
                    Finally
                        ao.AsyncWaitHandle.Close()
                        Marshal.FreeHGlobal(ao.Overlapped)
                    End Try
            End Select
        Else
            ao.SetCompletedSynchronously()
            Return ao
        End If

    End Function

    '// Disconnect the client.
    Public Sub Disconnect()
        '// Call the DisconnectNamedPipe() funcction
        '// passing the handle of the pipe to disconnect.
        '// Shutdown active I/O operations.
        If Not NativeMethods.DisconnectNamedPipe(Me.Handle.DangerousGetHandle) Then
            Me.ThrowUnknownException("DisconnectNamedPipe")
        End If
    End Sub

    '//  This function end the client connections as started
    '// by the BeginConnect() function.
    Public Sub EndConnect(ByVal ar As IAsyncResult)
        ' Wait True makes GetOverlappedResult block until the connect ends. ar must be the object
        ' BeginConnect returned, or the implicit cast to AsyncOperationInfo fails.
        Me.EndAsyncOperation(ar, True, Nothing)
    End Sub

    '// This function is internally used to end an I/O
    '// operation made with the BeginConnect() function.
    Private Function EndAsyncOperation(ByVal AsyncInfo _
                                              As AsyncOperationInfo, _
                                       ByVal Wait _
                                              As Boolean, _
                                       ByRef BytesRead _
                                              As Integer) As Boolean
        '// When the operation completes successfully,
        '// the GetOverlappedResult() will return True
        '// and the number of bytes read or written 
        '// by the pipe.
        If NativeMethods.GetOverlappedResult(Me.Handle.DangerousGetHandle, _
                                              AsyncInfo.Overlapped, _
                                              BytesRead, _
                                              Wait) Then
            '// When I/O operations complete, close the
            '// event object.
            AsyncInfo.AsyncWaitHandle.Close()
            Marshal.FreeHGlobal(AsyncInfo.Overlapped)
            ' The wait handle and the OVERLAPPED are freed at this point, so the same result must not
            ' be waited on or ended again.
            Return True
        Else
            '// The GetOverlappedResult can return False if
            '// the operation has not completed yet, in that
            '// case return anyway. When an other error
            '// occured, throw an unknown exception.
            Select Case Err.LastDllError
                ' ERROR_IO_INCOMPLETE is returned only when Wait is False. EndConnect ignores this
                ' result.
                Case NativeMethods.ERROR_IO_INCOMPLETE, _
                     NativeMethods.ERROR_IO_PENDING
                    Return False
                Case Else
                    Me.ThrowUnknownException("GetOverlappedResult")
            End Select
        End If
    End Function

    '// Class that saves an async operation information.
    '// It also passes itself to the original AsyncCallback
    '// delegate as passed by the user code.
    Private Class AsyncOperationInfo
        Implements IAsyncResult

        '// NativeOverlapped structire used to do async I/O
        '// operations. Contains all necessary information
        '// on the operation to do.
        ' It lives in unmanaged memory, since the OS writes to it while the connect is pending.
        Private mOverlapped As IntPtr = Marshal.AllocHGlobal(Marshal.SizeOf(GetType(NativeOverlapped)))

        '// Event/wait handle signaled when the operation
        '// completes.
        Private mWaitHandle As WaitHandle

        '// Original async operation delegate, user code
        '// supplied callback method.
        Private mCallback As AsyncCallback

        '// User-defined state object. Usually nothing.
        Private mState As Object

        '// Completed flag, returned by IsCompleted property.
        Private mComplete As Boolean

        '// Completed S flag, returned by CompletedSynchronously
        '// property.
        Private mCompletedSynchronously As Boolean
        Private mPipeHandle As SafeFileHandle

        '// Constructor, the object is initialized with
        '// the corr3ect value of some IAsyncResult
        '// property. Supplies also a ref to the pipe
        '// instance and the user supplied callback method.
        Friend Sub New(ByVal PipeHandle As SafeFileHandle, _
                       ByVal state As Object, _
                       ByVal DelegateAsyncCallback As AsyncCallback)
            '// Create an event handle.
            Me.mWaitHandle = New ManualResetEvent(False)
            ' The OS signals completion through this raw handle, so mWaitHandle must stay open
            ' while the connect is pending. A manual-reset event stays signalled after WaitAny, so
            ' later checks still see it.
            Marshal.StructureToPtr(New NativeOverlapped With {.EventHandle = _
               Me.mWaitHandle.SafeWaitHandle.DangerousGetHandle()}, Me.mOverlapped, False)
            '// Save the user supplied callback method.
            Me.mCallback = DelegateAsyncCallback
            '// Save the asyn operation state object.
            Me.mState = state
            '// Save the ref to the pipe handle, ti will
            '// be passed to the delegate when the operarion 
            '// completes.
            Me.mPipeHandle = PipeHandle
            Dim iws As New iWaitForSignal(AddressOf Me.WaitForSignal)
            ' Started for a caller's callback. Without one (PipeListener) the caller waits on
            ' AsyncWaitHandle itself, which this wait would close under it.
            If DelegateAsyncCallback IsNot Nothing Then iws.BeginInvoke(Nothing, Nothing)
        End Sub

        '// Set the CompletedSynchronously to True.
        '// Called when the operarion was completed
        '// synchronously.
        Friend Sub SetCompletedSynchronously()
            Me.mCompletedSynchronously = True
        End Sub

        '// Used internally to move the offset used
        '// in the NativeOverlapped structure.
        Friend Sub SetOffset(ByVal o As Integer)
            Marshal.WriteInt32(Me.mOverlapped, Marshal.OffsetOf(GetType(NativeOverlapped), "OffsetLow").ToInt32(), o)
        End Sub

        '// Read-only property returning the address of
        '// the NativeOverlapped structure.
        Friend ReadOnly Property Overlapped() _
            As IntPtr
            Get
                ' The address of the one OVERLAPPED of this operation, which every call passes.
                Return Me.mOverlapped
            End Get
        End Property

        '// IAsyncResult implementation.
        Public ReadOnly Property AsyncState() As Object Implements IAsyncResult.AsyncState
            Get
                Return Me.mState
            End Get
        End Property
        Public ReadOnly Property AsyncWaitHandle() As WaitHandle Implements IAsyncResult.AsyncWaitHandle
            Get
                Return Me.mWaitHandle
            End Get
        End Property
        Public ReadOnly Property CompletedSynchronously() As Boolean Implements IAsyncResult.CompletedSynchronously
            Get
                Return Me.mCompletedSynchronously
            End Get
        End Property
        Public ReadOnly Property IsCompleted() As Boolean Implements IAsyncResult.IsCompleted
            Get
                Return Me.mComplete
            End Get
        End Property

        '// "Callback" that waits for the signal from
        '// the synchronizatio object. This basically
        '// calls the delegate when the operation finishes.
        Private Sub WaitForSignal()
            '// Block this thread until the event is
            '// signaled by the operating system or 
            '// the read/write function above.
            Me.AsyncWaitHandle.WaitOne()
            '// call the user AsyncCallback/delegate.
            If Me.mCallback IsNot Nothing Then
                Me.mCallback(Me)
            End If
            '// Close the synchronization object.
            Me.AsyncWaitHandle.Close()
            '// Signal the operation complete.
            Me.mComplete = True
        End Sub
        Private Delegate Sub iWaitForSignal()

    End Class

    '// IDisposable implementation.
    Private disposedValue As Boolean = False        ' To detect redundant calls
    ''' <summary>
    ''' disposedValue makes repeated calls close the handle only once. Closing it ends any pending
    ''' connect.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                '// Shutdown active I/O operations.
                Me.Handle.Close()
            End If
        End If
        Me.disposedValue = True
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

End Class
