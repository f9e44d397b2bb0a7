' Event handlers for the form's sub-table settings and for several code fields that mirror radio
' buttons or display text. dbFileType.Text picks both the database provider and the way table and
' column names are fetched. The drop-down handlers fill the table-name and link-column lists from
' the live database when they open. The check boxes enable sub table 1 first and sub table 2 only
' after it. The edit buttons store ExcelFileFlag.Text and csvDefFileName before opening FGrid
' modally.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System

Partial Friend Class FRegist
	Inherits System.Windows.Forms.Form

#Region "Windows フォーム デザイナによって生成されたコード "
#End Region

	''' <summary>
	''' Checks that sub table 1 has a table name and a definition file name, in that order. It then
	''' sets ExcelFileFlag to 2 and csvDefFileName, and only after that shows FGrid modally, so both
	''' values are in place when FGrid opens.
	''' </summary>
	Private Sub subCsv1Edit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles subCsv1Edit.Click
		'サブテーブル１選択されていなければ中止
		If Len(subTableName.Text) = 0 Then
			MessageBox.Show("先にサブテーブル(1) のテーブル名を選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
			Exit Sub
		End If
		
		'開くファイル選択されていなければ中止
		If VB.Len(Trim(subExcelFileName.Text)) = 0 Then
			MessageBox.Show("定義ファイル名を入力してください", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
			' The box is enabled before Focus because a disabled control cannot take focus.
			subExcelFileName.Enabled = True
			subExcelFileName.Focus()
			Exit Sub
		End If
		
		' The value 2 marks sub table 1; the sub table 2 handler uses 3. With Option Strict Off
		' the number is stored in the Text property as the string "2".
		ExcelFileFlag.Text = 2
		'ダイアログからファイル名取得
		csvDefFileName = Trim(subExcelFileName.Text) 
		
		FGrid.ShowDialog()
	End Sub
	
	''' <summary>
	''' Same flow as the sub table 1 button, but it checks subTableName2 and subExcelFileName2 and
	''' sets ExcelFileFlag to 3.
	''' </summary>
	Private Sub subCsv2Edit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles subCsv2Edit.Click
		'サブテーブル２選択されていなければ中止
		If Len(subTableName2.Text) = 0 Then
			MessageBox.Show("先にサブテーブル(2) のテーブル名を選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
			Exit Sub
		End If
		
		'開くファイル選択されていなければ中止
		If VB.Len(Trim(subExcelFileName2.Text)) = 0 Then
			MessageBox.Show("定義ファイル名を入力してください", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
			subExcelFileName2.Focus()
			Exit Sub
		End If
		
		ExcelFileFlag.Text = 3
		'ダイアログからファイル名取得
		csvDefFileName = Trim(subExcelFileName2.Text) 
		
		FGrid.ShowDialog()
	End Sub
	
	''' <summary>
	''' Fills subLinkName with the column names of the table named in defTableName. It builds a
	''' connection from setDefConnectionString, runs SELECT * and reads only the field names from
	''' the reader's schema; no rows are read. Any failure is shown in a message box.
	''' </summary>
	Private Sub subLinkName_DropDown(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles subLinkName.DropDown
		Dim cn As System.Data.Common.DbConnection = Nothing
		Dim cm As System.Data.Common.DbCommand
		Dim dr As System.Data.Common.DbDataReader
		Dim defConnectionString As String
		Dim sqlCmd As String
		Dim i As Short
		Dim strValue As String
		
		defConnectionString = setDefConnectionString()
		
		' Types "40" and "50" use ODBC classes and every other type uses OLE DB. For example "40"
		' gives an OdbcConnection and "20" gives an OleDbConnection. Both are held through the
		' common DbConnection and DbCommand types, so the code that follows is the same for both.
		If dbFileType.Text = "40" Or dbFileType.Text = "50" Then
			'ODBC関連オブジェクト作成
			cn = New System.Data.Odbc.OdbcConnection(defConnectionString)
			cm = New System.Data.Odbc.OdbcCommand
		Else
			'OLE DB オブジェクト作成
			cn = New System.Data.OleDb.OleDbConnection(defConnectionString)
			cm = New System.Data.OleDb.OleDbCommand
		End If
		
		Try
			'コマンド オブジェクトの設定
			cm.Connection = cn
			
			'接続を開く
			cn.Open()
			
			'テーブル読み込み処理
			If dbFileType.Text = "10" Or dbFileType.Text = "11" Then
				' For Excel types the sheet name is wrapped as a bracketed sheet reference, so
				' "Sheet1" becomes "[Sheet1$]".
				sqlCmd = "SELECT * FROM [" & defTableName.Text & "$]"
			Else
				sqlCmd = "SELECT * FROM " & defTableName.Text
			End If
			cm.CommandText = sqlCmd
			dr = cm.ExecuteReader()
			
			strValue = ""
			' The list is cleared before filling so that opening the drop-down again does not add
			' the names twice. If an exception occurs before this line, the previous items stay.
			subLinkName.Items.Clear()
			'取得レコードの表示
			For i = 0 To dr.FieldCount - 1
				strValue = dr.GetName(i)
				subLinkName.Items.Add((strValue))
			Next 
			'リーダーを閉じる
			dr.Close()
			cn.Close()
		Catch ex As System.Exception
			'例外が発生した時の処理
			MessageBox.Show(ex.Message, _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
		Finally
			' This block runs after both success and failure, so a connection opened before an
			' exception is still closed.
			If Not cn Is Nothing Then
				'接続を閉じる（Nothingでない場合のみ処理）
				cn.Close()
			End If
		End Try
	End Sub
	
	''' <summary>
	''' Maps subMode text to one of three radio buttons: "1" selects Option3, "0" selects Option4
	''' and "2" selects Option5. Any other text leaves the buttons as they are. If an exception is
	''' caught, the mode is reset to "1" with Option3 selected, and that assignment raises this
	''' handler again with "1".
	''' </summary>
	Private Sub subMode_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles subMode.TextChanged
		Try
			If subMode.Text = "1" Then
				Option3.Checked = True
				Option4.Checked = False
				Option5.Checked = False
				Exit Sub
			End If
			If subMode.Text = "0" Then
				Option3.Checked = False
				Option4.Checked = True
				Option5.Checked = False
				Exit Sub
			End If
			If subMode.Text = "2" Then
				Option3.Checked = False
				Option4.Checked = False
				Option5.Checked = True
				Exit Sub
			End If
		Catch ex As System.Exception
			subMode.Text = "1"
			Option3.Checked = True
			Option4.Checked = False
			Option5.Checked = False
		End Try
	End Sub
	
	''' <summary>
	''' Same steps as the subLinkName drop-down, but the columns come from the table named in
	''' subTableName2 and fill subTable1LinkName.
	''' </summary>
	Private Sub subTable1LinkName_DropDown(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles subTable1LinkName.DropDown
		Dim cn As System.Data.Common.DbConnection = Nothing
		Dim cm As System.Data.Common.DbCommand
		Dim dr As System.Data.Common.DbDataReader
		Dim defConnectionString As String
		Dim sqlCmd As String
		Dim i As Short
		Dim strValue As String
		
		defConnectionString = setDefConnectionString()

		If dbFileType.Text = "40" Or dbFileType.Text = "50" Then
			'ODBC関連オブジェクト作成
			cn = New System.Data.Odbc.OdbcConnection(defConnectionString)
			cm = New System.Data.Odbc.OdbcCommand
		Else
			'OLE DB オブジェクト作成
			cn = New System.Data.OleDb.OleDbConnection(defConnectionString)
			cm = New System.Data.OleDb.OleDbCommand
		End If
		
		Try
			'コマンド オブジェクトの設定
			cm.Connection = cn
			
			'接続を開く
			cn.Open()
			
			'テーブル読み込み処理
			If dbFileType.Text = "10" Or dbFileType.Text = "11" Then
				' Excel example: subTableName2 "Data" gives SELECT * FROM [Data$].
				sqlCmd = "SELECT * FROM [" & subTableName2.Text & "$]"
			Else
				sqlCmd = "SELECT * FROM " & subTableName2.Text
			End If
			cm.CommandText = sqlCmd
			dr = cm.ExecuteReader()
			
			strValue = ""
			subTable1LinkName.Items.Clear()
			'取得レコードの表示
			For i = 0 To dr.FieldCount - 1
				strValue = dr.GetName(i)
				subTable1LinkName.Items.Add((strValue))
			Next 
			'リーダーを閉じる
			dr.Close()
			cn.Close()
		Catch ex As System.Exception
			'例外が発生した時の処理
			MessageBox.Show(ex.Message, _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
		Finally
			If Not cn Is Nothing Then
				'接続を閉じる（Nothingでない場合のみ処理）
				cn.Close()
			End If
		End Try
	End Sub
	
	''' <summary>
	''' Same steps again, with the columns taken from the table named in subTableName and filled
	''' into subTable2LinkName.
	''' </summary>
	Private Sub subTable2LinkName_DropDown(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles subTable2LinkName.DropDown
		Dim cn As System.Data.Common.DbConnection = Nothing
		Dim cm As System.Data.Common.DbCommand
		Dim dr As System.Data.Common.DbDataReader
		Dim defConnectionString As String
		Dim sqlCmd As String
		Dim i As Short
		Dim strValue As String
		
		defConnectionString = setDefConnectionString()

		If dbFileType.Text = "40" Or dbFileType.Text = "50" Then
			'ODBC関連オブジェクト作成
			cn = New System.Data.Odbc.OdbcConnection(defConnectionString)
			cm = New System.Data.Odbc.OdbcCommand
		Else
			'OLE DB オブジェクト作成
			cn = New System.Data.OleDb.OleDbConnection(defConnectionString)
			cm = New System.Data.OleDb.OleDbCommand
		End If
		
		Try
			'コマンド オブジェクトの設定
			cm.Connection = cn
			
			'接続を開く
			cn.Open()
			
			'テーブル読み込み処理
			If dbFileType.Text = "10" Or dbFileType.Text = "11" Then
				sqlCmd = "SELECT * FROM [" & subTableName.Text & "$]"
			Else
				sqlCmd = "SELECT * FROM " & subTableName.Text
			End If
			cm.CommandText = sqlCmd
			dr = cm.ExecuteReader()
			
			strValue = ""
			subTable2LinkName.Items.Clear()
			'取得レコードの表示
			For i = 0 To dr.FieldCount - 1
				strValue = dr.GetName(i)
				subTable2LinkName.Items.Add((strValue))
			Next 
			'リーダーを閉じる
			dr.Close()
			cn.Close()
		Catch ex As System.Exception
			'例外が発生した時の処理
			MessageBox.Show(ex.Message, _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
		Finally
			If Not cn Is Nothing Then
				'接続を閉じる（Nothingでない場合のみ処理）
				cn.Close()
			End If
		End Try
	End Sub
	
	''' <summary>
	''' Checking the box enables the sub table 1 controls and lets subTableFlag2 be used. Unchecking
	''' disables them, forces subTableFlag2 off and also disables every sub table 2 control, so sub
	''' table 2 can never stay active without sub table 1.
	''' </summary>
	Private Sub subTableFlag_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles subTableFlag.CheckStateChanged
		With Me
			'参照するテーブルの選択-有

			If subTableFlag.CheckState = System.Windows.Forms.CheckState.Checked Then
				.subExcelFileName.Enabled = True
				' The enabled branch applies the colour value &H80000005 and the disabled branch
				' applies &H8000000F. FromOle turns each value into a Color.
				.subExcelFileName.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
				.subTableName.Enabled = True
				.subTableName.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
				.subLinkName.Enabled = True
				.subLinkName.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
				.mainLinkName.Enabled = True
				.mainLinkName.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
				
				.OpenFileDialog_SubCsv1OpenButtonButton1.Enabled = True
				.subCsv1Edit.Enabled = True
				
				.subTableFlag2.Enabled = True
				
			Else
				.subExcelFileName.Enabled = False
				.subExcelFileName.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
				.subTableName.Enabled = False
				.subTableName.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
				.subLinkName.Enabled = False
				.subLinkName.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
				.mainLinkName.Enabled = False
				.mainLinkName.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
				
				.OpenFileDialog_SubCsv1OpenButtonButton1.Enabled = False
				.subCsv1Edit.Enabled = False
				
				' Changing the state from Checked raises subTableFlag2's own handler. The explicit
				' disabling below still covers the case where it was already unchecked, when no
				' event fires.
				.subTableFlag2.CheckState = System.Windows.Forms.CheckState.Unchecked
				.subTableFlag2.Enabled = False
				
				'---2008/02/06　サプテーブル２のクリア
				.subExcelFileName2.Enabled = False
				.subExcelFileName2.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
				.subTableName2.Enabled = False
				.subTableName2.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
				.subTable2LinkName.Enabled = False
				.subTable2LinkName.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
				.subTable1LinkName.Enabled = False
				.subTable1LinkName.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
				
				.OpenFileDialog_SubCsv2OpenButtonButton2.Enabled = False
				.subCsv2Edit.Enabled = False
				
			End If
		End With
	End Sub
	
	''' <summary>
	''' Enables or disables the four sub table 2 input controls plus its file button and edit button
	''' together, with the same colour pair as sub table 1.
	''' </summary>
	Private Sub subTableFlag2_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles subTableFlag2.CheckStateChanged
		With Me
			'参照するテーブルの選択-有
			
			If subTableFlag2.CheckState = System.Windows.Forms.CheckState.Checked Then
				.subExcelFileName2.Enabled = True
				.subExcelFileName2.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
				.subTableName2.Enabled = True
				.subTableName2.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
				.subTable2LinkName.Enabled = True
				.subTable2LinkName.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
				.subTable1LinkName.Enabled = True
				.subTable1LinkName.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
				
				.OpenFileDialog_SubCsv2OpenButtonButton2.Enabled = True
				.subCsv2Edit.Enabled = True
			Else
				.subExcelFileName2.Enabled = False
				.subExcelFileName2.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
				.subTableName2.Enabled = False
				.subTableName2.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
				.subTable2LinkName.Enabled = False
				.subTable2LinkName.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
				.subTable1LinkName.Enabled = False
				.subTable1LinkName.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
				
				.OpenFileDialog_SubCsv2OpenButtonButton2.Enabled = False
				.subCsv2Edit.Enabled = False
			End If
		End With
	End Sub
	
	''' <summary>
	''' Fills subTableName by provider type. The file-based types "0", "1", "10" and "11" need
	''' defFileName, and the server-based types "20" to "50" need defServerName. If the required
	''' field is blank, an error is shown and nothing is fetched. Codes not listed do nothing.
	''' </summary>
	Private Sub subTableName_DropDown(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles subTableName.DropDown
		Select Case dbFileType.Text
			Case "0", "1" 'MS-Access
				If Len(Trim(defFileName.Text)) > 0 Then
					getTableName(subTableName)
				Else
					MessageBox.Show("データファイル名を先に選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
				End If
			Case "10", "11" 'Excel
				If Len(Trim(defFileName.Text)) > 0 Then
					getTableNameEXL(subTableName)
				Else
					MessageBox.Show("データファイル名を先に選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
				End If
				
			Case "20", "21" 'MS-SQL Server
				If Len(Trim(defServerName.Text)) > 0 Then
					' Access and SQL Server share the same helper; only the precondition field
					' differs.
					getTableName(subTableName)
				Else
					MessageBox.Show("サーバー名を先に選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
				End If
				
			Case "30" 'Oracle
				If Len(Trim(defServerName.Text)) > 0 Then
					getTableNameORA(subTableName)
				Else
					MessageBox.Show("サーバー名を先に選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
				End If
				
			Case "40" 'MySQL
				If Len(Trim(defServerName.Text)) > 0 Then
					getTableNameMySQL(subTableName)
				Else
					MessageBox.Show("サーバー名を先に選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
				End If
				
			Case "50"
				If Len(Trim(defServerName.Text)) > 0 Then
					getTableNamePostgre(subTableName)
				Else
					MessageBox.Show("サーバー名を先に選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
				End If
				
		End Select
	End Sub
	
	''' <summary>
	''' Same dispatch as subTableName_DropDown, but it passes subTableName2 as the combo box to
	''' fill.
	''' </summary>
	Private Sub subTableName2_DropDown(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles subTableName2.DropDown
		Select Case dbFileType.Text
			Case "0", "1" 'MS-Access
				If Len(Trim(defFileName.Text)) > 0 Then
					getTableName(subTableName2)
				Else
					MessageBox.Show("データファイル名を先に選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
				End If
			Case "10", "11" 'Excel
				If Len(Trim(defFileName.Text)) > 0 Then
					getTableNameEXL(subTableName2)
				Else
					MessageBox.Show("データファイル名を先に選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
				End If
			Case "20", "21" 'MS-SQL Server
				If Len(Trim(defServerName.Text)) > 0 Then
					getTableName(subTableName2)
				Else
					MessageBox.Show("サーバー名を先に選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
				End If
				
			Case "30" 'Oracle
				If Len(Trim(defServerName.Text)) > 0 Then
					getTableNameORA(subTableName2)
				Else
					MessageBox.Show("サーバー名を先に選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
				End If
				
			Case "40" 'MySQL
				If Len(Trim(defServerName.Text)) > 0 Then
					getTableNameMySQL(subTableName2)
				Else
					MessageBox.Show("サーバー名を先に選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
				End If
				
			Case "50"
				If Len(Trim(defServerName.Text)) > 0 Then
					getTableNamePostgre(subTableName2)
				Else
					MessageBox.Show("サーバー名を先に選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
				End If
				
		End Select
	End Sub
	
	''' <summary>
	''' Rebuilds CollateTypeList from CollateType. Empty text clears the list and stops. Otherwise
	''' three fixed entries are added and the one whose index matches the code is shown.
	''' </summary>
	Private Sub CollateType_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles CollateType.TextChanged
		'一旦初期化
		If CollateType.Text = "" Then
			CollateTypeList.Items.Clear()
			Exit Sub
		End If
		
		Try
			CollateTypeList.Items.Clear()
			CollateTypeList.Items.Add("本文の各行を照合しチェック")
			CollateTypeList.Items.Add("本文の2行目を照合し1行目の値に更新")
			CollateTypeList.Items.Add("ヘッダーのFrom(メールアドレス)と照合しチェック")
			
			' For example "1" shows the second entry. "7" gives blank text. Non-numeric text makes
			' Parse throw, and the empty Catch leaves the three entries with the text unchanged.
			If Integer.Parse(CollateType.Text) = 0 Then
				CollateTypeList.Text = CollateTypeList.Items(0).ToString
			ElseIf Integer.Parse(CollateType.Text) = 1 Then 
				CollateTypeList.Text = CollateTypeList.Items(1).ToString
			ElseIf Integer.Parse(CollateType.Text) = 2 Then 
				CollateTypeList.Text = CollateTypeList.Items(2).ToString
			Else
				CollateTypeList.Text = ""
			End If
			
		Catch ex As Exception
			
		End Try
		
	End Sub
	
	''' <summary>
	''' Shows the mark character for MarkType. Codes 1 to 5 are half-width marks, 11 to 15 are their
	''' full-width forms and 21 is a further bracket. Any other number leaves MarkList unchanged.
	''' </summary>
	Private Sub MarkType_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MarkType.TextChanged
		
		' For example "12" shows the full-width semicolon entry, and "13" shows the full-width
		' equals entry.
		If Integer.Parse(MarkType.Text) = 1 Then
			MarkList.Text = ": (半角ｺﾛﾝ)"
		ElseIf Integer.Parse(MarkType.Text) = 2 Then 
			MarkList.Text = "; (半角ｾﾐｺﾛﾝ)"
		ElseIf Integer.Parse(MarkType.Text) = 3 Then 
			MarkList.Text = "= (半角ｲｺｰﾙ)"
		ElseIf Integer.Parse(MarkType.Text) = 4 Then 
			MarkList.Text = "- (半角ﾊｲﾌﾝ)"
		ElseIf Integer.Parse(MarkType.Text) = 5 Then 
			MarkList.Text = "] (半角ｽｸｴｱﾌﾞﾗｹｯﾄ)"

			'全角
		ElseIf Integer.Parse(MarkType.Text) = 11 Then 
			MarkList.Text = "： (全角ｺﾛﾝ)"
		ElseIf Integer.Parse(MarkType.Text) = 12 Then 
			MarkList.Text = "； (全角ｾﾐｺﾛﾝ)"
		ElseIf Integer.Parse(MarkType.Text) = 13 Then 
			MarkList.Text = "＝ (全角ｲｺｰﾙ)"
		ElseIf Integer.Parse(MarkType.Text) = 14 Then 
			MarkList.Text = "－ (全角ﾊｲﾌﾝ)"
		ElseIf Integer.Parse(MarkType.Text) = 15 Then 
			MarkList.Text = "］ (全角ｽｸｴｱﾌﾞﾗｹｯﾄ)"
		ElseIf Integer.Parse(MarkType.Text) = 21 Then 
			MarkList.Text = "】 (ｽﾐﾂｷｶｯｺ)"
		End If
		
	End Sub
	
	''' <summary>
	''' Each RcvMode button writes its number into ReceiveMode only when it becomes checked. The
	''' CheckedChanged event from the button being unchecked is ignored, so it cannot overwrite the
	''' new value. eventSender.Checked is resolved late-bound because Option Strict is Off.
	''' </summary>
	Private Sub RcvMode1_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles RcvMode1.CheckedChanged
		If eventSender.Checked Then
			If RcvMode1.Checked = True Then
				ReceiveMode.Text = CStr(1)
			End If
		End If
	End Sub
	
	Private Sub RcvMode2_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles RcvMode2.CheckedChanged
		If eventSender.Checked Then
			
			If RcvMode2.Checked = True Then
				ReceiveMode.Text = CStr(2)
			End If
		End If
	End Sub
	
	Private Sub RcvMode3_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles RcvMode3.CheckedChanged
		If eventSender.Checked Then
			
			If RcvMode3.Checked = True Then
				ReceiveMode.Text = CStr(3)
			End If
		End If
	End Sub
	
	Private Sub RcvMode4_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles RcvMode4.CheckedChanged
		If eventSender.Checked Then
			
			If RcvMode4.Checked = True Then
				
				' The literal "4" gives the same text that CStr(4) would in the other three
				' handlers.
				ReceiveMode.Text = "4"
			End If
		End If
	End Sub
	
End Class
