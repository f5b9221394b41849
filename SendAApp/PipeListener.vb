Imports System.IO, System.Threading, System.Runtime.InteropServices, System.Windows.Forms

''' <summary>
''' Serves one named pipe name from a background thread, creating a new pipe instance for each
''' client. Each connected instance is passed in ClientConnectedEventArgs through the
''' ClientConnected event.
''' </summary>
Public Class PipeListener
Implements IDisposable

    '// Declare worker thread where the
    '// listening will be performed.
    Private ListenningThread As Thread
    '// Declare a thread to syncronize access with.
    '// We'll use the control created in the main
    '// thread for this, and we will invoke some
    '// events in this control. Since the control
    '// belongs to the main thread, everything will
    '// happen in this thread.
    Private ThreadSyncControl As New Control
    '// Declare an event that is signaled when the
    '// listening must be stopped.
    Private mStopEvent As New ManualResetEvent(False)
    '// Declare an event that indicates listenting
    '// has been stopped.
    Private mSyncEvent As New ManualResetEvent(False)

    '// Define an event that is invoked when a client
    '// connects to the listener.
    Public Event ClientConnected As EventHandler(Of ClientConnectedEventArgs)

    '// Read-only property tha defines the size of
    '// the read/write buffer for the pipe.
    Private mBufferSize As Integer
    Public ReadOnly Property BufferSize() As Integer
        Get
            Return mBufferSize
        End Get
    End Property

    '// Read-only property that defines the name of
    '// the Pipe.
    Private mName As String
    Public ReadOnly Property Name() As String
        Get
            Return mName
        End Get
    End Property

    '// Property that defines whether the server is 
    '// currently listening or not.
    Private mListenning As Boolean
    Public ReadOnly Property Listenning() As Boolean
        Get
            Return mListenning
        End Get
    End Property

    '// Constructors.
    Public Sub New()
        ' The default name is a fresh GUID string, so each such listener gets its own pipe name.
        ' Clients must learn it from Name.
        Me.New(Guid.NewGuid.ToString)
    End Sub
    Public Sub New(ByVal name As String)
        ' 2048 bytes is used for both the input and output buffer of every instance.
        Me.New(name, 2048)
    End Sub
    Public Sub New(ByVal name As String, ByVal bufferSize As Integer)
        '// Set properties.
        Me.mBufferSize = bufferSize
        ' The name is not checked here. ServerPipeInstance checks it when the first instance is
        ' made on the listening thread.
        Me.mName = name
        '// Create thread sync control.
        Me.ThreadSyncControl.CreateControl()
    End Sub

    '// These functions start and stop the listening 
    '// thread.
    Public Sub StartListenning()
        ' A second start without a stop throws, so only one listening thread exists at a time.
        If Me.mListenning Then
            Throw New InvalidOperationException("Already listenning.")
        End If
        ' Set before the thread starts so the loop condition holds on its first test.
        Me.mListenning = True
        ' A stop that ended the last loop through its condition, not its wait, left the event set.
        Me.mStopEvent.Reset()
        '// Create the listening thread. Set it to
        '// background with Me.ListenningThread.IsBackground = True.
        '// This tells the runtime to abort the thread
        '// when the application is complete without
        '// having to call the thread's abort method.
        Me.ListenningThread = New Thread(AddressOf Me.OnServiceRequest)
        ' A background thread lets the process exit while it is still blocked in WaitAny.
        Me.ListenningThread.IsBackground = True
        '// start the thread.
        Me.ListenningThread.Start()
        '// Synchronize the calling thread with the 
        '// listening thread.
        Me.mSyncEvent.WaitOne()
        ' mSyncEvent signals "started" here and "stopped" later. Without this reset, the WaitOne
        ' in StopListenning would return at once.
        Me.mSyncEvent.Reset()
    End Sub
    Public Sub StopListenning()
        If Not Me.mListenning Then
            Throw New InvalidOperationException("Not listenning.")
        End If
        ' Cleared so the loop also ends if a connection, not the stop event, wakes it.
        Me.mListenning = False
        '// Tell the listening thread to exit.
        Me.mStopEvent.Set()
        '// Synchronize the calling thread with the
        '// listening thread.
        Me.mSyncEvent.WaitOne()
        ' Reset so the next StartListenning waits for its own thread again.
        Me.mSyncEvent.Reset()
    End Sub

    '// This procedure runs in the context of the
    '// listening thread and accepts the clients.
    Private Sub OnServiceRequest()
        Dim ar As IAsyncResult
        Dim iae As New iInvokeEvent(AddressOf InvokeEvent)
        ' VB bounds are inclusive, so awh(1) has two slots: 0 for stop and 1 for the pending
        ' connect.
        Dim awh(1) As EventWaitHandle
        Dim Pipe As ServerPipeInstance

        '// When the stop signal is set, the wait
        '// handle returned will be the handle at
        '// ndx 0 so we set the stop event as the
        '// handle at position 0.
        awh(0) = mStopEvent
        '// We will use the connect event as the
        '// wait handle at positon 1. The connect
        '// event is set in the pipe object returned
        '// by the BeforeConnect() function.
        awh(1) = Nothing

        '// Set the synchronization event to the
        '// main thread can continue.
        Me.mSyncEvent.Set()

        ' Each pass makes a new instance, because a connected instance belongs to its client.
        Do
            '// Return a server pipe instance.
            Pipe = New ServerPipeInstance(Me.Name, _
                                          FileAccess.ReadWrite, _
                                          Me.mBufferSize, True)
            '// Begin connecting the client.
            ar = Pipe.BeginConnect(Nothing, Nothing)
            '// When the operarion is completed
            '// synchronously, no need to wait the
            '// result, call the EndConnect() now.
            '// In the case where the operation
            '// completes asynchronously, we need
            '// to wait for the connection to be
            '// completed or a signal to exit the 
            '// thread to occur.
            If ar.CompletedSynchronously Then
                Pipe.EndConnect(ar)
                Dim cce As New ClientConnectedEventArgs(Pipe)
                ' The control's handle belongs to the constructing thread, so on this thread
                ' InvokeRequired is True and the event is marshalled there. The Else branch runs
                ' it on a thread-pool thread.
                If Me.ThreadSyncControl.InvokeRequired Then
                    ' BeginInvoke does not wait, so the loop goes on to the next client at once.
                    ' The constructing thread must run a message loop for the event to be raised.
                    Me.ThreadSyncControl.BeginInvoke(iae, New Object() {cce})
                Else
                    iae.BeginInvoke(cce, Nothing, Nothing)
                End If
                ar = Nothing
            Else
                ' Slot 1 is replaced each pass with the handle of the current connect.
                awh(1) = ar.AsyncWaitHandle

                '// We wait until the stop event or
                '// the connect event is set. Since
                '// the array is set so the stop event
                '// has a value of 0 and the connect
                '// event has a value of 1, we take
                '// action depending on the index
                '// returned by the WaitAny() function.
                Dim ndx As Integer = WaitHandle.WaitAny(awh, -1, True)

                ' WaitAny returns the lowest signalled index, so a stop wins over a connection
                ' that arrives at the same moment.
                If ndx = 0 Then
                    '// When the wait is satisfied due
                    '// the stop event being set in the
                    '// StopListenning() method, we
                    '// immediately reset the event.
                    Me.mStopEvent.Reset()
                    Exit Do
                ElseIf ndx = 1 Then
                    '// The wait is satisfied by the
                    '// connect event. Call EndConnect to
                    '// finalize the connection process.
                    Pipe.EndConnect(ar)
                    Dim cce As New ClientConnectedEventArgs(Pipe)
                    If Me.ThreadSyncControl.InvokeRequired Then
                        Me.ThreadSyncControl.BeginInvoke(iae, New Object() {cce})
                    Else
                        iae.BeginInvoke(cce, Nothing, Nothing)
                    End If
                    ar = Nothing
                End If
            End If
        Loop While Me.mListenning

        ' ar is cleared once its pipe is handed on, so only a pipe that no one got is ended here.
        If ar IsNot Nothing Then
            If Not ar.IsCompleted Then
                '// Disconnect from the client and
                '// dispose the pipe (finalize
                '// outstanding I/O, release resources, 
                '// etc.)
                Pipe.Disconnect()
                Pipe.Dispose()
            End If
        End If

        '// Signal anyone waiting that we're done
        '// here.
        Me.mSyncEvent.Set()

    End Sub

    '// Raises the ClientConnected event.
    Private Sub InvokeEvent(ByVal args As EventArgs)
        ' Only ClientConnectedEventArgs raise the event; any other args are ignored.
        If TypeOf args Is ClientConnectedEventArgs Then
            RaiseEvent ClientConnected(Me, args)
        End If
    End Sub

    '// Delegate needed to raise the ClientConnected
    '// event with a different thread than the one
    '// that started the ThreadedListenningThread.
    Private Delegate Sub iInvokeEvent(ByVal args As EventArgs)

    '// IDisposable implementation.
    Private disposedValue As Boolean = False        ' To detect redundant calls
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            ' Stops the worker, then releases the events and the hidden control.
            If Me.mListenning Then Me.StopListenning()
            Me.mStopEvent.Close()
            Me.mSyncEvent.Close()
            Me.ThreadSyncControl.Dispose()
        End If
        Me.disposedValue = True
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

End Class
