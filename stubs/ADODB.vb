' Stand-in for the ADODB COM library (Microsoft ActiveX Data Objects), which does not exist off
' Windows. Connection and Recordset hand on to System.Data.OleDb (the stand-in of OleDb.vb) or,
' for DSN= and MSDASQL strings, to System.Data.Odbc; a Recordset holds the rows in a DataTable.
' Stream converts charsets with System.Text.Encoding. Only the members the program calls.
Imports System.Data.Common
Imports System.Data.Odbc
Imports System.Data.OleDb

Namespace Global.ADODB

    Public Enum CursorTypeEnum
        adOpenUnspecified = -1
        adOpenKeyset = 1
        adOpenDynamic = 2
    End Enum

    Public Enum LockTypeEnum
        adLockUnspecified = -1
        adLockOptimistic = 3
    End Enum

    Public Enum SchemaEnum
        adSchemaTables = 20
    End Enum

    Public Enum ObjectStateEnum
        adStateClosed = 0
        adStateOpen = 1
    End Enum

    Public Enum StreamTypeEnum
        adTypeBinary = 1
        adTypeText = 2
    End Enum

    Public Enum StreamWriteEnum
        adWriteChar = 0
    End Enum

    Public Enum StreamReadEnum
        adReadAll = -1
    End Enum

    Public Class Connection
        Public Property ConnectionString As String = ""
        Friend Db As DbConnection

        ' ADO's default provider is MSDASQL, the ODBC bridge: a string with no Provider goes to ODBC.
        Public Sub Open(Optional ByVal ConnectionString As String = "")
            If ConnectionString <> "" Then Me.ConnectionString = ConnectionString
            Dim cs As String = Me.ConnectionString
            If InStr(1, cs, "Provider=", CompareMethod.Text) = 0 OrElse InStr(1, cs, "MSDASQL", CompareMethod.Text) > 0 Then
                Db = New OdbcConnection(cs)
            Else
                Db = New OleDbConnection(cs)
            End If
            Db.Open()
        End Sub

        Public Sub Close()
            If Db IsNot Nothing Then Db.Close()
        End Sub

        Public ReadOnly Property State As ObjectStateEnum
            Get
                If Db IsNot Nothing AndAlso Db.State = ConnectionState.Open Then Return ObjectStateEnum.adStateOpen
                Return ObjectStateEnum.adStateClosed
            End Get
        End Property

        ' adSchemaTables: TABLE_NAME, TABLE_TYPE, ... of every table.
        Public Function OpenSchema(ByVal Schema As SchemaEnum) As Recordset
            Dim rs As New Recordset
            ' The Schema argument is ignored: this stub always returns the table list and needs an
            ' OleDb connection, whereas ADO returns the schema asked for.
            rs.Load(CType(Db, OleDbConnection).GetOleDbSchemaTable(OleDbSchemaGuid.Tables, Nothing))
            Return rs
        End Function
    End Class

    Public Class Recordset
        Private _tb As DataTable
        Private _da As Object
        Private _i As Integer
        Private _fields As Fields

        Friend Sub Load(ByVal tb As DataTable)
            _tb = tb
            _i = 0
            _fields = New Fields
            For Each c As DataColumn In tb.Columns
                _fields.Add(New Field(Me, c.ColumnName))
            Next
        End Sub

        ' Options 2 (adCmdTable): Source is a table name.
        Public Sub Open(ByVal Source As String, ByVal ActiveConnection As Connection, Optional ByVal CursorType As CursorTypeEnum = CursorTypeEnum.adOpenUnspecified, Optional ByVal LockType As LockTypeEnum = LockTypeEnum.adLockUnspecified, Optional ByVal Options As Integer = -1)
            ' CursorType and LockType are ignored and every row is read into memory at once,
            ' unlike ADO, which opens the cursor and locking asked for.
            Dim odbc As Boolean = TypeOf ActiveConnection.Db Is OdbcConnection
            If Options = 2 Then Source = "SELECT * FROM " & If(odbc, Source, "[" & Source & "]")
            If odbc Then
                _da = New OdbcDataAdapter(Source, CType(ActiveConnection.Db, OdbcConnection))
            Else
                _da = New OleDbDataAdapter(Source, CType(ActiveConnection.Db, OleDbConnection))
            End If
            Dim tb As New DataTable
            _da.Fill(tb)
            Load(tb)
        End Sub

        Friend ReadOnly Property Row As DataRow
            Get
                Return _tb.Rows(_i)
            End Get
        End Property

        Public ReadOnly Property EOF As Boolean
            Get
                Return _i >= _tb.Rows.Count
            End Get
        End Property

        Public ReadOnly Property BOF As Boolean
            Get
                Return _i < 0 OrElse _tb.Rows.Count = 0
            End Get
        End Property

        Public ReadOnly Property RecordCount As Integer
            Get
                Return _tb.Rows.Count
            End Get
        End Property

        Public ReadOnly Property Fields As Fields
            Get
                Return _fields
            End Get
        End Property

        Public Sub MoveNext()
            _i += 1
        End Sub

        Public Sub MoveFirst()
            _i = 0
        End Sub

        Public Sub MoveLast()
            _i = _tb.Rows.Count - 1
        End Sub

        ' Writes the changed rows back to the table through a command builder.
        Public Sub Update()
            ' Update writes every changed row of the table, like ADO's UpdateBatch, whereas ADO's
            ' Update saves only the current record.
            If TypeOf _da Is OdbcDataAdapter Then
                Dim b As New OdbcCommandBuilder(_da)
            Else
                Dim b As New OleDbCommandBuilder(_da)
            End If
            _da.Update(_tb)
        End Sub

        Public Sub Close()
            _tb = Nothing
            _da = Nothing
        End Sub
    End Class

    Public Class Field
        Private ReadOnly _rs As Recordset
        Public ReadOnly Property Name As String

        Friend Sub New(ByVal rs As Recordset, ByVal name As String)
            _rs = rs
            Me.Name = name
        End Sub

        Public Property Value As Object
            Get
                Return _rs.Row(Name)
            End Get
            Set(ByVal v As Object)
                _rs.Row(Name) = v
            End Set
        End Property
    End Class

    Public Class Fields
        Inherits List(Of Field)

        Default Public Overloads ReadOnly Property Item(ByVal name As String) As Field
            Get
                ' An unknown name gives Nothing here, unlike ADO, which raises an error.
                Return Find(Function(f) String.Equals(f.Name, name, StringComparison.OrdinalIgnoreCase))
            End Get
        End Property
    End Class

    ' Bytes in a MemoryStream; text is written and read in Charset. A partial ReadText keeps the
    ' rest of the decoded text for the next call.
    Public Class Stream
        Private _ms As System.IO.MemoryStream
        Private _rest As String
        Private _charset As String = "Unicode"
        Public Property Type As StreamTypeEnum = StreamTypeEnum.adTypeText
        Friend Flushed As Action(Of Byte())

        Public Property Charset As String
            Get
                Return _charset
            End Get
            Set(ByVal value As String)
                _charset = value
                _rest = Nothing
            End Set
        End Property

        Public Property Position As Integer
            Get
                Return CInt(_ms.Position)
            End Get
            Set(ByVal value As Integer)
                _ms.Position = value
                _rest = Nothing
            End Set
        End Property

        Friend Sub Load(ByVal data As Byte(), ByVal charset As String)
            Open()
            _ms.Write(data, 0, data.Length)
            Me.Charset = charset
            Position = 0
        End Sub

        Public Sub Open()
            _ms = New System.IO.MemoryStream
            _rest = Nothing
        End Sub

        Public Sub Write(ByVal Buffer As Byte())
            _ms.Write(Buffer, 0, Buffer.Length)
            _rest = Nothing
        End Sub

        Public Sub WriteText(ByVal Data As String, Optional ByVal Options As StreamWriteEnum = StreamWriteEnum.adWriteChar)
            ' Options is ignored; ADO's adWriteLine would add a line separator, this stub never
            ' does.
            Write(System.Text.Encoding.GetEncoding(_charset).GetBytes(Data))
        End Sub

        ' NumChars characters from Position, or all of them (adReadAll).
        Public Function ReadText(Optional ByVal NumChars As Integer = StreamReadEnum.adReadAll) As String
            If _rest Is Nothing Then
                Dim b As Byte() = _ms.ToArray()
                _rest = System.Text.Encoding.GetEncoding(_charset).GetString(b, CInt(_ms.Position), b.Length - CInt(_ms.Position))
                _ms.Position = b.Length
            End If
            Dim n As Integer = If(NumChars < 0 OrElse NumChars > _rest.Length, _rest.Length, NumChars)
            ReadText = _rest.Substring(0, n)
            _rest = _rest.Substring(n)
        End Function

        Public Sub Flush()
            If Flushed IsNot Nothing Then Flushed(_ms.ToArray())
        End Sub

        Public Sub Close()
            _ms = Nothing
            _rest = Nothing
        End Sub
    End Class

    Public Class StreamClass
        Inherits Stream
    End Class

End Namespace
