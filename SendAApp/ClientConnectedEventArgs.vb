Option Explicit On
Option Strict On
Option Infer Off

Public Class ClientConnectedEventArgs
    Inherits EventArgs

    Private mPipe As ServerPipeInstance
    Private mStream As IO.Stream

    Friend Sub New(ByVal Pipe As ServerPipeInstance)
        MyBase.New()
        mPipe = Pipe
        ' The stream is taken once here, so ClientStream hands back this same instance on
        ' every read.
        mStream = mPipe.GetStream
    End Sub

    ''' <summary>A <see cref="T:System.IO.Stream" /> that can be used to read and write to the client.</summary>
    Public ReadOnly Property ClientStream() As IO.Stream
        Get
            Return mStream
        End Get
    End Property

End Class
