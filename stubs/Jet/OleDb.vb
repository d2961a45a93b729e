' Stand-in for the Access (Jet 4.0) database as Database.vb uses it: ADOX.Catalog and the
' System.Data.OleDb classes with the Microsoft.Jet.OLEDB.4.0 provider. The .mdb file is an
' SQLite database opened through Mono.Data.Sqlite, and the Access SQL sent to it is translated:
' COUNTER PRIMARY KEY, number columns, & joins, "text" literals, [names], DCount and ? parameters.
' These classes compile into SybeDex.exe so that they win over the same names in System.Data.dll.
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace Global.ADOX

    ''' <summary>
    ''' Creates the database file named by Data Source. Like Jet, it fails with a COMException when
    ''' the file exists or cannot be written, and leaves the new file open in ActiveConnection.
    ''' </summary>
    Public Class Catalog
        Public ReadOnly Property ActiveConnection As SqliteConnection

        Public Sub Create(ByVal ConnectString As String)
            Dim sFile As String = Global.System.Data.OleDb.OleDbConnection.DataSourceOf(ConnectString)
            If IO.File.Exists(sFile) Then Throw New COMException("Database already exists.")
            Try
                SqliteConnection.CreateFile(sFile)
                _ActiveConnection = New SqliteConnection("Data Source=" & sFile)
                _ActiveConnection.Open()
            Catch ex As Exception
                Throw New COMException(ex.Message, ex)
            End Try
        End Sub
    End Class
End Namespace

Namespace Global.System.Data.OleDb

    Public NotInheritable Class OleDbSchemaGuid
        Public Shared ReadOnly Tables As Guid = New Guid("c8b52229-5cf3-11ce-ade5-00aa0044773d")
    End Class

    Public Class OleDbConnection
        Friend Sqlite As SqliteConnection

        Shared Sub New()
            SqliteFunction.RegisterFunction(GetType(DCountFunction))
        End Sub

        Public Property ConnectionString As String = ""

        Public ReadOnly Property State As ConnectionState
            Get
                If Sqlite Is Nothing Then Return ConnectionState.Closed
                Return ConnectionState.Open
            End Get
        End Property

        ''' <summary>
        ''' The file named by Data Source, with Windows separators turned into this system's.
        ''' </summary>
        Friend Shared Function DataSourceOf(ByVal sConnection As String) As String
            Dim b As New Common.DbConnectionStringBuilder()
            b.ConnectionString = sConnection
            Return CStr(b("Data Source")).Replace("\"c, IO.Path.DirectorySeparatorChar)
        End Function

        Public Sub Open()
            Dim b As New SqliteConnectionStringBuilder()
            b.DataSource = DataSourceOf(ConnectionString)
            b.FailIfMissing = True
            Dim c As New SqliteConnection(b.ConnectionString)
            c.Open()
            Sqlite = c
        End Sub

        Public Sub Close()
            If Sqlite IsNot Nothing Then Sqlite.Close()
            Sqlite = Nothing
        End Sub

        ''' <summary>
        ''' The Tables schema: restrictions are catalog, schema, table name and type, and the
        ''' table name and type given must match. Table names match without regard to case, as in Jet.
        ''' </summary>
        Public Function GetOleDbSchemaTable(ByVal schema As Guid, ByVal restrictions As Object()) As DataTable
            Dim dt As New DataTable("Tables")
            dt.Columns.Add("TABLE_NAME", GetType(String))
            dt.Columns.Add("TABLE_TYPE", GetType(String))
            Using cmd As New SqliteCommand("SELECT name, CASE WHEN name LIKE 'sqlite\_%' ESCAPE '\' THEN 'SYSTEM TABLE' ELSE 'TABLE' END AS t FROM sqlite_master WHERE type = 'table'", Sqlite)
                Using r As SqliteDataReader = cmd.ExecuteReader()
                    While r.Read()
                        Dim sName As String = r.GetString(0)
                        Dim sType As String = r.GetString(1)
                        If Not String.Equals(CStr(restrictions(2)), sName, StringComparison.OrdinalIgnoreCase) OrElse
                            Not String.Equals(CStr(restrictions(3)), sType, StringComparison.OrdinalIgnoreCase) Then Continue While
                        dt.Rows.Add(sName, sType)
                    End While
                End Using
            End Using
            Return dt
        End Function
    End Class

    ''' <summary>
    ''' The parameter values in the order added: ? placeholders take them in that order.
    ''' </summary>
    Public Class OleDbParameterCollection
        Inherits Collections.ObjectModel.Collection(Of Object)

        ''' <summary>The name is ignored.</summary>
        Public Sub AddWithValue(ByVal parameterName As String, ByVal value As Object)
            Add(value)
        End Sub
    End Class

    Public Class OleDbCommand
        Private ReadOnly Connection As OleDbConnection
        Public Property CommandText As String
        Public ReadOnly Property Parameters As New OleDbParameterCollection

        Public Sub New(ByVal cmdText As String, ByVal connection As OleDbConnection)
            CommandText = cmdText
            Me.Connection = connection
        End Sub

        Private Function NewSqliteCommand() As SqliteCommand
            If Connection Is Nothing OrElse Connection.Sqlite Is Nothing Then
                Throw New InvalidOperationException("The connection is not open.")
            End If
            Dim cmd As New SqliteCommand(AccessSql.Translate(CommandText), Connection.Sqlite)
            For Each v As Object In Parameters
                Dim sp As SqliteParameter = cmd.CreateParameter()
                sp.Value = v
                cmd.Parameters.Add(sp)
            Next
            DCountFunction.Connection = Connection.Sqlite
            Return cmd
        End Function

        Public Function ExecuteNonQuery() As Integer
            Using cmd As SqliteCommand = NewSqliteCommand()
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        ''' <summary>
        ''' The rows are read at once, so no SQLite statement stays open on the shared connection
        ''' even when a caller never closes the reader.
        ''' </summary>
        Public Function ExecuteReader() As OleDbDataReader
            Using cmd As SqliteCommand = NewSqliteCommand()
                Using r As SqliteDataReader = cmd.ExecuteReader()
                    Return New OleDbDataReader(r)
                End Using
            End Using
        End Function
    End Class

    Public Class OleDbDataReader
        Private ReadOnly mNames As New List(Of String)
        Private ReadOnly mRows As New List(Of Object())
        Private mRow As Integer = -1

        Friend Sub New(ByVal r As SqliteDataReader)
            For i As Integer = 0 To r.FieldCount - 1
                mNames.Add(r.GetName(i))
            Next
            While r.Read()
                Dim values(r.FieldCount - 1) As Object
                r.GetValues(values)
                mRows.Add(values)
            End While
        End Sub

        Public Function Read() As Boolean
            If mRow < mRows.Count Then mRow += 1
            Return mRow < mRows.Count
        End Function

        Private Function Value(ByVal ordinal As Integer) As Object
            If mRow < 0 OrElse mRow >= mRows.Count Then Throw New InvalidOperationException("No data exists for the row/column.")
            Return mRows(mRow)(ordinal)
        End Function

        Public Function GetInt32(ByVal ordinal As Integer) As Integer
            Return Convert.ToInt32(Value(ordinal))
        End Function

        ''' <summary>
        ''' Column names match without regard to case, as in OleDb.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal name As String) As Object
            Get
                Dim i As Integer = mNames.FindIndex(Function(n) String.Equals(n, name, StringComparison.OrdinalIgnoreCase))
                If i < 0 Then Throw New IndexOutOfRangeException(name)
                Return Value(i)
            End Get
        End Property

        Public Sub Close()
            mRows.Clear()
            mRow = -1
        End Sub
    End Class

    ''' <summary>
    ''' Access SQL to SQLite: "text" literals become 'text', [name] becomes "name", &amp; becomes ||,
    ''' and in Create Table, COUNTER PRIMARY KEY becomes an auto-numbered id and number a Double
    ''' column. Literals are copied unchanged. ? placeholders are the same in both.
    ''' </summary>
    Friend NotInheritable Class AccessSql
        Friend Shared Function Translate(ByVal sql As String) As String
            Dim sb As New StringBuilder()
            Dim i As Integer = 0
            Dim isCreate As Boolean = Regex.IsMatch(sql, "^\s*create\s+table\b", RegexOptions.IgnoreCase)
            While i < sql.Length
                Dim ch As Char = sql(i)
                If ch = "'"c OrElse ch = """"c Then
                    ' A literal runs to its closing quote; a doubled quote stands for one.
                    Dim lit As New StringBuilder()
                    i += 1
                    While i < sql.Length
                        If sql(i) = ch Then
                            If i + 1 < sql.Length AndAlso sql(i + 1) = ch Then
                                lit.Append(ch)
                                i += 2
                                Continue While
                            End If
                            Exit While
                        End If
                        lit.Append(sql(i))
                        i += 1
                    End While
                    sb.Append("'"c).Append(lit.ToString().Replace("'", "''")).Append("'"c)
                    i += 1
                ElseIf ch = "["c Then
                    Dim e As Integer = sql.IndexOf("]"c, i)
                    If e < 0 Then e = sql.Length
                    sb.Append(""""c).Append(sql.Substring(i + 1, e - i - 1).Replace("""", """""")).Append(""""c)
                    i = e + 1
                ElseIf ch = "&"c Then
                    sb.Append("||")
                    i += 1
                Else
                    Dim e As Integer = sql.IndexOfAny({"'"c, """"c, "["c, "&"c}, i)
                    If e < 0 Then e = sql.Length
                    Dim plain As String = sql.Substring(i, e - i)
                    If isCreate Then
                        plain = Regex.Replace(plain, "\bCOUNTER\s+PRIMARY\s+KEY\b", "INTEGER PRIMARY KEY AUTOINCREMENT", RegexOptions.IgnoreCase)
                        plain = Regex.Replace(plain, "\bnumber\b", "double", RegexOptions.IgnoreCase)
                    End If
                    sb.Append(plain)
                    i = e
                End If
            End While
            Return sb.ToString()
        End Function
    End Class

    ''' <summary>
    ''' DCount(expression, domain, criteria): the number of rows of domain meeting criteria where
    ''' expression is not Null. Its arguments are Access SQL too. It runs on the connection of the
    ''' command being executed.
    ''' </summary>
    <SqliteFunction(Name:="dcount", Arguments:=3, FuncType:=FunctionType.Scalar)>
    Friend Class DCountFunction
        Inherits SqliteFunction

        <ThreadStatic> Friend Shared Connection As SqliteConnection

        Public Overrides Function Invoke(ByVal args() As Object) As Object
            Dim sql As String = "Select Count(" & CStr(args(0)) & ") From " & CStr(args(1))
            If Not IsDBNull(args(2)) AndAlso CStr(args(2)) <> "" Then sql &= " Where " & CStr(args(2))
            Using cmd As New SqliteCommand(AccessSql.Translate(sql), Connection)
                Return cmd.ExecuteScalar()
            End Using
        End Function
    End Class
End Namespace
