' Keeps the registration form's controls in step with a numeric receive mode and fills its path
' boxes from file dialogs. ReceiveMode_TextChanged reads ReceiveMode.Text as a number and rebuilds
' the DatabaseType choices. It then checks the matching RcvMode radio button and sets the enabled
' state, colour, visibility and position of the list, field and sub-table inputs for that mode.
' The Click handlers each open an OpenFileDialog, copy the chosen path into one text box and
' dispose the dialog. The database-file picker also checks the extension against the kind named by
' dbFileType, and RcvMode4_Click fills the collate list that mode 4 enables.
Option Strict Off
Option Explicit On
Partial Friend Class FRegist
	Inherits System.Windows.Forms.Form
	
	
	''' <summary>
	''' Val turns the mode text into a number, so "2" and "2x" both pick mode 2, and " 1" picks mode
	''' 1. Blank, non-numeric or out-of-range text such as "" or "7" gives a value outside 1 to 4
	''' and falls to the final branch, which puts the form into the mode-1 control state.
	''' </summary>
	Private Sub ReceiveMode_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ReceiveMode.TextChanged
		' dbt carries DatabaseType's text across the Items.Clear and the re-adds, so the user's
		' choice is put back once the list is rebuilt.
		Dim dbt As String
		
		' Mode 1 enables only the mark list. The CSV, collate and both sub-table inputs are
		' disabled with the sub-table flags unchecked, and MessageFld stays visible but disabled.
		If Val(ReceiveMode.Text) = 1 Then 
			
			With Me
				dbt = DatabaseType.Text
				' Clearing before adding keeps the list from growing on each mode change. These
				' eight entries include Excel, and mode 4 adds a ninth.
				.DatabaseType.Items.Clear()
				.DatabaseType.Items.Add("Access2007-2013(*.accd*)")
				.DatabaseType.Items.Add("Access2000-2003(*.md*)")
				.DatabaseType.Items.Add("Excel2007-2013(*.xls*)")
				.DatabaseType.Items.Add("Excel2000-2003(*.xl*)")
				.DatabaseType.Items.Add("SQL Server(NT認証)")
				.DatabaseType.Items.Add("SQL Server(SQL Server認証)")
				.DatabaseType.Items.Add("Oracle")
				.DatabaseType.Items.Add("MySQL(ODBCデータソース)")
				DatabaseType.Text = dbt
				.RcvMode1.Checked = True
				' Writing "1" back normalises text such as "1.0" that Val also read as 1. When the
				' stored text differs, the write changes it, which for a standard text control
				' raises TextChanged again and re-runs this branch with "1".
				.ReceiveMode.Text = CStr(1)
				.MarkList.Enabled = True
				' Throughout this method, &H80000005 is paired with controls being enabled and
				' &H8000000F with controls being disabled, so each colour change goes with its
				' Enabled flag.
				.MarkList.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
				.Label_MarkList.Enabled = True
				.CollateTypeList.Enabled = False
				.CollateTypeList.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
				.RM2Option.Enabled = False
				.Label_RM2Option.Enabled = False
				.OpenFileDialog_CsvOpenButtonButton.Enabled = False
				.subCsvEdit.Enabled = False
				.Label_ExcelFileName.Enabled = False
				.ExcelFileName.Enabled = False
				.ExcelFileName.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
				.Frame1.Visible = False
				.Label_Fld1.Visible = False
				.Label_Fld2.Visible = False
				.MessageFld.Visible = True
				.MessageFld.Enabled = False
				.MessageFld.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
				' The field in use sits at x 216 and the hidden ones are parked at x 224. Mode 4
				' swaps this, placing CollateFld and MarkFld at 216 on two rows.
				.MessageFld.Location = New System.Drawing.Point(216, 16)
				.CollateFld.Visible = False
				.CollateFld.Location = New System.Drawing.Point(224, 16)
				.MarkFld.Visible = False
				.MarkFld.Location = New System.Drawing.Point(224, 16)
				' Unchecking the flags before disabling them keeps an earlier sub-table choice
				' from carrying into a mode with no sub-tables. Mode 2 reads these flags to decide
				' what to enable.
				.subTableFlag.CheckState = System.Windows.Forms.CheckState.Unchecked
				.subTableFlag.Enabled = False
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
				.subTableFlag2.CheckState = System.Windows.Forms.CheckState.Unchecked
				.subTableFlag2.Enabled = False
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
			End With
		ElseIf Val(ReceiveMode.Text) = 2 Then 
			
			' Mode 2 enables the CSV path box and the RM2 option and hides Frame1. Unlike the
			' other modes, it keeps the sub-table flags as they are and derives the sub-table
			' inputs from them.
			With Me
				dbt = DatabaseType.Text
				.DatabaseType.Items.Clear()
				.DatabaseType.Items.Add("Access2007-2013(*.accd*)")
				.DatabaseType.Items.Add("Access2000-2003(*.md*)")
				.DatabaseType.Items.Add("Excel2007-2013(*.xls*)")
				.DatabaseType.Items.Add("Excel2000-2003(*.xl*)")
				.DatabaseType.Items.Add("SQL Server(NT認証)")
				.DatabaseType.Items.Add("SQL Server(SQL Server認証)")
				.DatabaseType.Items.Add("Oracle")
				.DatabaseType.Items.Add("MySQL(ODBCデータソース)")
				DatabaseType.Text = dbt
				.RcvMode2.Checked = True
				.ReceiveMode.Text = CStr(2)
				.MarkList.Enabled = False
				.MarkList.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
				.Label_MarkList.Enabled = False
				.CollateTypeList.Enabled = False
				.CollateTypeList.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
				.RM2Option.Enabled = True
				.Label_RM2Option.Enabled = True
				.OpenFileDialog_CsvOpenButtonButton.Enabled = True
				.subCsvEdit.Enabled = True
				.Label_ExcelFileName.Enabled = True
				.ExcelFileName.Enabled = True
				.ExcelFileName.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
				.Frame1.Visible = False
				.Label_Fld1.Visible = False
				.Label_Fld2.Visible = False
				.MessageFld.Visible = False
				.CollateFld.Visible = False
				.CollateFld.Location = New System.Drawing.Point(224, 16)
				.MarkFld.Visible = False
				.MarkFld.Location = New System.Drawing.Point(224, 16)
				' Sub-table 1's file, table and link boxes follow subTableFlag. Its browse and
				' edit buttons also need a non-empty subExcelFileName, so with the flag checked
				' and the box empty only the text inputs open up.
				If .subTableFlag.CheckState = System.Windows.Forms.CheckState.Checked Then 
					.subTableFlag.Enabled = True
					.subExcelFileName.Enabled = True
					.subExcelFileName.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
					.subTableName.Enabled = True
					.subTableName.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
					.subLinkName.Enabled = True
					.subLinkName.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
					.mainLinkName.Enabled = True
					.mainLinkName.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
					If Len(.subExcelFileName.Text) > 0 Then 
						.OpenFileDialog_SubCsv1OpenButtonButton1.Enabled = True
						.subCsv1Edit.Enabled = True
					Else
						.OpenFileDialog_SubCsv1OpenButtonButton1.Enabled = False
						.subCsv1Edit.Enabled = False
					End If
				Else
					' CheckState also has Indeterminate, which fails the Checked test above;
					' forcing Unchecked turns that into a plain off state. The flag stays enabled
					' so the user can switch sub-table 1 on.
					.subTableFlag.CheckState = System.Windows.Forms.CheckState.Unchecked
					.subTableFlag.Enabled = True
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
				End If
				' Sub-table 2 follows the same rules as sub-table 1, using its own flag, file box
				' and buttons.
				If .subTableFlag2.CheckState = System.Windows.Forms.CheckState.Checked Then 
					.subTableFlag2.Enabled = True
					.subExcelFileName2.Enabled = True
					.subExcelFileName2.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
					.subTableName2.Enabled = True
					.subTableName2.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
					.subTable1LinkName.Enabled = True
					.subTable1LinkName.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
					.subTable2LinkName.Enabled = True
					.subTable2LinkName.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
					If Len(.subExcelFileName2.Text) > 0 Then 
						.OpenFileDialog_SubCsv2OpenButtonButton2.Enabled = True
						.subCsv2Edit.Enabled = True
					Else
						.OpenFileDialog_SubCsv2OpenButtonButton2.Enabled = False
						.subCsv2Edit.Enabled = False
					End If
				Else
					' subTableFlag2 can only be switched on while subTableFlag is checked, which
					' chains sub-table 2 behind sub-table 1. Once subTableFlag2 is already
					' checked, the branch above keeps it enabled whatever subTableFlag holds.
					If .subTableFlag.CheckState = System.Windows.Forms.CheckState.Checked Then 
						.subTableFlag2.Enabled = True
					Else
						.subTableFlag2.Enabled = False
					End If
					.subExcelFileName2.Enabled = False
					.subExcelFileName2.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
					.subTableName2.Enabled = False
					.subTableName2.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
					.subTable1LinkName.Enabled = False
					.subTable1LinkName.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
					.subTable2LinkName.Enabled = False
					.subTable2LinkName.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
					.OpenFileDialog_SubCsv2OpenButtonButton2.Enabled = False
					.subCsv2Edit.Enabled = False
				End If
			End With
		ElseIf Val(ReceiveMode.Text) = 3 Then 
			
			With Me
				' CDbl needs dbFileType to hold numeric text; blank or other text raises an
				' InvalidCastException here. Mode 3 offers no Excel entries, so with dbFileType 10
				' or 11, the values the database-file picker pairs with Excel filters, the old
				' selection is not restored.
				If CDbl(dbFileType.Text) = 10 Or CDbl(dbFileType.Text) = 11 Then 
					.DatabaseType.Items.Clear()
					.DatabaseType.Items.Add("Access2007-2013(*.accd*)")
					.DatabaseType.Items.Add("Access2000-2003(*.md*)")
					.DatabaseType.Items.Add("SQL Server(NT認証)")
					.DatabaseType.Items.Add("SQL Server(SQL Server認証)")
					.DatabaseType.Items.Add("Oracle")
					.DatabaseType.Items.Add("MySQL(ODBCデータソース)")
					' DatabaseType_SelectedIndexChanged is called directly with DatabaseType as
					' sender, so its handling runs against the new six-entry list.
					DatabaseType_SelectedIndexChanged(DatabaseType, New System.EventArgs())
				Else
					' For other file types the saved text is put back, as in the other modes.
					dbt = DatabaseType.Text
					.DatabaseType.Items.Clear()
					.DatabaseType.Items.Add("Access2007-2013(*.accd*)")
					.DatabaseType.Items.Add("Access2000-2003(*.md*)")
					.DatabaseType.Items.Add("SQL Server(NT認証)")
					.DatabaseType.Items.Add("SQL Server(SQL Server認証)")
					.DatabaseType.Items.Add("Oracle")
					.DatabaseType.Items.Add("MySQL(ODBCデータソース)")
					DatabaseType.Text = dbt
				End If
				.RcvMode3.Checked = True
				.ReceiveMode.Text = CStr(3)
				.MarkList.Enabled = False
				.MarkList.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
				.Label_MarkList.Enabled = False
				.CollateTypeList.Enabled = False
				.CollateTypeList.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
				.RM2Option.Enabled = False
				.Label_RM2Option.Enabled = False
				.OpenFileDialog_CsvOpenButtonButton.Enabled = False
				.subCsvEdit.Enabled = False
				.Label_ExcelFileName.Enabled = False
				.ExcelFileName.Enabled = False
				.ExcelFileName.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
				' Mode 3 shows Frame1 with one labelled field, MessageFld, enabled on the top row,
				' while Label_Fld2 stays hidden.
				.Frame1.Visible = True
				.Label_Fld1.Visible = True
				.Label_Fld1.Enabled = True
				.Label_Fld1.Text = "本文出力フィールド名"
				.Label_Fld2.Visible = False
				.MessageFld.Visible = True
				.MessageFld.Enabled = True
				.MessageFld.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
				.MessageFld.Location = New System.Drawing.Point(216, 16)
				.CollateFld.Visible = False
				.CollateFld.Location = New System.Drawing.Point(224, 16)
				.MarkFld.Visible = False
				.MarkFld.Location = New System.Drawing.Point(224, 16)
				.subTableFlag.CheckState = System.Windows.Forms.CheckState.Unchecked
				.subTableFlag.Enabled = False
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
				.subTableFlag2.CheckState = System.Windows.Forms.CheckState.Unchecked
				.subTableFlag2.Enabled = False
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
			End With
		ElseIf Val(ReceiveMode.Text) = 4 Then 
			
			With Me
				dbt = DatabaseType.Text
				.DatabaseType.Items.Clear()
				.DatabaseType.Items.Add("Access2007-2013(*.accd*)")
				.DatabaseType.Items.Add("Access2000-2003(*.md*)")
				.DatabaseType.Items.Add("Excel2007-2013(*.xls*)")
				.DatabaseType.Items.Add("Excel2000-2003(*.xl*)")
				.DatabaseType.Items.Add("SQL Server(NT認証)")
				.DatabaseType.Items.Add("SQL Server(SQL Server認証)")
				.DatabaseType.Items.Add("Oracle")
				.DatabaseType.Items.Add("MySQL(ODBCデータソース)")
				' PostgreSQL is offered only in mode 4.
				.DatabaseType.Items.Add("PostgreSQL(ODBCデータソース)")
				DatabaseType.Text = dbt
				.RcvMode4.Checked = True
				.ReceiveMode.Text = CStr(4)
				.MarkList.Enabled = False
				.MarkList.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
				.Label_MarkList.Enabled = False
				' The collate list is enabled here, but its entries are filled by RcvMode4_Click.
				.CollateTypeList.Enabled = True
				.CollateTypeList.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
				.RM2Option.Enabled = False
				.Label_RM2Option.Enabled = False
				.OpenFileDialog_CsvOpenButtonButton.Enabled = False
				.subCsvEdit.Enabled = False
				.Label_ExcelFileName.Enabled = False
				.ExcelFileName.Enabled = False
				.ExcelFileName.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
				.Frame1.Visible = True
				.Label_Fld1.Visible = True
				.Label_Fld1.Enabled = True
				.Label_Fld1.Text = "照合対象フィールド名"
				.Label_Fld2.Visible = True
				.Label_Fld2.Enabled = True
				.Label_Fld2.Text = "照合結果反映フィールド名"
				.MessageFld.Visible = False
				' MessageFld is parked at x 224 while CollateFld takes its 216,16 slot and MarkFld
				' the row below at 216,40.
				.MessageFld.Location = New System.Drawing.Point(224, 16)
				.CollateFld.Visible = True
				.CollateFld.Enabled = True
				.CollateFld.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
				.CollateFld.Location = New System.Drawing.Point(216, 16)
				.MarkFld.Visible = True
				.MarkFld.Enabled = True
				.MarkFld.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
				.MarkFld.Location = New System.Drawing.Point(216, 40)
				.subTableFlag.CheckState = System.Windows.Forms.CheckState.Unchecked
				.subTableFlag.Enabled = False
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
				.subTableFlag2.CheckState = System.Windows.Forms.CheckState.Unchecked
				.subTableFlag2.Enabled = False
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
			End With
		Else
			
			' The fallback branch sets the mode-1 control state without rebuilding DatabaseType or
			' changing Frame1's visibility. It sets new text on both Frame1 labels and disables
			' them.
			With Me
				.RcvMode1.Checked = True
				.ReceiveMode.Text = CStr(1)
				.MarkList.Enabled = True
				.MarkList.BackColor = System.Drawing.ColorTranslator.FromOle(&H80000005)
				.Label_MarkList.Enabled = True
				.CollateTypeList.Enabled = False
				.CollateTypeList.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
				.RM2Option.Enabled = False
				.Label_RM2Option.Enabled = False
				.OpenFileDialog_CsvOpenButtonButton.Enabled = False
				.subCsvEdit.Enabled = False
				.Label_ExcelFileName.Enabled = False
				.ExcelFileName.Enabled = False
				.ExcelFileName.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
				.Label_Fld1.Enabled = False
				.Label_Fld1.Text = "本文出力フィールド名"
				.Label_Fld2.Enabled = False
				.Label_Fld2.Text = "ヘッダー出力フィールド名"
				.MessageFld.Enabled = False
				.MessageFld.BackColor = System.Drawing.ColorTranslator.FromOle(&H8000000F)
				.MessageFld.Location = New System.Drawing.Point(216, 16)
				.CollateFld.Visible = False
				.CollateFld.Location = New System.Drawing.Point(224, 16)
				.MarkFld.Visible = False
				.MarkFld.Location = New System.Drawing.Point(224, 16)
				.subTableFlag.CheckState = System.Windows.Forms.CheckState.Unchecked
				.subTableFlag.Enabled = False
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
				.subTableFlag2.CheckState = System.Windows.Forms.CheckState.Unchecked
				.subTableFlag2.Enabled = False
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
			End With
		End If
		
	End Sub
	
	''' <summary>
	''' Picks a path for sub-table 1 into subExcelFileName. The existing text is left alone on
	''' Cancel or when the dialog returns an empty name.
	''' </summary>
	Private Sub OpenFileDialog_SubCsv1OpenButtonButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
		
		Dim Button As System.Windows.Forms.DialogResult
		Dim fDialog As New System.Windows.Forms.OpenFileDialog
		
		fDialog.Title = "サブテーブル1の定義ファイル選択"
		fDialog.FileName = ""
		fDialog.Filter = "csvファイル(*.csv)|*.csv|すべてのファイル (*.*)|*.*"
		' FilterIndex is one-based, so 2 preselects the second filter, all files, rather than
		' *.csv.
		fDialog.FilterIndex = 2
		fDialog.RestoreDirectory = True
		' With both checks off, the dialog accepts a typed name whose file or folder does not
		' exist, so the box may end up holding a path that is not there.
		fDialog.CheckFileExists = False
		fDialog.CheckPathExists = False
		
		Button = fDialog.ShowDialog
		If Button = System.Windows.Forms.DialogResult.OK Then 
			If fDialog.FileName = "" Then 
			Else
				subExcelFileName.Text = fDialog.FileName
			End If
			fDialog.FileName = CStr(subExcelFileName.Text)
		Else
		End If
		
		' The dialog is disposed on every path through this method, since nothing exits early.
		Call fDialog.Dispose()
		
	End Sub
	
	''' <summary>
	''' Same steps as the sub-table 1 picker, writing into subExcelFileName2. Mode 2 reads that box
	''' when deciding whether sub-table 2's browse and edit buttons are enabled.
	''' </summary>
	Private Sub OpenFileDialog_SubCsv2OpenButtonButton2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
		
		Dim Button As System.Windows.Forms.DialogResult
		Dim fDialog As New System.Windows.Forms.OpenFileDialog
		
		fDialog.Title = "サブテーブル1の定義ファイル選択"
		fDialog.FileName = ""
		fDialog.Filter = "csvファイル(*.csv)|*.csv|すべてのファイル (*.*)|*.*"
		fDialog.FilterIndex = 2
		fDialog.RestoreDirectory = True
		fDialog.CheckFileExists = False
		fDialog.CheckPathExists = False
		
		Button = fDialog.ShowDialog
		If Button = System.Windows.Forms.DialogResult.OK Then 
			If fDialog.FileName = "" Then 
			Else
				subExcelFileName2.Text = fDialog.FileName
			End If
			fDialog.FileName = CStr(subExcelFileName2.Text)
		Else
		End If
		
		Call fDialog.Dispose()
		
	End Sub
	
	''' <summary>
	''' Same steps again for the main CSV path, writing into ExcelFileName, the box that mode 2
	''' enables.
	''' </summary>
	Private Sub OpenFileDialog_CsvOpenButtonButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
		
		Dim Button As System.Windows.Forms.DialogResult
		Dim fDialog As New System.Windows.Forms.OpenFileDialog
		
		fDialog.Title = "サブテーブル1の定義ファイル選択"
		fDialog.FileName = ""
		fDialog.Filter = "csvファイル(*.csv)|*.csv|すべてのファイル (*.*)|*.*"
		fDialog.FilterIndex = 2
		fDialog.RestoreDirectory = True
		fDialog.CheckFileExists = False
		fDialog.CheckPathExists = False
		
		Button = fDialog.ShowDialog
		If Button = System.Windows.Forms.DialogResult.OK Then 
			If fDialog.FileName = "" Then 
			Else
				ExcelFileName.Text = fDialog.FileName
			End If
			fDialog.FileName = CStr(ExcelFileName.Text)
		Else
		End If
		
		Call fDialog.Dispose()
		
	End Sub
	
	''' <summary>
	''' Picks the database file into defFileName, choosing the filter and the accepted endings from
	''' dbFileType. The mapping is 0 for .mdb or .mde, 1 for .accdb, .accde or .accdr, 10 for .xls,
	''' and 11 for .xlsx, .xlsm or .xlsb.
	''' </summary>
	Private Sub OpenFileDialog_DBOpenButtonButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
		
		' dbf starts at 0, so any other dbFileType value sets no filter and applies the .mdb or
		' .mde check. For example, dbFileType 5 with "book.xlsx" chosen ends in the error message.
		Dim dbf As Short
		Dim Button As System.Windows.Forms.DialogResult
		Dim fDialog As New System.Windows.Forms.OpenFileDialog
		
		fDialog.Title = "データファイル選択"
		fDialog.FileName = ""
		If CDbl(dbFileType.Text) = 0 Then 
			fDialog.Filter = "すべてのファイル (*.*)|*.*|Microsoft Access2000-2003 (*.md*)|*.md*"
			dbf = 0
		ElseIf CDbl(dbFileType.Text) = 1 Then 
			fDialog.Filter = "すべてのファイル (*.*)|*.*|Microsoft Access2007-2013 (*.accd*)|*.accd*"
			dbf = 1
		ElseIf CDbl(dbFileType.Text) = 10 Then 
			fDialog.Filter = "すべてのファイル (*.*)|*.*|Microsoft Excel2000-2003 (*.xl*)|*.xl*"
			dbf = 10
		ElseIf CDbl(dbFileType.Text) = 11 Then 
			fDialog.Filter = "すべてのファイル (*.*)|*.*|Microsoft Excel2007-2013 (*.xls*)|*.xls*"
			dbf = 11
		End If
		' Here the second filter is the file-type one, so it is preselected ahead of all files.
		fDialog.FilterIndex = 2
		fDialog.RestoreDirectory = True
		
		Button = fDialog.ShowDialog
		If Button = System.Windows.Forms.DialogResult.OK Then 
			If fDialog.FileName = "" Then 
			Else
				With fDialog.FileName.ToLower()
					If dbf = 0 Then 
						' The name is lowered first, so "DATA.MDB" passes this check like
						' "data.mdb".
						If .EndsWith(".mdb") = True Or .EndsWith(".mde") = True Then 
						Else
							' A wrong ending shows an error captioned with _AssemblyName, disposes
							' the dialog and leaves. defFileName and the fields cleared below keep
							' their earlier values.
							System.Windows.Forms.MessageBox.Show("選択したファイルはAccessl2000-2003ではありません。", _AssemblyName, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
							Call fDialog.Dispose()
							Exit Sub
						End If
					ElseIf dbf = 1 Then 
						If .EndsWith(".accdb") = True Or .EndsWith(".accde") = True Or .EndsWith(".accdr") = True Then 
						Else
							System.Windows.Forms.MessageBox.Show("選択したファイルはAccessl2007-2013ではありません。", _AssemblyName, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
							Call fDialog.Dispose()
							Exit Sub
						End If
					ElseIf dbf = 10 Then 
						' Only the exact ".xls" ending passes. "book.xlsx" ends in "xlsx", and a
						' name such as "t.xlt" listed by the *.xl* filter is refused too.
						If .EndsWith(".xls") = True Then 
						Else
							System.Windows.Forms.MessageBox.Show("選択したファイルはExcel2000-2003ではありません。", _AssemblyName, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
							Call fDialog.Dispose()
							Exit Sub
						End If
					ElseIf dbf = 11 Then 
						If .EndsWith(".xlsx") = True Or .EndsWith(".xlsm") = True Or .EndsWith(".xlsb") = True Then 
						Else
							System.Windows.Forms.MessageBox.Show("選択したファイルはExcel2007-2013ではありません。", _AssemblyName, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
							Call fDialog.Dispose()
							Exit Sub
						End If
					End If
				End With
				
				' The name is stored as returned; the block below trims it.
				defFileName.Text = fDialog.FileName
			End If
			fDialog.FileName = CStr(defFileName.Text)
		Else
		End If
		
		' After OK, whenever defFileName holds non-blank text, it is trimmed and
		' the password, table name, collate and mark fields are cleared.
		If Button <> System.Windows.Forms.DialogResult.OK Or Trim(defFileName.Text) = "" Then 
		Else
			defFileName.Text = Trim(defFileName.Text)
			dbPasswd.Text = ""
			defTableName.Text = ""
			CollateFld.Text = ""
			MarkFld.Text = ""
		End If
		
		Call fDialog.Dispose()
		
	End Sub
	
	''' <summary>
	''' Clearing before adding keeps the collate list at exactly these three entries however often
	''' the option is clicked, so each entry keeps its position.
	''' </summary>
	Private Sub RcvMode4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RcvMode4.Click
		CollateTypeList.Items.Clear()
		CollateTypeList.Items.Add("本文の各行を照合しチェック")
		CollateTypeList.Items.Add("本文の2行目を照合し1行目の値に更新")
		CollateTypeList.Items.Add("ヘッダーのFrom(メールアドレス)と照合しチェック")
	End Sub
End Class
