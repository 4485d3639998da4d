' Stand-in for System.Data.OleDb with the Jet 4.0 provider (not to be had under Mono): the members the
' program calls, handing on to SQLite through Mono.Data.Sqlite. The Data Source of the Jet connection
' string names the SQLite file. The few Jet forms SQLite lacks are rewritten here: UPDATE with a JOIN,
' [alias.column], Now() and Format$(value, format).
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace System.Data.OleDb

    Public Class OleDbConnection
        Implements IDisposable

        Friend objSqlite As SqliteConnection

        Shared Sub New()
            SqliteFunction.RegisterFunction(GetType(JetNow))
            SqliteFunction.RegisterFunction(GetType(JetFormat))
        End Sub

        Public Sub New(Optional ByVal strConnectionString As String = "")
            ConnectionString = strConnectionString
        End Sub

        Public Property ConnectionString As String

        Public Sub Open()
            Dim objMatch As Match = Regex.Match(ConnectionString, "Data Source\s*=\s*([^;]+)", RegexOptions.IgnoreCase)
            ' A Data Source file that does not exist ends here in an InvalidOperationException.
            ' System.Data.OleDb with Jet raises an OleDbException for it instead.
            If Not objMatch.Success OrElse Not IO.File.Exists(objMatch.Groups(1).Value.Trim) Then
                Throw New InvalidOperationException("Could not find file '" & objMatch.Groups(1).Value.Trim & "'.")
            End If
            objSqlite = New SqliteConnection("Data Source=" & objMatch.Groups(1).Value.Trim & ";Version=3;")
            objSqlite.Open()
        End Sub

        Public Sub Close()
            If objSqlite IsNot Nothing Then objSqlite.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub
    End Class

    Public Class OleDbCommand
        Implements IDisposable

        Public Property Connection As OleDbConnection
        Public Property CommandText As String
        Public ReadOnly Property Parameters As New OleDbParameterCollection

        Public Function ExecuteNonQuery() As Integer
            Return MakeCommand().ExecuteNonQuery()
        End Function

        Public Function ExecuteReader() As OleDbDataReader
            Return New OleDbDataReader(MakeCommand().ExecuteReader())
        End Function

        ''' <summary>
        ''' Dispose does nothing in this stub, while the OleDbCommand of System.Data.OleDb releases
        ''' the command's resources. Here a new SqliteCommand is made on each execute and is never
        ''' kept.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

        ' OleDb binds ? placeholders by position, so the parameters go to SQLite without names.
        Private Function MakeCommand() As SqliteCommand
            Dim objCmd As New SqliteCommand(ToSqlite(CommandText), Connection.objSqlite)
            For Each objValue As Object In Parameters.lstValues
                objCmd.Parameters.Add(New SqliteParameter With {.Value = objValue})
            Next
            Return objCmd
        End Function

        ' Jet SQL → SQLite SQL.
        Friend Shared Function ToSqlite(ByVal strSql As String) As String
            strSql = Regex.Replace(strSql, "\[(\w+)\.([^\]]+)\]", "[$1].[$2]")
            strSql = Regex.Replace(strSql, "Format\$\(", "JetFormat(", RegexOptions.IgnoreCase)
            ' UPDATE a AS m {INNER|LEFT} JOIN b AS t ON … SET m.x = … WHERE …
            Dim objMatch As Match = Regex.Match(strSql,
                "^\s*UPDATE\s+(\w+)\s+AS\s+(\w+)\s+((?:INNER|LEFT)\s+JOIN\s+(\w+)\s+AS\s+(\w+)\s+ON\s+.+?)\s+SET\s+(.+?)(?:\s+WHERE\s+(.+?))?\s*$",
                RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            If objMatch.Success Then
                Dim strTable As String = objMatch.Groups(1).Value
                Dim strAlias As String = objMatch.Groups(2).Value
                Dim strJoinAlias As String = objMatch.Groups(5).Value
                Dim strSet As String = Regex.Replace(objMatch.Groups(6).Value, "(^|,)\s*\w+\.(\w+)\s*=", "$1 $2 =")
                Dim strWhere As String = ""
                If objMatch.Groups(7).Success Then strWhere = " WHERE " & objMatch.Groups(7).Value
                strSql = "UPDATE " & strTable & " AS " & strAlias & " SET " & strSet &
                         " FROM (SELECT " & strAlias & ".rowid AS jet_rowid, " & strJoinAlias & ".* FROM " &
                         strTable & " AS " & strAlias & " " & objMatch.Groups(3).Value & strWhere & ") AS " & strJoinAlias &
                         " WHERE " & strAlias & ".rowid = " & strJoinAlias & ".jet_rowid"
            End If
            Return strSql
        End Function
    End Class

    Public Class OleDbParameterCollection
        Friend lstValues As New List(Of Object)

        ''' <summary>
        ''' The name is dropped and nothing is returned, while System.Data.OleDb's AddWithValue
        ''' returns the new OleDbParameter. Both bind ? placeholders by position.
        ''' </summary>
        Public Sub AddWithValue(ByVal strName As String, ByVal objValue As Object)
            lstValues.Add(objValue)
        End Sub

        Public Sub Clear()
            lstValues.Clear()
        End Sub
    End Class

    Public Class OleDbDataReader
        Private ReadOnly objReader As SqliteDataReader

        Friend Sub New(ByVal objSqliteReader As SqliteDataReader)
            objReader = objSqliteReader
        End Sub

        Public ReadOnly Property HasRows As Boolean
            Get
                Return objReader.HasRows
            End Get
        End Property

        Public ReadOnly Property FieldCount As Integer
            Get
                Return objReader.FieldCount
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal strName As String) As Object
            Get
                Return objReader(strName)
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal intIndex As Integer) As Object
            Get
                Return objReader(intIndex)
            End Get
        End Property

        Public Function Read() As Boolean
            Return objReader.Read()
        End Function

        Public Function GetName(ByVal intIndex As Integer) As String
            Return objReader.GetName(intIndex)
        End Function

        Public Sub Close()
            objReader.Close()
        End Sub
    End Class

    ' Jet's Now(): the current date and time, as Access shows it.
    <SqliteFunction(Name:="Now", Arguments:=0, FuncType:=FunctionType.Scalar)>
    Public Class JetNow
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            ' Gives text in the yyyy/MM/dd HH:mm:ss form, while Jet's Now() gives a Date/Time
            ' value.
            Return Microsoft.VisualBasic.Format(Microsoft.VisualBasic.Now, "yyyy/MM/dd HH:mm:ss")
        End Function
    End Class

    ' Jet's Format$(value, format): a date (or text that reads as one) in the given format.
    <SqliteFunction(Name:="JetFormat", Arguments:=2, FuncType:=FunctionType.Scalar)>
    Public Class JetFormat
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            If args(0) Is Nothing OrElse IsDBNull(args(0)) Then Return DBNull.Value
            If Microsoft.VisualBasic.IsDate(args(0)) Then
                Return Microsoft.VisualBasic.Format(CDate(args(0)), CStr(args(1)))
            End If
            Return Microsoft.VisualBasic.Format(args(0), CStr(args(1)))
        End Function
    End Class

End Namespace
