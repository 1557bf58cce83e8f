' Stand-in for the Oracle client (Oracle.DataAccess.Client): no Oracle client or server is to be had
' here. Only the members that H0204MT calls, handing the work on to SQLite (Mono.Data.Sqlite). The
' Oracle dialect of the program's SQL is supplied in general: NVL and DECODE as SQLite functions,
' :name binds (SQLite's own), and "x = B.COL(+)" outer-join conditions as LEFT JOIN … ON ….
' The "Data Source" of the connection string names the database file.
Imports Mono.Data.Sqlite
Imports System.Text.RegularExpressions

Namespace Oracle.DataAccess.Client

    Public Class OracleConnection
        Friend ReadOnly mcnnSqlite As SqliteConnection

        Shared Sub New()
            SqliteFunction.RegisterFunction(GetType(NVL))
            SqliteFunction.RegisterFunction(GetType(DECODE))
        End Sub

        Public Sub New(strConnect As String)
            mcnnSqlite = New SqliteConnection(strConnect)
        End Sub

        ' A database file that does not exist fails to open, as an unreachable server would.
        Public Sub Open()
            Dim objBuilder As New Common.DbConnectionStringBuilder With {.ConnectionString = mcnnSqlite.ConnectionString}
            ' Unlike the Oracle client, which raises OracleException, this stub throws
            ' IOException; callers that catch Exception see both the same way.
            If Not File.Exists(objBuilder("Data Source").ToString) Then
                Throw New IOException("ORA-12541: TNS:no listener (" & objBuilder("Data Source").ToString & ")")
            End If
            mcnnSqlite.Open()
        End Sub

        Public Sub Close()
            mcnnSqlite.Close()
        End Sub
    End Class

    Public Class OracleParameter
        Public Property ParameterName As String
        Public Property Value As Object

        Public Sub New(strName As String, objValue As Object)
            ParameterName = strName
            Value = objValue
        End Sub
    End Class

    Public Class OracleCommand
        Inherits ComponentModel.Component
        Public Property CommandText As String
        Public Property Connection As OracleConnection
        ''' <summary>
        ''' This stub ignores BindByName and always binds by name; the Oracle client binds by
        ''' position while it is False, its default.
        ''' </summary>
        Public Property BindByName As Boolean
        Public ReadOnly Property Parameters As New List(Of OracleParameter)

        Private Function fncSqliteCommand() As SqliteCommand
            Dim sqlCmd As New SqliteCommand(ToSqlite(CommandText), Connection.mcnnSqlite)
            For Each oraPRM As OracleParameter In Parameters
                sqlCmd.Parameters.Add(New SqliteParameter(oraPRM.ParameterName, oraPRM.Value))
            Next
            Return sqlCmd
        End Function

        Public Function ExecuteReader() As OracleDataReader
            Using sqlCmd As SqliteCommand = fncSqliteCommand(), sqlRdr As SqliteDataReader = sqlCmd.ExecuteReader()
                Return New OracleDataReader(sqlRdr)
            End Using
        End Function

        Public Function ExecuteNonQuery() As Integer
            Using sqlCmd As SqliteCommand = fncSqliteCommand()
                Return sqlCmd.ExecuteNonQuery()
            End Using
        End Function

        ' Each "and x = B.COL(+)" condition leaves the WHERE clause and joins the ON clause of alias B,
        ' whose ", TABLE B" in the FROM list becomes " LEFT JOIN TABLE B ON …".
        Friend Shared Function ToSqlite(strSQL As String) As String
            Dim dicOn As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            ' Only a (+) condition after "and" with the (+) on the right is rewritten; Oracle also
            ' accepts one directly after WHERE or with the (+) on the left, and the stub passes
            ' such conditions to SQLite unchanged.
            strSQL = Regex.Replace(strSQL, "\s+and\s+([^\s=]+)\s*=\s*(\w+)\.(\w+)\s*\(\+\)",
                Function(m As Match)
                    Dim strAlias As String = m.Groups(2).Value
                    Dim strCond As String = m.Groups(1).Value & " = " & strAlias & "." & m.Groups(3).Value
                    dicOn(strAlias) = If(dicOn.ContainsKey(strAlias), dicOn(strAlias) & " AND ", "") & strCond
                    Return ""
                End Function, RegexOptions.IgnoreCase)
            If dicOn.Count = 0 Then Return strSQL

            Dim mthFrom As Match = Regex.Match(strSQL, "\bFROM\b(.*?)(\bWHERE\b|$)", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            Dim strFrom As String = mthFrom.Groups(1).Value
            For Each kvpOn As KeyValuePair(Of String, String) In dicOn
                strFrom = Regex.Replace(strFrom, ",\s*(\w+)\s+" & kvpOn.Key & "\b",
                                        Function(m As Match) " LEFT JOIN " & m.Groups(1).Value & " " & kvpOn.Key & " ON " & kvpOn.Value,
                                        RegexOptions.IgnoreCase)
            Next
            Return strSQL.Substring(0, mthFrom.Groups(1).Index) & strFrom & strSQL.Substring(mthFrom.Groups(1).Index + mthFrom.Groups(1).Length)
        End Function
    End Class

    ' The rows are read whole, so the reader stays usable after the SQLite command is gone; each
    ' member hands on to a DataTableReader over those rows.
    Public NotInheritable Class OracleDataReader
        Inherits Common.DbDataReader
        Private ReadOnly mrdr As DataTableReader

        ' Rows are copied as they come: DataTable.Load would merge rows that share a key column.
        Friend Sub New(sqlRdr As IDataReader)
            Dim dtbRows As New DataTable
            Dim objValues(sqlRdr.FieldCount - 1) As Object
            For intCol As Integer = 0 To sqlRdr.FieldCount - 1
                dtbRows.Columns.Add(sqlRdr.GetName(intCol), sqlRdr.GetFieldType(intCol))
            Next
            Do While sqlRdr.Read()
                sqlRdr.GetValues(objValues)
                dtbRows.Rows.Add(objValues)
            Loop
            mrdr = dtbRows.CreateDataReader()
        End Sub

        Public Overrides ReadOnly Property IsClosed As Boolean
            Get
                Return mrdr.IsClosed
            End Get
        End Property
        Public Overrides Sub Close()
            mrdr.Close()
        End Sub
        Public Overrides ReadOnly Property Depth As Integer
            Get
                Return mrdr.Depth
            End Get
        End Property
        Public Overrides ReadOnly Property FieldCount As Integer
            Get
                Return mrdr.FieldCount
            End Get
        End Property
        Public Overrides ReadOnly Property HasRows As Boolean
            Get
                Return mrdr.HasRows
            End Get
        End Property
        Public Overrides ReadOnly Property RecordsAffected As Integer
            Get
                Return mrdr.RecordsAffected
            End Get
        End Property
        Default Public Overrides ReadOnly Property Item(i As Integer) As Object
            Get
                Return mrdr(i)
            End Get
        End Property
        Default Public Overrides ReadOnly Property Item(name As String) As Object
            Get
                Return mrdr(name)
            End Get
        End Property
        Public Overrides Function GetSchemaTable() As DataTable
            Return mrdr.GetSchemaTable()
        End Function
        Public Overrides Function Read() As Boolean
            Return mrdr.Read()
        End Function
        Public Overrides Function NextResult() As Boolean
            Return mrdr.NextResult()
        End Function
        Public Overrides Function GetEnumerator() As Collections.IEnumerator
            Return mrdr.GetEnumerator()
        End Function
        Public Overrides Function GetName(i As Integer) As String
            Return mrdr.GetName(i)
        End Function
        Public Overrides Function GetOrdinal(name As String) As Integer
            Return mrdr.GetOrdinal(name)
        End Function
        Public Overrides Function GetDataTypeName(i As Integer) As String
            Return mrdr.GetDataTypeName(i)
        End Function
        Public Overrides Function GetFieldType(i As Integer) As Type
            Return mrdr.GetFieldType(i)
        End Function
        Public Overrides Function GetValue(i As Integer) As Object
            Return mrdr.GetValue(i)
        End Function
        Public Overrides Function GetValues(values() As Object) As Integer
            Return mrdr.GetValues(values)
        End Function
        Public Overrides Function IsDBNull(i As Integer) As Boolean
            Return mrdr.IsDBNull(i)
        End Function
        Public Overrides Function GetBoolean(i As Integer) As Boolean
            Return mrdr.GetBoolean(i)
        End Function
        Public Overrides Function GetByte(i As Integer) As Byte
            Return mrdr.GetByte(i)
        End Function
        Public Overrides Function GetChar(i As Integer) As Char
            Return mrdr.GetChar(i)
        End Function
        Public Overrides Function GetDateTime(i As Integer) As Date
            Return mrdr.GetDateTime(i)
        End Function
        Public Overrides Function GetDecimal(i As Integer) As Decimal
            Return mrdr.GetDecimal(i)
        End Function
        Public Overrides Function GetDouble(i As Integer) As Double
            Return mrdr.GetDouble(i)
        End Function
        Public Overrides Function GetFloat(i As Integer) As Single
            Return mrdr.GetFloat(i)
        End Function
        Public Overrides Function GetGuid(i As Integer) As Guid
            Return mrdr.GetGuid(i)
        End Function
        Public Overrides Function GetInt16(i As Integer) As Short
            Return mrdr.GetInt16(i)
        End Function
        Public Overrides Function GetInt32(i As Integer) As Integer
            Return mrdr.GetInt32(i)
        End Function
        Public Overrides Function GetInt64(i As Integer) As Long
            Return mrdr.GetInt64(i)
        End Function
        Public Overrides Function GetString(i As Integer) As String
            Return mrdr.GetString(i)
        End Function
        Public Overrides Function GetBytes(i As Integer, offset As Long, buffer() As Byte, bufferOffset As Integer, length As Integer) As Long
            Return mrdr.GetBytes(i, offset, buffer, bufferOffset, length)
        End Function
        Public Overrides Function GetChars(i As Integer, offset As Long, buffer() As Char, bufferOffset As Integer, length As Integer) As Long
            Return mrdr.GetChars(i, offset, buffer, bufferOffset, length)
        End Function
    End Class

    ' NVL(expr, default)
    <SqliteFunction(Name:="NVL", Arguments:=2, FuncType:=FunctionType.Scalar)>
    Public Class NVL
        Inherits SqliteFunction

        Public Overrides Function Invoke(args() As Object) As Object
            ' Only DBNull counts as null here; Oracle also treats an empty string as NULL, so
            ' NVL('', x) gives x in Oracle but '' in this stub.
            Return If(IsDBNull(args(0)), args(1), args(0))
        End Function
    End Class

    ' DECODE(expr, search, result [, search, result]… [, default])
    <SqliteFunction(Name:="DECODE", Arguments:=-1, FuncType:=FunctionType.Scalar)>
    Public Class DECODE
        Inherits SqliteFunction

        Public Overrides Function Invoke(args() As Object) As Object
            For intArg As Integer = 1 To args.Length - 2 Step 2
                If args(0).ToString = args(intArg).ToString Then Return args(intArg + 1)
            Next
            Return If(args.Length Mod 2 = 0, args(args.Length - 1), DBNull.Value)
        End Function
    End Class

End Namespace
