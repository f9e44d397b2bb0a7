Imports System.Data.OleDb

''' <summary>
''' Edits the definition file csvDefFileName as rows of (mail item name, DB field name). The DB
''' fields offered are those of the table FRegist names for ExcelFileFlag (1 main table,
''' 2 sub table 1, 3 sub table 2), read with FRegist's connection settings. The file is saved as
''' getExcelFieldName reads it: one "name","field" line per row.
''' </summary>
Public Class FGrid

    Private Sub FGrid_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim tblName As String
        Dim strMail As String = ""
        Dim strDB As String = ""
        Dim fileNo As Integer

        Select Case FRegist.ExcelFileFlag.Text
            Case "2"
                tblName = FRegist.subTableName.Text
            Case "3"
                tblName = FRegist.subTableName2.Text
            Case Else
                tblName = FRegist.defTableName.Text
        End Select
        Info.Text = "テーブル名 : " & tblName & "    定義ファイル : " & csvDefFileName

        Grid.Rows.Clear()
        DBName.Items.Clear()
        getFieldList(tblName)

        ' A file that does not exist yet starts empty and is made on 保存.
        If Not System.IO.File.Exists(csvDefFileName) Then Exit Sub
        fileNo = FreeFile()
        Try
            FileOpen(fileNo, csvDefFileName, OpenMode.Input)
            Do Until EOF(fileNo)
                Input(fileNo, strMail)
                Input(fileNo, strDB)
                ' A field the table lacks is kept as a choice so the row still shows it.
                If Not DBName.Items.Contains(strDB) Then DBName.Items.Add(strDB)
                Grid.Rows.Add(strMail, strDB)
            Loop
        Catch ex As Exception
            MessageBox.Show(csvDefFileName & "ファイルをご確認ください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Finally
            FileClose(fileNo)
        End Try
    End Sub

    ''' <summary>
    ''' Adds the column names of tblName to the DB field choices, as FRegist's field lists read
    ''' them: SELECT * and the reader's names. Errors leave the choices empty.
    ''' </summary>
    Private Sub getFieldList(ByVal tblName As String)
        Dim cn As System.Data.Common.DbConnection = Nothing
        Dim cm As System.Data.Common.DbCommand
        Dim dr As System.Data.Common.DbDataReader
        Dim CS As String
        Dim i As Integer

        Try
            With FRegist
                dbFileTypeFlag = CShort(.dbFileType.Text)
                CS = setConnString(Trim(.defFileName.Text), Trim(.defServerName.Text), Trim(.defDatabaseName.Text), .dbUserID.Text, .dbPasswd.Text)
                If .dbFileType.Text = "40" Or .dbFileType.Text = "50" Then
                    cn = New System.Data.Odbc.OdbcConnection(CS)
                    cm = New System.Data.Odbc.OdbcCommand
                Else
                    cn = New OleDbConnection(CS)
                    cm = New OleDbCommand
                End If
                If .dbFileType.Text = "10" Or .dbFileType.Text = "11" Then
                    cm.CommandText = "SELECT * FROM [" & tblName & "$]"
                Else
                    cm.CommandText = "SELECT * FROM " & tblName
                End If
            End With
            cm.Connection = cn
            cn.Open()
            dr = cm.ExecuteReader()
            For i = 0 To dr.FieldCount - 1
                DBName.Items.Add(dr.GetName(i))
            Next
            dr.Close()
        Catch ex As Exception
        Finally
            If Not cn Is Nothing Then
                cn.Close()
            End If
        End Try
    End Sub

    Private Sub Save_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Save_Button.Click
        Dim row As DataGridViewRow
        Dim strMail As String
        Dim strDB As String
        Dim fileNo As Integer = FreeFile()

        Try
            FileOpen(fileNo, csvDefFileName, OpenMode.Output)
            For Each row In Grid.Rows
                strMail = Convert.ToString(row.Cells(0).Value)
                strDB = Convert.ToString(row.Cells(1).Value)
                If Not row.IsNewRow AndAlso (strMail <> "" Or strDB <> "") Then
                    WriteLine(fileNo, strMail, strDB)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show("定義ファイルの保存に失敗しました。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        Finally
            FileClose(fileNo)
        End Try
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.Close()
    End Sub

End Class
