' Lays out the registration form's connection inputs to suit the data source chosen in
' DatabaseType, and keeps a few text boxes in step with the user's choices. setRegistForm maps
' each DatabaseType caption to a numeric code in dbFileType. It moves the shared labels and text
' boxes onto that type's rows, relabels them, and shows, enables and colors only the inputs that
' type uses. After a yes/no prompt, dbTypeChangeClear blanks the data-source and sub-table entries
' and disables the sub-table controls, reading dbFileType to handle the Excel codes. The three
' option handlers store the selected radio button as a string code in subMode, so dbFileType and
' subMode hold state in controls rather than in fields.
Partial Friend Class FRegist
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rebuilds the layout from DatabaseType.Text alone, so it can be rerun whenever the selection
    ''' changes. Each matched branch sets visibility and enabled state for every control it toggles,
    ''' and positions every control it makes visible, so the result does not depend on the previous
    ''' selection. The exception is subTableFlag.Enabled, which the Excel branches leave unchanged.
    ''' A caption that matches no Case moves only the two DatabaseType controls below.
    ''' </summary>
    Private Sub setRegistForm()

        Dim nX As Integer = 1080

        ' The type selector and its label sit at a fixed spot outside the Select, so they are
        ' placed even when the caption matches no branch.
        Label_DatabaseType.Location = New System.Drawing.Point(26, 21)
        DatabaseType.Location = New System.Drawing.Point(106, 18)

        ' Matching is on the exact visible caption text, so renaming an item in the DatabaseType
        ' list needs the matching Case string changed too.
        Select Case DatabaseType.Text
            ' An empty caption also lands here, so before anything is selected the form shows the
            ' Access 2000-2003 layout with code 0.
            Case "Access2000-2003(*.md*)", ""

                ' The type code is kept as text; dbTypeChangeClear converts it back with CDbl and
                ' treats 10 and 11 as the Excel types.
                dbFileType.Text = "0"

                ' File-based rows: labels sit 3 px below their text boxes to line up the text (53
                ' against 50, 108 against 105). The file row is at y 50, the table row at 105, and
                ' the Excel/CSV row at 137, which is 32 px below the table row.
                FileName_Label.Location = New Point(11, 53)
                defFileName.Location = New Point(106, 50)

                TableName_Label.Location = New Point(11, 108)
                defTableName.Location = New Point(106, 105)

                ' The database browse button sits on the file row, to the right of defFileName at
                ' x 486.
                OpenFileDialog_DBOpenButtonButton.Location = New Point(486, 50)

                ' For Access the password shares the table row, with its label at x 290 and the
                ' box at 362.
                Label_dbPasswd.Location = New Point(290, 108)
                dbPasswd.Location = New Point(362, 105)

                ' The Excel/CSV file box and its two buttons (x 441 and 487) share one row, so all
                ' four move together whenever the rows above change height.
                Label_ExcelFileName.Location = New Point(11, 140)
                ExcelFileName.Location = New Point(106, 137)
                OpenFileDialog_CsvOpenButtonButton.Location = New Point(441, 137)
                subCsvEdit.Location = New Point(487, 137)

                FileName_Label.Visible = True
                ' FileName_Label is reused as the first-row caption: it reads file name here, and
                ' server name, server alias or data source name in the server branches.
                FileName_Label.Text = "ファイル名"

                TableName_Label.Visible = True
                TableName_Label.Text = "テーブル名"

                Label_dbPasswd.Visible = True

                ' There is no separate database-name input for file types, so its label and box
                ' are hidden and disabled.
                Database_Label.Visible = False
                OpenFileDialog_DBOpenButtonButton.Visible = True

                defFileName.Visible = True
                defFileName.Enabled = True

                defServerName.Visible = False
                defServerName.Enabled = False

                defDatabaseName.Visible = False
                defDatabaseName.Enabled = False

                dbPasswd.Visible = True
                dbPasswd.Enabled = True
                ' Throughout this method, editable inputs get the Window back color and disabled
                ' ones get the grey Control color.
                dbPasswd.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Window)

                Label_dbPasswd.Visible = True

                dbUserID.Visible = False
                dbUserID.Enabled = False
                dbUserID.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Control)

                '20200309
                Label_dbUserID.Visible = False

                ' The sub-table checkbox can be used only when ReceiveMode holds "2"; the same
                ' test is repeated in every branch except the two Excel ones.
                If ReceiveMode.Text = "2" Then
                    subTableFlag.Enabled = True
                Else
                    subTableFlag.Enabled = False
                End If

            Case "Access2007-2013(*.accd*)", ""

                ' Identical to the Access 2000-2003 layout; only the stored code differs (1
                ' instead of 0).
                dbFileType.Text = "1"

                FileName_Label.Location = New Point(11, 53)
                defFileName.Location = New Point(106, 50)

                OpenFileDialog_DBOpenButtonButton.Location = New Point(486, 50)

                TableName_Label.Location = New Point(11, 108)
                defTableName.Location = New Point(106, 105)

                Label_dbPasswd.Location = New Point(290, 108)
                dbPasswd.Location = New Point(362, 105)

                Label_ExcelFileName.Location = New Point(11, 140)
                ExcelFileName.Location = New Point(106, 137)
                OpenFileDialog_CsvOpenButtonButton.Location = New Point(441, 137)
                subCsvEdit.Location = New Point(487, 137)

                FileName_Label.Visible = True
                FileName_Label.Text = "ファイル名"

                TableName_Label.Visible = True
                TableName_Label.Text = "テーブル名"

                Label_dbPasswd.Visible = True

                Database_Label.Visible = False
                OpenFileDialog_DBOpenButtonButton.Visible = True

                defFileName.Visible = True
                defFileName.Enabled = True

                defServerName.Visible = False
                defServerName.Enabled = False

                defDatabaseName.Visible = False
                defDatabaseName.Enabled = False

                dbPasswd.Visible = True
                dbPasswd.Enabled = True
                dbPasswd.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Window)

                Label_dbPasswd.Visible = True

                dbUserID.Visible = False
                dbUserID.Enabled = False
                dbUserID.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Control)

                '20200309
                Label_dbUserID.Visible = False

                If ReceiveMode.Text = "2" Then
                    subTableFlag.Enabled = True
                Else
                    subTableFlag.Enabled = False
                End If

            Case "Excel2000-2003(*.xl*)" 'Excel2003

                ' Excel branch: no password or user inputs, and the second row is captioned
                ' worksheet name instead of table name. subTableFlag.Enabled is not set here.
                dbFileType.Text = "10"

                FileName_Label.Location = New Point(11, 53)
                defFileName.Location = New Point(106, 50)

                OpenFileDialog_DBOpenButtonButton.Location = New Point(486, 50)

                TableName_Label.Location = New Point(11, 108)
                defTableName.Location = New Point(106, 105)

                Label_ExcelFileName.Location = New Point(11, 140)
                ExcelFileName.Location = New Point(106, 137)
                OpenFileDialog_CsvOpenButtonButton.Location = New Point(441, 137)
                subCsvEdit.Location = New Point(487, 137)

                defFileName.Visible = True
                defFileName.Enabled = True

                FileName_Label.Visible = True
                FileName_Label.Text = "ファイル名"

                TableName_Label.Visible = True
                ' For Excel, defTableName holds a worksheet name rather than a table name.
                TableName_Label.Text = "ワークシート名"

                Database_Label.Visible = False
                Label_dbPasswd.Visible = False
                OpenFileDialog_DBOpenButtonButton.Visible = True

                defServerName.Visible = False
                defServerName.Enabled = False

                defDatabaseName.Visible = False
                defDatabaseName.Enabled = False

                dbPasswd.Visible = False
                dbPasswd.Enabled = False
                ' Hidden inputs are also disabled and greyed, so they match their appearance if
                ' another branch later shows them.
                dbPasswd.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Control)

                Label_dbPasswd.Visible = False

                dbUserID.Visible = False
                dbUserID.Enabled = False
                dbUserID.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Control)

                '20200309
                Label_dbUserID.Visible = False

            Case "Excel2007-2013(*.xls*)" 'Excel2007

                ' Same layout as the Excel 2000-2003 branch; only the stored code is 11.
                dbFileType.Text = "11"

                FileName_Label.Location = New Point(11, 53)
                defFileName.Location = New Point(106, 50)

                OpenFileDialog_DBOpenButtonButton.Location = New Point(486, 50)

                TableName_Label.Location = New Point(11, 108)
                defTableName.Location = New Point(106, 105)

                Label_ExcelFileName.Location = New Point(11, 140)
                ExcelFileName.Location = New Point(106, 137)
                OpenFileDialog_CsvOpenButtonButton.Location = New Point(441, 137)
                subCsvEdit.Location = New Point(487, 137)

                defFileName.Visible = True
                defFileName.Enabled = True

                FileName_Label.Visible = True
                FileName_Label.Text = "ファイル名"

                TableName_Label.Visible = True
                TableName_Label.Text = "ワークシート名"

                Database_Label.Visible = False
                Label_dbPasswd.Visible = False
                OpenFileDialog_DBOpenButtonButton.Visible = True

                defServerName.Visible = False
                defServerName.Enabled = False

                defDatabaseName.Visible = False
                defDatabaseName.Enabled = False

                dbPasswd.Visible = False
                dbPasswd.Enabled = False
                dbPasswd.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Control)

                Label_dbPasswd.Visible = False

                dbUserID.Visible = False
                dbUserID.Enabled = False
                dbUserID.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Control)

                '20200309
                Label_dbUserID.Visible = False

            Case "SQL Server(NT認証)"

                ' SQL Server with NT authentication: server and database share the first row, and
                ' the table row moves up to y 82 because there is no file browse row. The
                ' Excel/CSV row follows at 114, again 32 px apart.
                dbFileType.Text = "20"

                FileName_Label.Location = New Point(11, 53)
                ' defServerName takes the spot that defFileName uses in file layouts, and
                ' defFileName is hidden below, so the two never overlap on screen.
                defServerName.Location = New Point(106, 50)

                ' The database name sits to the right on the same row, with its label at x 242 and
                ' the box at 337.
                Database_Label.Location = New Point(242, 53)
                defDatabaseName.Location = New Point(337, 50)

                TableName_Label.Location = New Point(11, 85)
                defTableName.Location = New Point(106, 82)

                ' The password is positioned but then hidden and disabled, because this branch
                ' shows no user or password inputs.
                Label_dbPasswd.Location = New Point(290, 85)
                dbPasswd.Location = New Point(362, 82)

                Label_ExcelFileName.Location = New Point(11, 117)
                ExcelFileName.Location = New Point(106, 114)
                OpenFileDialog_CsvOpenButtonButton.Location = New Point(441, 114)
                subCsvEdit.Location = New Point(487, 114)

                FileName_Label.Visible = True
                FileName_Label.Text = "サーバー名"

                TableName_Label.Visible = True
                TableName_Label.Text = "テーブル名"
                Label_dbPasswd.Visible = False

                Database_Label.Visible = True
                OpenFileDialog_DBOpenButtonButton.Visible = False

                defFileName.Visible = False
                defFileName.Enabled = False

                defServerName.Visible = True
                defServerName.Enabled = True

                defDatabaseName.Visible = True
                defDatabaseName.Enabled = True

                dbPasswd.Visible = False
                dbPasswd.Enabled = False
                dbPasswd.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Control)

                Label_dbPasswd.Visible = False

                dbUserID.Visible = False
                dbUserID.Enabled = False
                dbUserID.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Control)

                '20200309
                Label_dbUserID.Visible = False

                If ReceiveMode.Text = "2" Then
                    subTableFlag.Enabled = True
                Else
                    subTableFlag.Enabled = False
                End If

            Case "SQL Server(SQL Server認証)" 'SQLserverUser

                ' SQL Server authentication adds a user/password row, pushing the rows down by 32
                ' px each: server at 50, user and password at 82/85, table at 114 and Excel/CSV at
                ' 146.
                dbFileType.Text = "21"

                FileName_Label.Location = New Point(11, 53)
                defServerName.Location = New Point(106, 50)

                Database_Label.Location = New Point(242, 53)
                defDatabaseName.Location = New Point(337, 50)

                Label_dbPasswd.Location = New Point(290, 85)
                dbPasswd.Location = New Point(362, 82)

                ' The user ID label starts at x 35 and the box at 106, sharing the row with the
                ' password at x 290/362.
                Label_dbUserID.Location = New Point(35, 85)
                dbUserID.Location = New Point(106, 85)

                TableName_Label.Location = New Point(11, 117)
                defTableName.Location = New Point(106, 114)

                Label_ExcelFileName.Location = New Point(11, 149)
                ExcelFileName.Location = New Point(106, 146)
                OpenFileDialog_CsvOpenButtonButton.Location = New Point(441, 146)
                subCsvEdit.Location = New Point(487, 146)

                TableName_Label.Visible = True
                TableName_Label.Text = "テーブル名"

                OpenFileDialog_DBOpenButtonButton.Visible = False

                defFileName.Visible = False
                defFileName.Enabled = False

                ' The first-row caption again reads server name, and defServerName is the input it
                ' labels.
                FileName_Label.Visible = True
                FileName_Label.Text = "サーバー名"

                defServerName.Visible = True
                defServerName.Enabled = True

                Database_Label.Visible = True

                defDatabaseName.Visible = True
                defDatabaseName.Enabled = True

                dbPasswd.Visible = True
                dbPasswd.Enabled = True
                dbPasswd.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Window)

                Label_dbPasswd.Visible = True

                dbUserID.Visible = True
                dbUserID.Enabled = True
                dbUserID.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Window)

                '20200309
                Label_dbUserID.Visible = True

                If ReceiveMode.Text = "2" Then
                    subTableFlag.Enabled = True
                Else
                    subTableFlag.Enabled = False
                End If

                '★追加  2004/11/04
            Case "Oracle"

                ' Oracle branch: uses the same four-row geometry as SQL Server authentication,
                ' with the first row captioned server alias. The database-name controls are placed
                ' but hidden, so only alias, user, password, table and Excel/CSV inputs show.
                dbFileType.Text = "30"

                FileName_Label.Location = New Point(11, 53)
                defServerName.Location = New Point(106, 50)

                ' These positions have no visible effect here, because Database_Label and
                ' defDatabaseName are hidden further down this branch.
                Database_Label.Location = New Point(242, 53)
                defDatabaseName.Location = New Point(337, 50)


                Label_dbPasswd.Location = New Point(290, 85)
                dbPasswd.Location = New Point(362, 82)

                Label_dbUserID.Location = New Point(35, 85)
                dbUserID.Location = New Point(106, 85)

                TableName_Label.Location = New Point(11, 117)
                defTableName.Location = New Point(106, 114)

                Label_ExcelFileName.Location = New Point(11, 149)
                ExcelFileName.Location = New Point(106, 146)
                OpenFileDialog_CsvOpenButtonButton.Location = New Point(441, 146)
                subCsvEdit.Location = New Point(487, 146)

                OpenFileDialog_DBOpenButtonButton.Visible = False

                defFileName.Visible = False
                defFileName.Enabled = False

                FileName_Label.Visible = True
                ' For Oracle, defServerName holds the server alias that this caption names.
                FileName_Label.Text = "サーバー別名"

                defServerName.Visible = True
                defServerName.Enabled = True

                dbPasswd.Visible = True
                dbPasswd.Enabled = True
                dbPasswd.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Window)

                Label_dbPasswd.Visible = True

                dbUserID.Visible = True
                dbUserID.Enabled = True
                dbUserID.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Window)

                '20200309
                Label_dbUserID.Visible = True

                ' Hiding the database name after placing it means the 242/337 slot on the first
                ' row stays empty for this type.
                defDatabaseName.Visible = False
                defDatabaseName.Enabled = False

                Database_Label.Visible = False
                FileName_Label.Visible = True

                TableName_Label.Text = "テーブル名"

                If ReceiveMode.Text = "2" Then
                    subTableFlag.Enabled = True
                Else
                    subTableFlag.Enabled = False
                End If


                '★追加　2006/06/19
            Case "MySQL(ODBCデータソース)"

                ' MySQL through an ODBC data source: the layout is the same as Oracle, but the
                ' first row is captioned data source name, so defServerName holds the data source
                ' name and no database-name input is shown.
                dbFileType.Text = "40"

                FileName_Label.Location = New Point(11, 53)
                defServerName.Location = New Point(106, 50)

                Database_Label.Location = New Point(242, 53)
                defDatabaseName.Location = New Point(337, 50)

                Label_dbPasswd.Location = New Point(290, 85)
                dbPasswd.Location = New Point(362, 82)

                Label_dbUserID.Location = New Point(35, 85)
                dbUserID.Location = New Point(106, 85)

                TableName_Label.Location = New Point(11, 117)
                defTableName.Location = New Point(106, 114)

                Label_ExcelFileName.Location = New Point(11, 149)
                ExcelFileName.Location = New Point(106, 146)
                OpenFileDialog_CsvOpenButtonButton.Location = New Point(441, 146)
                subCsvEdit.Location = New Point(487, 146)

                OpenFileDialog_DBOpenButtonButton.Visible = False

                defFileName.Visible = False
                defFileName.Enabled = False

                FileName_Label.Visible = True
                ' The same caption is used for PostgreSQL, since both go through an ODBC data
                ' source name entered in defServerName.
                FileName_Label.Text = "データソース名"

                defServerName.Visible = True
                defServerName.Enabled = True

                dbPasswd.Visible = True
                dbPasswd.Enabled = True
                dbPasswd.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Window)

                Label_dbPasswd.Visible = True

                dbUserID.Visible = True
                dbUserID.Enabled = True
                dbUserID.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Window)

                '20200309
                Label_dbUserID.Visible = True

                defDatabaseName.Visible = False
                defDatabaseName.Enabled = False

                Database_Label.Visible = False
                FileName_Label.Visible = True

                TableName_Label.Text = "テーブル名"

                If ReceiveMode.Text = "2" Then
                    subTableFlag.Enabled = True
                Else
                    subTableFlag.Enabled = False
                End If

            Case "PostgreSQL(ODBCデータソース)" 'PostgreSQL  '★追加　2010/06/25

                ' PostgreSQL through ODBC repeats the MySQL layout exactly and differs only in
                ' storing code 50.
                dbFileType.Text = "50"

                FileName_Label.Location = New Point(11, 53)
                defServerName.Location = New Point(106, 50)

                Database_Label.Location = New Point(242, 53)
                defDatabaseName.Location = New Point(337, 50)

                Label_dbPasswd.Location = New Point(290, 85)
                dbPasswd.Location = New Point(362, 82)

                Label_dbUserID.Location = New Point(35, 85)
                dbUserID.Location = New Point(106, 85)

                TableName_Label.Location = New Point(11, 117)
                defTableName.Location = New Point(106, 114)

                Label_ExcelFileName.Location = New Point(11, 149)
                ExcelFileName.Location = New Point(106, 146)
                OpenFileDialog_CsvOpenButtonButton.Location = New Point(441, 146)
                subCsvEdit.Location = New Point(487, 146)

                OpenFileDialog_DBOpenButtonButton.Visible = False

                defFileName.Visible = False
                defFileName.Enabled = False

                FileName_Label.Visible = True
                FileName_Label.Text = "データソース名"

                defServerName.Visible = True
                defServerName.Enabled = True

                dbPasswd.Visible = True
                dbPasswd.Enabled = True
                dbPasswd.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Window)

                Label_dbPasswd.Visible = True

                dbUserID.Visible = True
                dbUserID.Enabled = True
                dbUserID.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Window)

                '20200309
                Label_dbUserID.Visible = True

                defDatabaseName.Visible = False
                defDatabaseName.Enabled = False

                Database_Label.Visible = False
                FileName_Label.Visible = True

                ' The table caption is reset explicitly because the Excel branches change it to
                ' worksheet name.
                TableName_Label.Text = "テーブル名"

                If ReceiveMode.Text = "2" Then
                    subTableFlag.Enabled = True
                Else
                    subTableFlag.Enabled = False
                End If

        End Select

    End Sub

    ''' <summary>
    ''' Asks whether to also clear the settings tied to the data file. On No nothing changes. On Yes
    ''' it blanks the server, file and table names, the message, collate and mark fields, and both
    ''' sub-table groups, then disables and greys the dependent sub-table inputs. defDatabaseName,
    ''' dbUserID and dbPasswd are left as they are.
    ''' </summary>
    Private Sub dbTypeChangeClear()

        ' The dialog title is _AssemblyName; only an explicit Yes clears anything, and closing the
        ' dialog any other way counts as No.
        If MessageBox.Show("データファイルに関係する設定項目もクリアしますか？", _AssemblyName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then

            ' defServerName and defFileName are both cleared, so the first-row value is blank
            ' whichever of the two the current layout shows.
            defServerName.Text = ""

            defFileName.Text = ""
            defTableName.Text = ""
            ' These three fields are cleared with the data-source names, so the form does not keep
            ' settings that were entered for the previous source.
            MessageFld.Text = ""
            CollateFld.Text = ""
            MarkFld.Text = ""

            ' First sub-table group: checkbox unchecked, with its file, table and both link names
            ' blanked.
            subExcelFileName.Text = ""
            subTableFlag.CheckState = System.Windows.Forms.CheckState.Unchecked
            subTableName.Text = ""
            subLinkName.Text = ""
            mainLinkName.Text = ""

            ' Second sub-table group, cleared the same way as the first.
            subTableFlag2.CheckState = System.Windows.Forms.CheckState.Unchecked
            subExcelFileName2.Text = ""
            subTableName2.Text = ""
            subTable2LinkName.Text = ""
            subTable1LinkName.Text = ""

            '20200210
            If CDbl(dbFileType.Text) = 10 Or CDbl(dbFileType.Text) = 11 Then
                ' This reads dbFileType as it stands when called, so the outcome depends on
                ' whether setRegistForm has already stored the new type's code. CDbl needs numeric
                ' text, which setRegistForm always writes. For codes 10 and 11 (the Excel types),
                ' subTableFlag is also disabled, because the Excel branches of setRegistForm never
                ' set its Enabled state.
                subTableFlag.CheckState = System.Windows.Forms.CheckState.Unchecked
                subTableFlag.Enabled = False
            End If



            ' With both checkboxes now unchecked, the inputs that depend on them are disabled and
            ' greyed regardless of the type.
            subExcelFileName.Enabled = False
            subExcelFileName.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Control)
            subTableName.Enabled = False
            subTableName.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Control)
            subLinkName.Enabled = False
            subLinkName.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Control)
            mainLinkName.Enabled = False
            mainLinkName.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Control)

            ' The first sub-table's CSV edit button is disabled along with its inputs.
            subCsv1Edit.Enabled = False

            ' Unlike subTableFlag, which stays enabled for non-Excel types, the second checkbox is
            ' always disabled here, so the second group cannot be used until something re-enables
            ' it.
            subTableFlag2.CheckState = System.Windows.Forms.CheckState.Unchecked
            subTableFlag2.Enabled = False
            subExcelFileName2.Enabled = False
            subExcelFileName2.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Control)
            subTableName2.Enabled = False
            subTableName2.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Control)
            subTable2LinkName.Enabled = False
            subTable2LinkName.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Control)
            subTable1LinkName.Enabled = False
            subTable1LinkName.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Control)

            ' The second group's browse and edit buttons are disabled too, so nothing in that
            ' group can be used after a clear.
            OpenFileDialog_SubCsv2OpenButtonButton2.Enabled = False
            subCsv2Edit.Enabled = False

        End If

    End Sub
    ''' <summary>
    ''' Option3 through Option5 act as a radio group whose choice is recorded in subMode as "1", "0"
    ''' or "2". CheckedChanged fires both for the button being cleared and for the one being set, so
    ''' the Checked test lets only the newly selected button write its code.
    ''' </summary>
    Private Sub Option3_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Option3.CheckedChanged
        ' Checked is read late-bound from the Object sender, so this works only for a sender that
        ' has a Checked property.
        If eventSender.Checked Then
            subMode.Text = "1"
        End If
    End Sub

    ''' <summary>
    ''' Option4 selects code "0".
    ''' </summary>
    Private Sub Option4_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Option4.CheckedChanged
        If eventSender.Checked Then
            subMode.Text = "0"
        End If
    End Sub
    ''' <summary>
    ''' Option5 selects code "2".
    ''' </summary>
    Private Sub Option5_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Option5.CheckedChanged
        If eventSender.Checked Then
            subMode.Text = "2"
        End If
    End Sub
End Class
