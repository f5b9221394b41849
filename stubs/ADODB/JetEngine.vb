' Stand-in for the Access database engine (Jet) of the NHI EII platform: a Jet connection string's
' Data Source names a SQLite file, opened through Mono.Data.Sqlite, with the Access functions that
' the programs' SQL uses (now, format, str, IIf, IsNull). Dates are kept as text in the form
' yyyy/MM/dd HH:mm:ss, so comparisons and ORDER BY hold.
Imports System.Globalization
Imports Mono.Data.Sqlite

Namespace ADODB

    Public NotInheritable Class JetEngine
        Public Const DateFormat As String = "yyyy/MM/dd HH:mm:ss"

        Shared Sub New()
            SqliteFunction.RegisterFunction(GetType(NowFunction))
            SqliteFunction.RegisterFunction(GetType(FormatFunction))
            SqliteFunction.RegisterFunction(GetType(StrFunction))
            SqliteFunction.RegisterFunction(GetType(IIfFunction))
            SqliteFunction.RegisterFunction(GetType(IsNullFunction))
        End Sub

        ''' <summary>The Data Source of a Jet connection string, e.g. C:\NHI\NHIEII\NHI_EII\NHI_EII.mdb.</summary>
        Public Shared Function DataSource(connectionString As String) As String
            For Each part As String In connectionString.Split(";"c)
                Dim pair() As String = part.Split(New Char() {"="c}, 2)
                If pair.Length = 2 AndAlso String.Compare(pair(0).Trim, "Data Source", True) = 0 Then Return pair(1).Trim
            Next
            Throw New ArgumentException("No Data Source in " & connectionString)
        End Function

        ''' <summary>Opens the database file; like Jet, a missing file is an error.</summary>
        Public Shared Function Open(connectionString As String) As SqliteConnection
            Dim file As String = DataSource(connectionString)
            If Not IO.File.Exists(file) Then Throw New IO.FileNotFoundException("Could not find file '" & file & "'.", file)
            Dim conn As New SqliteConnection("Data Source=" & file & ";Version=3")
            conn.Open()
            Using cmd As New SqliteCommand("PRAGMA busy_timeout=15000", conn)
                cmd.ExecuteNonQuery()
            End Using
            Return conn
        End Function

        ''' <summary>A value as the database keeps it: dates become yyyy/MM/dd HH:mm:ss text.</summary>
        Public Shared Function ToDbValue(value As Object) As Object
            If TypeOf value Is Date Then Return CDate(value).ToString(DateFormat, CultureInfo.InvariantCulture)
            Return value
        End Function

        ''' <summary>A command on the SQL as Access reads it: IsNull(x), a keyword to SQLite, calls JetIsNull.</summary>
        Public Shared Function NewCommand(conn As SqliteConnection, sql As String, ParamArray values() As Object) As SqliteCommand
            Dim cmd As New SqliteCommand(Text.RegularExpressions.Regex.Replace(sql, "\bIsNull\s*\(", "JetIsNull(", Text.RegularExpressions.RegexOptions.IgnoreCase), conn)
            For Each value As Object In values
                cmd.Parameters.Add(New SqliteParameter With {.Value = ToDbValue(value)})
            Next
            Return cmd
        End Function

        Friend Shared Function ParseDate(value As Object) As Object
            If value Is Nothing OrElse IsDBNull(value) Then Return Nothing
            Dim d As Date
            If Date.TryParseExact(value.ToString, DateFormat, CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then Return d
            If Date.TryParse(value.ToString, CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then Return d
            Return Nothing
        End Function

        ''' <summary>Access format codes to .NET ones: mm after hh means minutes, nn minutes too.</summary>
        Friend Shared Function NetFormat(accessFormat As String) As String
            Dim result As New Text.StringBuilder
            Dim lastToken As Char = " "c
            Dim i As Integer = 0
            While i < accessFormat.Length
                Dim c As Char = Char.ToLower(accessFormat(i))
                Dim n As Integer = 1
                While i + n < accessFormat.Length AndAlso Char.ToLower(accessFormat(i + n)) = c
                    n += 1
                End While
                ' Any run of d, h or s, and of m outside the hh case, becomes a two-digit code,
                ' unlike Access, where d and h drop the leading zero and ddd, dddd, mmm and mmmm
                ' give day and month names; a run of y shorter than four becomes yy, while Access
                ' reads a lone y as day of the year. Example: "yyyy/m/d" gives "yyyy'/'MM'/'dd".
                Select Case c
                    Case "y"c : result.Append(If(n >= 4, "yyyy", "yy"))
                    Case "m"c : result.Append(If(lastToken = "h"c, "mm", "MM"))
                    Case "n"c : result.Append("mm")
                    Case "d"c : result.Append("dd")
                    Case "h"c : result.Append("HH")
                    Case "s"c : result.Append("ss")
                    Case Else : result.Append("'"c).Append(accessFormat, i, n).Append("'"c)
                End Select
                If Char.IsLetter(c) Then lastToken = c
                i += n
            End While
            Return result.ToString
        End Function
    End Class

    <SqliteFunction(Name:="now", Arguments:=0, FuncType:=FunctionType.Scalar)>
    Friend Class NowFunction
        Inherits SqliteFunction
        Public Overrides Function Invoke(args() As Object) As Object
            Return Date.Now.ToString(JetEngine.DateFormat, CultureInfo.InvariantCulture)
        End Function
    End Class

    <SqliteFunction(Name:="format", Arguments:=2, FuncType:=FunctionType.Scalar)>
    Friend Class FormatFunction
        Inherits SqliteFunction
        Public Overrides Function Invoke(args() As Object) As Object
            Dim d As Object = JetEngine.ParseDate(args(0))
            ' A value that does not parse as a date comes back unchanged, where Access's Format
            ' would also apply number formats such as 0.00.
            If d Is Nothing Then Return args(0)
            Return CDate(d).ToString(JetEngine.NetFormat(args(1).ToString), CultureInfo.InvariantCulture)
        End Function
    End Class

    <SqliteFunction(Name:="str", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Friend Class StrFunction
        Inherits SqliteFunction
        Public Overrides Function Invoke(args() As Object) As Object
            If args(0) Is Nothing OrElse IsDBNull(args(0)) Then Return DBNull.Value
            Dim text As String = Convert.ToString(args(0), CultureInfo.InvariantCulture)
            Return If(Convert.ToDouble(args(0), CultureInfo.InvariantCulture) >= 0, " " & text, text)
        End Function
    End Class

    <SqliteFunction(Name:="IIf", Arguments:=3, FuncType:=FunctionType.Scalar)>
    Friend Class IIfFunction
        Inherits SqliteFunction
        Public Overrides Function Invoke(args() As Object) As Object
            Dim test As Boolean = Not (args(0) Is Nothing OrElse IsDBNull(args(0))) AndAlso Convert.ToDouble(args(0), CultureInfo.InvariantCulture) <> 0
            Return If(test, args(1), args(2))
        End Function
    End Class

    <SqliteFunction(Name:="JetIsNull", Arguments:=1, FuncType:=FunctionType.Scalar)>
    Friend Class IsNullFunction
        Inherits SqliteFunction
        Public Overrides Function Invoke(args() As Object) As Object
            Return If(args(0) Is Nothing OrElse IsDBNull(args(0)), 1, 0)
        End Function
    End Class

End Namespace
