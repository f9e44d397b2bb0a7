' Stand-in for System.Data.OleDb (Mono throws NotImplementedException from every OleDb
' constructor). Compiled only off Windows. Each connection hands on by its connection string:
' - Jet/ACE (the system files, Access and Excel): the Data Source file is a SQLite file
'   (Mono.Data.Sqlite); passwords are ignored; an Excel sheet is a table named "Sheet1$".
' - SQLOLEDB and OraOLEDB: the SQLite file <server>_<database>.db (Oracle: <server>_<user>.db) in
'   the folder $GARTEREN_SERVERDB, else ~/.garteren/servers.
' - DSN= and Provider=MSDASQL: System.Data.Odbc, unchanged.
' The Jet SQL the program sends is translated in JetToSqlite; dates are stored as text
' "yyyy/MM/dd HH:mm:ss".
Imports System.Data.Common
Imports System.Globalization
Imports System.IO
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public Enum OleDbType
        SmallInt = 2 : [Integer] = 3 : [Single] = 4 : [Double] = 5 : Currency = 6 : [Date] = 7
        BSTR = 8 : [Error] = 10 : [Boolean] = 11 : [Variant] = 12 : IUnknown = 13 : [Decimal] = 14
        UnsignedTinyInt = 17 : BigInt = 20 : Guid = 72 : Binary = 128 : [Char] = 129 : WChar = 130
        Numeric = 131 : DBTimeStamp = 135 : VarChar = 200 : LongVarChar = 201 : VarWChar = 202
        LongVarWChar = 203 : VarBinary = 204 : LongVarBinary = 205
    End Enum

    Public NotInheritable Class OleDbSchemaGuid
        Public Shared ReadOnly Tables As New Guid("c8b52229-5cf3-11ce-ade5-00aa0044773d")
    End Class

    Public Class OleDbConnection
        Inherits DbConnection

        Private _cs As String = ""
        Friend Inner As DbConnection
        Friend IsOdbc, IsOracle As Boolean

        Public Sub New()
        End Sub

        Public Sub New(connectionString As String)
            _cs = connectionString
        End Sub

        Public Overrides Property ConnectionString As String
            Get
                Return _cs
            End Get
            Set(value As String)
                _cs = If(value, "")
            End Set
        End Property

        Public Overrides Sub Open()
            Dim b As New DbConnectionStringBuilder With {.ConnectionString = _cs}
            Dim prov As String = Part(b, "Provider").ToUpperInvariant()
            Close()
            IsOdbc = b.ContainsKey("DSN") OrElse prov.StartsWith("MSDASQL")
            IsOracle = prov.StartsWith("ORAOLEDB")
            If IsOdbc Then
                b.Remove("Provider")
                Inner = New Odbc.OdbcConnection(b.ConnectionString)
            Else
                Dim s As New DbConnectionStringBuilder()
                If prov.StartsWith("MICROSOFT.JET") OrElse prov.StartsWith("MICROSOFT.ACE") Then
                    s("Data Source") = Part(b, "Data Source").Replace("\"c, "/"c)
                    s("FailIfMissing") = "True"
                ElseIf prov.StartsWith("SQLOLEDB") OrElse IsOracle Then
                    Dim dir As String = Environment.GetEnvironmentVariable("GARTEREN_SERVERDB")
                    If String.IsNullOrEmpty(dir) Then
                        dir = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), ".garteren", "servers")
                    End If
                    Directory.CreateDirectory(dir)
                    Dim name As String = Part(b, "Server", "Data Source") & "_" & Part(b, "Database", "Initial Catalog", "User ID")
                    s("Data Source") = Path.Combine(dir, Regex.Replace(name, "[\\/:*?""<>|]", "_") & ".db")
                Else
                    Throw New ArgumentException("Provider not supported here: " & prov)
                End If
                Inner = New SqliteConnection(s.ConnectionString)
            End If
            Inner.Open()
        End Sub

        ' The first of the keys present in the string, trimmed; "" if none.
        Private Shared Function Part(b As DbConnectionStringBuilder, ParamArray keys() As String) As String
            For Each k As String In keys
                If b.ContainsKey(k) Then Return CStr(b(k)).Trim()
            Next
            Return ""
        End Function

        Public Overrides Sub Close()
            If Inner IsNot Nothing Then Inner.Close()
            Inner = Nothing
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then Close()
            MyBase.Dispose(disposing)
        End Sub

        Public Overrides ReadOnly Property State As ConnectionState
            Get
                Return If(Inner Is Nothing, ConnectionState.Closed, Inner.State)
            End Get
        End Property

        ''' <summary>
        ''' Always gives an empty string, whereas System.Data.OleDb reports the name of the
        ''' connection's current database.
        ''' </summary>
        Public Overrides ReadOnly Property Database As String
            Get
                Return ""
            End Get
        End Property

        Public Overrides ReadOnly Property DataSource As String
            Get
                Return If(Inner Is Nothing, "", Inner.DataSource)
            End Get
        End Property

        Public Overrides ReadOnly Property ServerVersion As String
            Get
                Return If(Inner Is Nothing, "", Inner.ServerVersion)
            End Get
        End Property

        ''' <summary>
        ''' Always throws NotSupportedException, unlike System.Data.OleDb, which switches the open
        ''' connection to the named database.
        ''' </summary>
        Public Overrides Sub ChangeDatabase(databaseName As String)
            Throw New NotSupportedException()
        End Sub

        ''' <summary>
        ''' BeginTransaction always throws NotSupportedException here, where System.Data.OleDb
        ''' starts a transaction on the provider.
        ''' </summary>
        Protected Overrides Function BeginDbTransaction(isolationLevel As IsolationLevel) As DbTransaction
            Throw New NotSupportedException()
        End Function

        Protected Overrides Function CreateDbCommand() As DbCommand
            Return New OleDbCommand("", Me)
        End Function

        ' Tables only: TABLE_CATALOG, TABLE_SCHEMA, TABLE_NAME (index 2), TABLE_TYPE ("TABLE" or
        ' "VIEW") from the SQLite file's own list; restrictions 2 (name) and 3 (type) are honoured.
        Public Function GetOleDbSchemaTable(schema As Guid, restrictions As Object()) As DataTable
            ' Any schema but Tables throws, while System.Data.OleDb also serves the provider's
            ' other schema rowsets. Restrictions 0 and 1 are ignored here, and TABLE_CATALOG and
            ' TABLE_SCHEMA always come back null.
            If schema <> OleDbSchemaGuid.Tables Then Throw New NotSupportedException(schema.ToString())
            Dim t As New DataTable("Tables")
            For Each c As String In {"TABLE_CATALOG", "TABLE_SCHEMA", "TABLE_NAME", "TABLE_TYPE"}
                t.Columns.Add(c, GetType(String))
            Next
            Using cmd As DbCommand = Inner.CreateCommand()
                cmd.CommandText = "SELECT name, upper(type) FROM sqlite_master WHERE type IN ('table','view') AND name NOT LIKE 'sqlite%' ORDER BY name"
                Using r As DbDataReader = cmd.ExecuteReader()
                    While r.Read()
                        If Wanted(restrictions, 2, r.GetString(0)) AndAlso Wanted(restrictions, 3, r.GetString(1)) Then
                            t.Rows.Add(Nothing, Nothing, r.GetString(0), r.GetString(1))
                        End If
                    End While
                End Using
            End Using
            Return t
        End Function

        Private Shared Function Wanted(restrictions As Object(), i As Integer, value As String) As Boolean
            If restrictions Is Nothing OrElse restrictions.Length <= i OrElse restrictions(i) Is Nothing Then Return True
            Return String.Equals(CStr(restrictions(i)), value, StringComparison.OrdinalIgnoreCase)
        End Function

        ' Jet SQL -> SQLite, for what the program sends: #date# literals, Now(), DateAdd(i,n,Now()),
        ' True/Yes/False, DELETE * FROM; Oracle's USER_TABLES. '...' and [...] pass unchanged.
        Friend Function JetToSqlite(sql As String) As String
            Const NowSql As String = "strftime('%Y/%m/%d %H:%M:%S','now','localtime'"
            If IsOracle Then
                sql = Regex.Replace(sql, "\bUSER_TABLES\b", "(SELECT name AS TABLE_NAME FROM sqlite_master WHERE type='table' AND name NOT LIKE 'sqlite%')", RegexOptions.IgnoreCase)
            End If
            Return Regex.Replace(sql, "('[^']*'|\[[^\]]*\])|#([^#]+)#|\bDateAdd\('(yyyy|m|d)',\s*(-?\d+),\s*Now\(\)\)|(\bNow\(\))|\b(True|Yes)\b|(\bFalse\b)|^(\s*DELETE)\s+\*",
                Function(m As Match) As String
                    If m.Groups(1).Success Then Return m.Value
                    If m.Groups(2).Success Then Return "'" & DateText(ParseDate(m.Groups(2).Value)) & "'"
                    If m.Groups(3).Success Then
                        Dim unit As String = If(m.Groups(3).Value = "yyyy", "years", If(m.Groups(3).Value = "m", "months", "days"))
                        Return NowSql & ",'" & m.Groups(4).Value & " " & unit & "')"
                    End If
                    If m.Groups(5).Success Then Return NowSql & ")"
                    If m.Groups(6).Success Then Return "1"
                    If m.Groups(7).Success Then Return "0"
                    Return m.Groups(8).Value
                End Function, RegexOptions.IgnoreCase)
        End Function

        Friend Shared Function DateText(d As Date) As String
            Return d.ToString("yyyy/MM/dd HH:mm:ss", CultureInfo.InvariantCulture)
        End Function

        ' Text as the program writes it (Now in the current culture) or as stored.
        Friend Shared Function ParseDate(s As String) As Date
            Dim d As Date
            If Date.TryParseExact(s, "yyyy/MM/dd HH:mm:ss", CultureInfo.InvariantCulture, DateTimeStyles.None, d) OrElse
                Date.TryParse(s, CultureInfo.CurrentCulture, DateTimeStyles.None, d) Then Return d
            Return Date.Parse(s, CultureInfo.InvariantCulture)
        End Function
    End Class

    Public Class OleDbCommand
        Inherits DbCommand

        Private _conn As OleDbConnection
        Private ReadOnly _params As New OleDbParameterCollection()

        Public Sub New()
        End Sub

        Public Sub New(cmdText As String, connection As OleDbConnection)
            CommandText = cmdText
            _conn = connection
        End Sub

        Public Overrides Property CommandText As String = ""
        Public Overrides Property CommandTimeout As Integer = 30
        Public Overrides Property CommandType As CommandType = CommandType.Text
        Public Overrides Property DesignTimeVisible As Boolean
        Public Overrides Property UpdatedRowSource As UpdateRowSource
        Protected Overrides Property DbTransaction As DbTransaction

        Public Shadows Property Connection As OleDbConnection
            Get
                Return _conn
            End Get
            Set(value As OleDbConnection)
                _conn = value
            End Set
        End Property

        Protected Overrides Property DbConnection As DbConnection
            Get
                Return _conn
            End Get
            Set(value As DbConnection)
                _conn = CType(value, OleDbConnection)
            End Set
        End Property

        Public Shadows ReadOnly Property Parameters As OleDbParameterCollection
            Get
                Return _params
            End Get
        End Property

        Protected Overrides ReadOnly Property DbParameterCollection As DbParameterCollection
            Get
                Return _params
            End Get
        End Property

        ''' <summary>
        ''' Does nothing, whereas System.Data.OleDb asks the provider to cancel the running command.
        ''' </summary>
        Public Overrides Sub Cancel()
        End Sub

        ''' <summary>
        ''' Does nothing, whereas System.Data.OleDb prepares the statement on the provider.
        ''' </summary>
        Public Overrides Sub Prepare()
        End Sub

        Protected Overrides Function CreateDbParameter() As DbParameter
            Return New OleDbParameter()
        End Function

        ' The provider's command: translated SQL, parameters by position ("?"), dates and
        ' booleans as SQLite stores them.
        Private Function Build() As DbCommand
            If _conn Is Nothing OrElse _conn.State <> ConnectionState.Open Then
                Throw New InvalidOperationException("The connection is not open.")
            End If
            Dim c As DbCommand = _conn.Inner.CreateCommand()
            ' CommandType and the Transaction property are never passed to the provider's command.
            ' A StoredProcedure or TableDirect command is therefore sent as plain text, and no
            ' statement runs inside a transaction, unlike System.Data.OleDb.
            c.CommandText = If(_conn.IsOdbc, CommandText, _conn.JetToSqlite(CommandText))
            c.CommandTimeout = CommandTimeout
            ' Only each parameter's Value reaches the provider, by its place in the list.
            ' OleDbType, Size and Direction are dropped, so an output parameter never gets a value
            ' back, unlike System.Data.OleDb.
            For Each p As OleDbParameter In _params
                Dim q As DbParameter = c.CreateParameter()
                Dim v As Object = If(p.Value, DBNull.Value)
                If Not _conn.IsOdbc Then
                    If TypeOf v Is Date Then v = OleDbConnection.DateText(CDate(v))
                    If TypeOf v Is Boolean Then v = If(CBool(v), 1, 0)
                End If
                q.Value = v
                c.Parameters.Add(q)
            Next
            Return c
        End Function

        Public Overrides Function ExecuteNonQuery() As Integer
            Using c As DbCommand = Build()
                Return c.ExecuteNonQuery()
            End Using
        End Function

        Public Overrides Function ExecuteScalar() As Object
            Using c As DbCommand = Build()
                Return c.ExecuteScalar()
            End Using
        End Function

        Public Shadows Function ExecuteReader() As OleDbDataReader
            Return ExecuteReader(CommandBehavior.Default)
        End Function

        Public Shadows Function ExecuteReader(behavior As CommandBehavior) As OleDbDataReader
            Using c As DbCommand = Build()
                Return New OleDbDataReader(c.ExecuteReader(behavior), _conn.IsOdbc)
            End Using
        End Function

        Protected Overrides Function ExecuteDbDataReader(behavior As CommandBehavior) As DbDataReader
            Return ExecuteReader(behavior)
        End Function
    End Class

    Public Class OleDbParameter
        Inherits DbParameter

        Public Sub New()
        End Sub

        Public Sub New(name As String, value As Object)
            ParameterName = name
            Me.Value = value
        End Sub

        Public Property OleDbType As OleDbType
        Public Overrides Property DbType As DbType = DbType.Object
        Public Overrides Property Direction As ParameterDirection = ParameterDirection.Input
        Public Overrides Property IsNullable As Boolean
        Public Overrides Property ParameterName As String = ""
        Public Overrides Property Size As Integer
        Public Overrides Property SourceColumn As String = ""
        Public Overrides Property SourceColumnNullMapping As Boolean
        Public Overrides Property SourceVersion As DataRowVersion = DataRowVersion.Current
        Public Overrides Property Value As Object

        Public Overrides Sub ResetDbType()
            DbType = DbType.Object
        End Sub
    End Class

    Public Class OleDbParameterCollection
        Inherits DbParameterCollection

        Private ReadOnly _list As New List(Of OleDbParameter)

        Public Overloads Function Add(name As String, type As OleDbType) As OleDbParameter
            Dim p As New OleDbParameter(name, Nothing) With {.OleDbType = type}
            _list.Add(p)
            Return p
        End Function

        Public Function AddWithValue(name As String, value As Object) As OleDbParameter
            Dim p As New OleDbParameter(name, value)
            _list.Add(p)
            Return p
        End Function

        Public Overrides Function Add(value As Object) As Integer
            _list.Add(CType(value, OleDbParameter))
            Return _list.Count - 1
        End Function

        Public Overrides Sub AddRange(values As Array)
            For Each v As Object In values
                Add(v)
            Next
        End Sub

        Public Overrides Sub Clear()
            _list.Clear()
        End Sub

        Public Overrides ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property

        Public Overrides ReadOnly Property SyncRoot As Object
            Get
                Return _list
            End Get
        End Property

        Public Overrides Function Contains(value As Object) As Boolean
            Return _list.Contains(TryCast(value, OleDbParameter))
        End Function

        Public Overrides Function Contains(value As String) As Boolean
            Return IndexOf(value) >= 0
        End Function

        Public Overrides Sub CopyTo(array As Array, index As Integer)
            CType(_list, ICollection).CopyTo(array, index)
        End Sub

        Public Overrides Function GetEnumerator() As IEnumerator
            Return _list.GetEnumerator()
        End Function

        Protected Overrides Function GetParameter(index As Integer) As DbParameter
            Return _list(index)
        End Function

        Protected Overrides Function GetParameter(parameterName As String) As DbParameter
            Return _list(IndexOf(parameterName))
        End Function

        Public Overrides Function IndexOf(value As Object) As Integer
            Return _list.IndexOf(TryCast(value, OleDbParameter))
        End Function

        Public Overrides Function IndexOf(parameterName As String) As Integer
            Return _list.FindIndex(Function(p) p.ParameterName = parameterName)
        End Function

        Public Overrides Sub Insert(index As Integer, value As Object)
            _list.Insert(index, CType(value, OleDbParameter))
        End Sub

        Public Overrides Sub Remove(value As Object)
            _list.Remove(CType(value, OleDbParameter))
        End Sub

        Public Overrides Sub RemoveAt(index As Integer)
            _list.RemoveAt(index)
        End Sub

        Public Overrides Sub RemoveAt(parameterName As String)
            _list.RemoveAt(IndexOf(parameterName))
        End Sub

        Protected Overrides Sub SetParameter(index As Integer, value As DbParameter)
            _list(index) = CType(value, OleDbParameter)
        End Sub

        Protected Overrides Sub SetParameter(parameterName As String, value As DbParameter)
            _list(IndexOf(parameterName)) = CType(value, OleDbParameter)
        End Sub
    End Class

    ' The rows are read at once and the provider's reader closed, so no SQLite lock outlives
    ' ExecuteReader. Over SQLite each column comes back as the OleDb provider would give it, from
    ' its declared type: ProviderType (OleDbType), ColumnSize and the .NET type of its values.
    Public Class OleDbDataReader
        Inherits DbDataReader

        Private ReadOnly _names() As String
        Private ReadOnly _types() As Type
        Private ReadOnly _schema As DataTable
        Private ReadOnly _rows As New List(Of Object())
        Private ReadOnly _affected As Integer
        Private _pos As Integer = -1
        Private _closed As Boolean

        Friend Sub New(r As DbDataReader, odbc As Boolean)
            Dim n As Integer = r.FieldCount
            Dim ptype(n - 1), size(n - 1) As Integer
            ReDim _names(n - 1), _types(n - 1)
            Try
                _schema = r.GetSchemaTable()
            Catch ex As Exception
            End Try
            For i As Integer = 0 To n - 1
                _names(i) = r.GetName(i)
                Dim m As Match = Regex.Match(If(odbc, "", If(r.GetDataTypeName(i), "").ToUpperInvariant()), "^\s*(\w*)\s*(?:\(\s*(\d+))?")
                Dim len As Integer = If(m.Groups(2).Success, CInt(m.Groups(2).Value), 0)
                Dim t As Type = Nothing
                Select Case m.Groups(1).Value
                    Case "TEXT", "VARCHAR", "CHAR", "NVARCHAR", "NCHAR", "STRING"
                        ptype(i) = 202 : size(i) = If(len > 0, len, 255) : t = GetType(String)
                    Case "MEMO", "LONGTEXT", "LONGCHAR", "NOTE"
                        ptype(i) = 203 : size(i) = 536870910 : t = GetType(String)
                    Case "LONG", "INTEGER", "INT", "COUNTER", "AUTOINCREMENT"
                        ptype(i) = 3 : size(i) = 4 : t = GetType(Integer)
                    Case "SHORT", "SMALLINT"
                        ptype(i) = 2 : size(i) = 2 : t = GetType(Short)
                    Case "BIT", "YESNO", "BOOLEAN"
                        ptype(i) = 11 : size(i) = 2 : t = GetType(Boolean)
                    Case "DATETIME", "DATE"
                        ptype(i) = 7 : size(i) = 8 : t = GetType(Date)
                    Case "DOUBLE", "FLOAT", "REAL"
                        ptype(i) = 5 : size(i) = 8 : t = GetType(Double)
                    Case "SINGLE"
                        ptype(i) = 4 : size(i) = 4 : t = GetType(Single)
                    Case "CURRENCY"
                        ptype(i) = 6 : size(i) = 8 : t = GetType(Decimal)
                    Case "BYTE"
                        ptype(i) = 17 : size(i) = 1 : t = GetType(Byte)
                End Select
                _types(i) = If(t, r.GetFieldType(i))
            Next
            If _schema IsNot Nothing Then
                For Each row As DataRow In _schema.Rows
                    Dim i As Integer = CInt(row("ColumnOrdinal"))
                    If i < n AndAlso ptype(i) <> 0 Then
                        row("ProviderType") = ptype(i)
                        row("ColumnSize") = size(i)
                        row("DataType") = _types(i)
                    End If
                Next
            End If
            While r.Read()
                Dim values(n - 1) As Object
                For i As Integer = 0 To n - 1
                    values(i) = If(ptype(i) = 0, r.GetValue(i), Typed(r, i, _types(i)))
                Next
                _rows.Add(values)
            End While
            _affected = r.RecordsAffected
            r.Close()
        End Sub

        Private Shared Function Typed(r As DbDataReader, i As Integer, t As Type) As Object
            If r.IsDBNull(i) Then Return DBNull.Value
            Dim v As Object
            Try
                v = r.GetValue(i)
            Catch ex As FormatException ' a date text Mono.Data.Sqlite can't read, e.g. yyyy/MM/dd
                v = r.GetString(i)
            End Try
            Try
                If t Is GetType(Date) AndAlso TypeOf v Is String Then Return OleDbConnection.ParseDate(CStr(v))
                Return Convert.ChangeType(v, t, CultureInfo.InvariantCulture)
            Catch ex As Exception
                Return v
            End Try
        End Function

        Public Overrides Function GetValue(ordinal As Integer) As Object
            Return _rows(_pos)(ordinal)
        End Function

        Public Overrides Function GetFieldType(ordinal As Integer) As Type
            Return _types(ordinal)
        End Function

        ''' <summary>
        ''' Can be Nothing when the provider's reader failed to give a schema table, because the
        ''' constructor swallows that exception; System.Data.OleDb returns a table here.
        ''' </summary>
        Public Overrides Function GetSchemaTable() As DataTable
            Return _schema
        End Function

        Default Public Overrides ReadOnly Property Item(ordinal As Integer) As Object
            Get
                Return GetValue(ordinal)
            End Get
        End Property

        Default Public Overrides ReadOnly Property Item(name As String) As Object
            Get
                Return GetValue(GetOrdinal(name))
            End Get
        End Property

        Public Overrides Function GetValues(values() As Object) As Integer
            Dim n As Integer = Math.Min(values.Length, FieldCount)
            Array.Copy(_rows(_pos), values, n)
            Return n
        End Function

        Public Overrides Function Read() As Boolean
            If _pos < _rows.Count Then _pos += 1
            Return _pos < _rows.Count
        End Function

        ''' <summary>
        ''' Always False, so a batch with several result sets yields only the first, unlike
        ''' System.Data.OleDb, which moves on to the next result.
        ''' </summary>
        Public Overrides Function NextResult() As Boolean
            Return False
        End Function

        ''' <summary>
        ''' Only sets the flag, so rows stay readable after Close. System.Data.OleDb throws
        ''' InvalidOperationException when a closed reader is read.
        ''' </summary>
        Public Overrides Sub Close()
            _closed = True
        End Sub

        Public Overrides ReadOnly Property IsClosed As Boolean
            Get
                Return _closed
            End Get
        End Property

        Public Overrides ReadOnly Property HasRows As Boolean
            Get
                Return _rows.Count > 0
            End Get
        End Property

        Public Overrides ReadOnly Property FieldCount As Integer
            Get
                Return _names.Length
            End Get
        End Property

        Public Overrides ReadOnly Property RecordsAffected As Integer
            Get
                Return _affected
            End Get
        End Property

        Public Overrides ReadOnly Property Depth As Integer
            Get
                Return 0
            End Get
        End Property

        Public Overrides Function GetName(ordinal As Integer) As String
            Return _names(ordinal)
        End Function

        Public Overrides Function GetOrdinal(name As String) As Integer
            Dim i As Integer = Array.FindIndex(_names, Function(x) String.Equals(x, name, StringComparison.OrdinalIgnoreCase))
            If i < 0 Then Throw New IndexOutOfRangeException(name)
            Return i
        End Function

        Public Overrides Function GetDataTypeName(ordinal As Integer) As String
            Return _types(ordinal).Name
        End Function

        Public Overrides Function IsDBNull(ordinal As Integer) As Boolean
            Return GetValue(ordinal) Is DBNull.Value
        End Function

        Public Overrides Function GetEnumerator() As IEnumerator
            Return New DbEnumerator(Me)
        End Function

        Public Overrides Function GetBoolean(ordinal As Integer) As Boolean
            Return Convert.ToBoolean(GetValue(ordinal))
        End Function

        Public Overrides Function GetByte(ordinal As Integer) As Byte
            Return Convert.ToByte(GetValue(ordinal))
        End Function

        Public Overrides Function GetChar(ordinal As Integer) As Char
            Return Convert.ToChar(GetValue(ordinal))
        End Function

        Public Overrides Function GetDateTime(ordinal As Integer) As Date
            Return Convert.ToDateTime(GetValue(ordinal))
        End Function

        Public Overrides Function GetDecimal(ordinal As Integer) As Decimal
            Return Convert.ToDecimal(GetValue(ordinal))
        End Function

        Public Overrides Function GetDouble(ordinal As Integer) As Double
            Return Convert.ToDouble(GetValue(ordinal))
        End Function

        Public Overrides Function GetFloat(ordinal As Integer) As Single
            Return Convert.ToSingle(GetValue(ordinal))
        End Function

        Public Overrides Function GetGuid(ordinal As Integer) As Guid
            Return DirectCast(GetValue(ordinal), Guid)
        End Function

        Public Overrides Function GetInt16(ordinal As Integer) As Short
            Return Convert.ToInt16(GetValue(ordinal))
        End Function

        Public Overrides Function GetInt32(ordinal As Integer) As Integer
            Return Convert.ToInt32(GetValue(ordinal))
        End Function

        Public Overrides Function GetInt64(ordinal As Integer) As Long
            Return Convert.ToInt64(GetValue(ordinal))
        End Function

        Public Overrides Function GetString(ordinal As Integer) As String
            Return DirectCast(GetValue(ordinal), String)
        End Function

        ''' <summary>
        ''' Always throws NotSupportedException, as GetChars below does. System.Data.OleDb copies
        ''' the field's bytes or characters into the buffer from the given offset.
        ''' </summary>
        Public Overrides Function GetBytes(ordinal As Integer, dataOffset As Long, buffer() As Byte, bufferOffset As Integer, length As Integer) As Long
            Throw New NotSupportedException()
        End Function

        Public Overrides Function GetChars(ordinal As Integer, dataOffset As Long, buffer() As Char, bufferOffset As Integer, length As Integer) As Long
            Throw New NotSupportedException()
        End Function
    End Class

    Public Class OleDbDataAdapter
        Inherits DbDataAdapter

        Public Event RowUpdating(sender As Object, e As RowUpdatingEventArgs)

        Public Sub New(selectCommandText As String, selectConnection As OleDbConnection)
            SelectCommand = New OleDbCommand(selectCommandText, selectConnection)
        End Sub

        Public Shadows Property SelectCommand As OleDbCommand
            Get
                Return CType(CType(Me, IDbDataAdapter).SelectCommand, OleDbCommand)
            End Get
            Set(value As OleDbCommand)
                CType(Me, IDbDataAdapter).SelectCommand = value
            End Set
        End Property

        Protected Overrides Sub OnRowUpdating(value As RowUpdatingEventArgs)
            RaiseEvent RowUpdating(Me, value)
        End Sub
    End Class

    ' Builds INSERT/UPDATE/DELETE for OleDbDataAdapter.Update from the SELECT, with "?" markers
    ' and [quoted] names; an UPDATE or DELETE finds its row by the key alone.
    Public Class OleDbCommandBuilder
        Inherits DbCommandBuilder

        Public Sub New(adapter As OleDbDataAdapter)
            QuotePrefix = "["
            QuoteSuffix = "]"
            ConflictOption = ConflictOption.OverwriteChanges
            DataAdapter = adapter
        End Sub

        ''' <summary>
        ''' Left empty, so generated parameters take no type, size or precision from the schema row,
        ''' whereas System.Data.OleDb sets them here.
        ''' </summary>
        Protected Overrides Sub ApplyParameterInfo(parameter As DbParameter, row As DataRow, statementType As StatementType, whereClause As Boolean)
        End Sub

        Protected Overrides Function GetParameterName(parameterOrdinal As Integer) As String
            Return "p" & parameterOrdinal
        End Function

        Protected Overrides Function GetParameterName(parameterName As String) As String
            Return "@" & parameterName
        End Function

        Protected Overrides Function GetParameterPlaceholder(parameterOrdinal As Integer) As String
            Return "?"
        End Function

        Protected Overrides Sub SetRowUpdatingHandler(adapter As DbDataAdapter)
            If adapter Is DataAdapter Then
                RemoveHandler CType(adapter, OleDbDataAdapter).RowUpdating, AddressOf OnRowUpdating
            Else
                AddHandler CType(adapter, OleDbDataAdapter).RowUpdating, AddressOf OnRowUpdating
            End If
        End Sub

        Private Sub OnRowUpdating(sender As Object, e As RowUpdatingEventArgs)
            RowUpdatingHandler(e)
        End Sub
    End Class

End Namespace
