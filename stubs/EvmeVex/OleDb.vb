' Stand-in for System.Data.OleDb, which throws NotImplementedException under Mono: compiled into
' EvmeVex from source (a type compiled from source beats the referenced one). The adapter fills a
' DataSet through the Jet-on-SQLite engine of the ADODB stand-in; ? parameters bind by position.
Imports System.ComponentModel
Imports ADODB
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public Class OleDbConnection
        Public Property ConnectionString As String
    End Class

    Public Class OleDbParameterCollection
        Friend ReadOnly Values As New List(Of Object)

        Public Function AddWithValue(parameterName As String, value As Object) As Object
            Values.Add(value)
            Return value
        End Function
    End Class

    Public Class OleDbCommand
        Public Property CommandText As String
        Public Property Connection As OleDbConnection
        Public ReadOnly Property Parameters As New OleDbParameterCollection
    End Class

    Public Class OleDbDataAdapter
        Inherits Component

        Public ReadOnly Property SelectCommand As New OleDbCommand

        Public Sub New(selectCommandText As String, selectConnection As OleDbConnection)
            SelectCommand.CommandText = selectCommandText
            SelectCommand.Connection = selectConnection
        End Sub

        Public Function Fill(dataSet As DataSet, srcTable As String) As Integer
            Return FillWith(Function(adapter) adapter.Fill(dataSet, srcTable))
        End Function

        Public Function Fill(dataTable As DataTable) As Integer
            Return FillWith(Function(adapter) adapter.Fill(dataTable))
        End Function

        Private Function FillWith(filler As Func(Of SqliteDataAdapter, Integer)) As Integer
            Using db As SqliteConnection = JetEngine.Open(SelectCommand.Connection.ConnectionString)
                Using adapter As New SqliteDataAdapter(JetEngine.NewCommand(db, SelectCommand.CommandText, SelectCommand.Parameters.Values.ToArray))
                    Return filler(adapter)
                End Using
            End Using
        End Function
    End Class

End Namespace
