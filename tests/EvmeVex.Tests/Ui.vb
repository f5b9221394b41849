Imports System.Reflection
Imports System.Threading

''' <summary>
''' Runs frmMain as the program does, on one UI thread for the whole test run, and answers its
''' message boxes as a user would: each box's text goes to Messages, and it is answered with the
''' next of Answers (OK when none is queued).
''' </summary>
Public Module Ui
    Public ReadOnly Messages As New List(Of String)
    Public ReadOnly Answers As New Queue(Of DialogResult)
    Private host As Control
    Private Const Hidden As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance

    Private Sub Start()
        Dim ready As New ManualResetEvent(False)
        Dim ui As New Thread(Sub()
                                 host = New Control
                                 host.CreateControl()
                                 Dim boxes As New Windows.Forms.Timer With {.Interval = 100}
                                 AddHandler boxes.Tick, AddressOf AnswerBoxes
                                 boxes.Start()
                                 ready.Set()
                                 Application.Run()
                             End Sub) With {.IsBackground = True}
        ui.SetApartmentState(ApartmentState.STA)
        ui.Start()
        ready.WaitOne()
    End Sub

    Private Sub AnswerBoxes(sender As Object, e As EventArgs)
        For Each box As Form In Application.OpenForms.Cast(Of Form).ToList
            If box.GetType.Name = "MessageBoxForm" AndAlso box.Visible Then
                Messages.Add(box.GetType.GetField("msgbox_text", Hidden).GetValue(box))
                box.DialogResult = If(Answers.Count > 0, Answers.Dequeue, DialogResult.OK)
            End If
        Next
    End Sub

    Public Function Run(Of T)(work As Func(Of T)) As T
        If host Is Nothing Then Start()
        Return host.Invoke(work)
    End Function

    Public Sub Run(work As Action)
        Run(Function()
                work()
                Return True
            End Function)
    End Sub

    ''' <summary>Shows a new main window; its probe and polling threads end with the test run.</summary>
    Public Function OpenMain() As EvmeVex.frmMain
        Messages.Clear()
        Return Run(Function()
                       Dim main As New EvmeVex.frmMain
                       main.Show()
                       For Each name As String In {"ProbeThread", "PollThread"}
                           CType(GetType(EvmeVex.frmMain).GetField(name, Hidden).GetValue(main), Thread).IsBackground = True
                       Next
                       Return main
                   End Function)
    End Function

    ''' <summary>Clicks a control through its own Click handlers.</summary>
    Public Sub Click(control As Control)
        Run(Sub() GetType(Control).GetMethod("OnClick", Hidden).Invoke(control, {EventArgs.Empty}))
    End Sub

    Public Sub Press(control As Control, key As Keys)
        Run(Sub() GetType(Control).GetMethod("OnKeyDown", Hidden).Invoke(control, {New KeyEventArgs(key)}))
    End Sub

    Public Function WaitFor(condition As Func(Of Boolean), Optional seconds As Integer = 15) As Boolean
        Dim watch As Stopwatch = Stopwatch.StartNew
        While watch.Elapsed.TotalSeconds < seconds
            If Run(condition) Then Return True
            Thread.Sleep(200)
        End While
        Return False
    End Function
End Module
