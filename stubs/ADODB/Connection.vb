' Stand-in for ADO (ADODB.Connection, Command, Recordset and its Fields) on the Jet-on-SQLite
' engine of JetEngine.vb: only the members that the programs call.
Imports Mono.Data.Sqlite

Namespace ADODB

    Public Class Connection
        Public Property ConnectionString As String
        Friend Db As SqliteConnection

        Public Sub Open()
            Db = JetEngine.Open(ConnectionString)
        End Sub

        Public Function Execute(commandText As String) As Recordset
            Using cmd As SqliteCommand = JetEngine.NewCommand(Db, commandText)
                Return New Recordset(cmd)
            End Using
        End Function

        Public Sub Close()
            If Db IsNot Nothing Then Db.Dispose()
            Db = Nothing
        End Sub
    End Class

    Public Class Command
        Public Property ActiveConnection As Connection
        Public Property CommandText As String

        Public Function Execute() As Recordset
            Return ActiveConnection.Execute(CommandText)
        End Function
    End Class

    ''' <summary>A forward-only recordset: the rows are read when the command runs.</summary>
    Public Class Recordset
        Private ReadOnly rows As New List(Of Object())
        Private position As Integer

        Public Sub New()
        End Sub

        Friend Sub New(cmd As SqliteCommand)
            Using reader As SqliteDataReader = cmd.ExecuteReader()
                While reader.Read()
                    Dim values(reader.FieldCount - 1) As Object
                    reader.GetValues(values)
                    rows.Add(values)
                End While
            End Using
        End Sub

        Public ReadOnly Property EOF As Boolean
            Get
                Return position >= rows.Count
            End Get
        End Property

        Public Sub MoveNext()
            position += 1
        End Sub

        Public ReadOnly Property Fields As Fields
            Get
                ' Reading Fields at EOF throws the list's ArgumentOutOfRangeException here, where
                ' ADO raises its own error for a record that is not current.
                Return New Fields(rows(position))
            End Get
        End Property

        Public Sub Close()
            rows.Clear()
        End Sub
    End Class

    Public Class Fields
        Private ReadOnly values() As Object

        Friend Sub New(values() As Object)
            Me.values = values
        End Sub

        ''' <summary>
        ''' Only an ordinal index is taken here, where ADO's Fields also accepts a field name.
        ''' </summary>
        Default Public ReadOnly Property Item(index As Integer) As Field
            Get
                Return New Field(values(index))
            End Get
        End Property
    End Class

    Public Class Field
        Public ReadOnly Property Value As Object

        Friend Sub New(value As Object)
            Me.Value = value
        End Sub
    End Class

End Namespace
