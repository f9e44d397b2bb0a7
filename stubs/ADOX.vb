' Stand-in for the ADOX COM library (Microsoft ADO Ext. for DDL and Security), which does not
' exist off Windows. A Catalog reads a table's columns through the ADODB stand-in; an Access file
' is a SQLite file here, and SQLite always allows empty strings, so setting a column's
' "Jet OLEDB:Allow Zero Length" property changes nothing. Create makes an empty database file.
Imports System.Data.OleDb

Namespace Global.ADOX

    Public Class Catalog
        Private _cn As ADODB.Connection

        ' An open ADODB.Connection or a connection string.
        Public Sub let_ActiveConnection(ByVal value As Object)
            If TypeOf value Is ADODB.Connection Then
                _cn = value
            Else
                _cn = New ADODB.Connection
                _cn.Open(CStr(value))
            End If
        End Sub

        Public ReadOnly Property Tables(ByVal name As String) As Table
            Get
                Dim t As New Table
                Using rd As OleDbDataReader = New OleDbCommand("SELECT * FROM [" & name & "]", CType(_cn.Db, OleDbConnection)).ExecuteReader()
                    For Each r As DataRow In rd.GetSchemaTable().Rows
                        t.Columns.Add(New Column With {.Name = r("ColumnName"), .Type = r("ProviderType"),
                                      .Attributes = If(Equals(r("AllowDBNull"), False), 0, 2)})
                    Next
                End Using
                Return t
            End Get
        End Property

        ' An empty SQLite file (zero bytes is an empty database) at the Data Source path; like
        ' ADOX, an existing file is an error. Returns the open connection, as ADOX does.
        Public Function Create(ByVal ConnectString As String) As Object
            Dim b As New System.Data.Common.DbConnectionStringBuilder With {.ConnectionString = ConnectString}
            Dim path As String = CStr(b("Data Source"))
            If System.IO.File.Exists(path) Then Throw New System.IO.IOException("Database already exists: " & path)
            System.IO.File.Create(path).Dispose()
            let_ActiveConnection(ConnectString)
            Return _cn
        End Function
    End Class

    Public Class Table
        Public ReadOnly Property Columns As New Columns
    End Class

    Public Class Columns
        Inherits List(Of Column)

        Default Public Overloads ReadOnly Property Item(ByVal name As String) As Column
            Get
                Return Find(Function(c) String.Equals(c.Name, name, StringComparison.OrdinalIgnoreCase))
            End Get
        End Property
    End Class

    ' Type is the OleDbType number (202 text, 203 memo); Attributes 2 (adColNullable) or 0.
    Public Class Column
        Public Property Name As String
        Public Property Type As Integer
        Public Property Attributes As Integer

        Public ReadOnly Property Properties(ByVal name As String) As [Property]
            Get
                Return New [Property]
            End Get
        End Property
    End Class

    Public Class [Property]
        Public Property Value As Object
    End Class

End Namespace
