' The kernel32 named-pipe calls and constants that the pipe classes (ServerPipeInstance,
' PipeListener's instances, and both parts' PipeClient) name. EvmeVex links this file. Win32
' only; nothing here starts a pipe.
Friend NotInheritable Class NativeMethods
    ''' <summary>
    ''' The private constructor stops instances from being created, so the class is used only
    ''' through its shared functions and constants.
    ''' </summary>
    Private Sub New()
    End Sub

    Private Const Kernel32 As String = "kernel32.dll"

    ''' <summary>
    ''' Opens a handle for asynchronous I/O, where calls take an OVERLAPPED pointer and finish
    ''' through GetOverlappedResult; it has the same bit value as GenericWrite, so the two only make
    ''' sense in their own parameters.
    ''' </summary>
    Friend Const FILE_FLAG_OVERLAPPED As Integer = &H40000000
    ''' <summary>
    ''' Win32 accepts at most 255 instances, so this value lets CreateNamedPipe create as many as
    ''' the system allows.
    ''' </summary>
    Friend Const PIPE_UNLIMITED_INSTANCES As Integer = 255
    ''' <summary>
    ''' GetOverlappedResult reports this when bWait is False and the operation is still running;
    ''' because SetLastError is True, it is read through Marshal.GetLastWin32Error.
    ''' </summary>
    Friend Const ERROR_IO_INCOMPLETE As Integer = 996
    Friend Const ERROR_IO_PENDING As Integer = 997

    Friend Enum Errors As Integer
        ERROR_FILE_NOT_FOUND = 2
        ERROR_SEM_TIMEOUT = 121
    End Enum

    ''' <summary>
    ''' GenericRead is the top bit, so as an Integer it is negative; the two flags combine with Or.
    ''' </summary>
    Friend Enum PipeAccessRights As Integer
        GenericRead = &H80000000
        GenericWrite = &H40000000
    End Enum

    ''' <summary>
    ''' Read Or Write gives 3, which lets other handles both read and write the pipe.
    ''' </summary>
    Friend Enum PipeShare As Integer
        Read = 1
        Write = 2
    End Enum

    Friend Enum PipeCreationDisposition As Integer
        ''' <summary>
        ''' Opens only a pipe that already exists; with no server instance, CreateFile fails with
        ''' ERROR_FILE_NOT_FOUND.
        ''' </summary>
        OpenExisting = 3
    End Enum

    ''' <summary>
    ''' On failure this returns INVALID_HANDLE_VALUE (-1), not zero.
    ''' </summary>
    <Global.System.Runtime.InteropServices.DllImport(Kernel32, SetLastError:=True, CharSet:=Global.System.Runtime.InteropServices.CharSet.Unicode, EntryPoint:="CreateNamedPipeW")>
    Friend Shared Function CreateNamedPipe(ByVal lpName As String, ByVal dwOpenMode As Integer, ByVal dwPipeMode As Integer,
            ByVal nMaxInstances As Integer, ByVal nOutBufferSize As Integer, ByVal nInBufferSize As Integer,
            ByVal nDefaultTimeOut As Integer, ByVal lpSecurityAttributes As Global.System.IntPtr) As Global.System.IntPtr
    End Function

    ' Nonzero when a client connected.
    <Global.System.Runtime.InteropServices.DllImport(Kernel32, SetLastError:=True)>
    Friend Shared Function ConnectNamedPipe(ByVal hNamedPipe As Global.System.IntPtr,
            ByVal lpOverlapped As Global.System.IntPtr) As Integer
    End Function

    <Global.System.Runtime.InteropServices.DllImport(Kernel32, SetLastError:=True)>
    Friend Shared Function DisconnectNamedPipe(ByVal hNamedPipe As Global.System.IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' With bWait True, this blocks until the operation completes and puts the byte count in
    ''' lpNumberOfBytesTransferred.
    ''' </summary>
    <Global.System.Runtime.InteropServices.DllImport(Kernel32, SetLastError:=True)>
    Friend Shared Function GetOverlappedResult(ByVal hFile As Global.System.IntPtr,
            ByVal lpOverlapped As Global.System.IntPtr,
            ByRef lpNumberOfBytesTransferred As Integer, ByVal bWait As Boolean) As Boolean
    End Function

    ' Nonzero when an instance of the pipe is free.
    <Global.System.Runtime.InteropServices.DllImport(Kernel32, SetLastError:=True, CharSet:=Global.System.Runtime.InteropServices.CharSet.Unicode, EntryPoint:="WaitNamedPipeW")>
    Friend Shared Function WaitNamedPipe(ByVal lpNamedPipeName As String, ByVal nTimeOut As Integer) As Integer
    End Function

    ' lpSecurityAttributes and hTemplateFile are always 0 at the call sites, which pass plain
    ' numbers under Option Strict On.
    <Global.System.Runtime.InteropServices.DllImport(Kernel32, SetLastError:=True, CharSet:=Global.System.Runtime.InteropServices.CharSet.Unicode, EntryPoint:="CreateFileW")>
    Friend Shared Function CreateFile(ByVal lpFileName As String, ByVal dwDesiredAccess As Integer, ByVal dwShareMode As Integer,
            ByVal lpSecurityAttributes As Integer, ByVal dwCreationDisposition As Integer,
            ByVal dwFlagsAndAttributes As Integer, ByVal hTemplateFile As Integer) As Global.System.IntPtr
    End Function
End Class
