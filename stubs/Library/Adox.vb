' Stand-in for ADODB and ADOX (Jet's schema objects, not to be had under Mono): the members the program
' calls, handing on to the OleDb stand-in (SQLite).
Imports System.Data.OleDb

Namespace ADODB
    Public Class Connection
        Friend objConn As OleDbConnection

        ''' <summary>
        ''' UserID, Password and Options are ignored, unlike ADODB, which hands them to the
        ''' provider.
        ''' </summary>
        Public Sub Open(ByVal ConnectionString As String, Optional ByVal UserID As String = "", Optional ByVal Password As String = "", Optional ByVal Options As Integer = -1)
            objConn = New OleDbConnection(ConnectionString)
            objConn.Open()
        End Sub

        Public Sub Close()
            objConn.Close()
        End Sub
    End Class
End Namespace

Namespace ADOX
    Public Enum DataTypeEnum
        adWChar = 130
        adVarWChar = 202
    End Enum

    Public Enum ColumnAttributesEnum
        adColFixed = 1
        adColNullable = 2
    End Enum

    Public Class Catalog
        Public Property ActiveConnection As Object

        Public ReadOnly Property Tables As Tables
            Get
                Return New Tables(DirectCast(ActiveConnection, ADODB.Connection).objConn)
            End Get
        End Property
    End Class

    Public Class Tables
        Private ReadOnly objConn As OleDbConnection

        Friend Sub New(ByVal objConnection As OleDbConnection)
            objConn = objConnection
        End Sub

        Default Public ReadOnly Property Item(ByVal Index As Object) As Table
            Get
                ' Any name gives a Table, unlike ADOX, which raises an error for a table not in
                ' the catalog.
                Return New Table With {.Name = CStr(Index), .objConn = objConn}
            End Get
        End Property
    End Class

    Public Class Table
        Friend objConn As OleDbConnection
        Public Property Name As String

        Public ReadOnly Property Columns As Columns
            Get
                Return New Columns(Me)
            End Get
        End Property
    End Class

    Public Class Column
        Public Property Name As String
        Public Property Type As DataTypeEnum = DataTypeEnum.adVarWChar
        Public Property DefinedSize As Integer
        Public Property Attributes As ColumnAttributesEnum
    End Class

    Public Class Columns
        Implements IEnumerable(Of Column)

        Private ReadOnly objTable As Table

        Friend Sub New(ByVal objOwner As Table)
            objTable = objOwner
        End Sub

        ' Every column is stored as SQLite TEXT, whatever its Jet type and size.
        Public Sub Append(ByVal Item As Object, Optional ByVal Type As DataTypeEnum = DataTypeEnum.adVarWChar, Optional ByVal DefinedSize As Integer = 0)
            Dim strName As String = If(TypeOf Item Is Column, DirectCast(Item, Column).Name, CStr(Item))
            Dim objCmd As New OleDbCommand With {.Connection = objTable.objConn}
            objCmd.CommandText = "ALTER TABLE [" & objTable.Name & "] ADD COLUMN [" & strName & "] TEXT"
            objCmd.ExecuteNonQuery()
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of Column) Implements IEnumerable(Of Column).GetEnumerator
            Dim lstColumns As New List(Of Column)
            Dim objCmd As New OleDbCommand With {.Connection = objTable.objConn}
            objCmd.CommandText = "SELECT name FROM pragma_table_info(?)"
            objCmd.Parameters.AddWithValue("@table", objTable.Name)
            Dim objReader As OleDbDataReader = objCmd.ExecuteReader()
            While objReader.Read()
                ' Only Name is set, so Type always reads adVarWChar, unlike ADOX, which gives each
                ' column's real type.
                lstColumns.Add(New Column With {.Name = CStr(objReader(0))})
            End While
            objReader.Close()
            Return lstColumns.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class
End Namespace
