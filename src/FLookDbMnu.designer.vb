<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FLookDbMnu
#Region "Windows フォーム デザイナで生成されたコード "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'この呼び出しは Windows フォーム デザイナで必要です。
		InitializeComponent()
	End Sub
	'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Windows フォーム デザイナで必要です。
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Public WithEvents info2 As System.Windows.Forms.Label
	Public WithEvents info1 As System.Windows.Forms.Label
	Public WithEvents InfoLabel2 As System.Windows.Forms.Label
	Public WithEvents InfoLabel1 As System.Windows.Forms.Label
	Public WithEvents Frame1 As System.Windows.Forms.GroupBox
	Public WithEvents TargetField As System.Windows.Forms.ComboBox
	Public WithEvents DataTrim As System.Windows.Forms.Button
	Public WithEvents DupliRecord As System.Windows.Forms.Button
	Public WithEvents TrueRecord As System.Windows.Forms.Button
	Public WithEvents tmpPass As System.Windows.Forms.TextBox
	Public WithEvents tmpUid As System.Windows.Forms.TextBox
	Public WithEvents TargetType As System.Windows.Forms.TextBox
	Public WithEvents TargetSetting As System.Windows.Forms.ComboBox
	Public CommonDialog1Save As System.Windows.Forms.SaveFileDialog
	Public WithEvents CsvExport As System.Windows.Forms.Button
	Public WithEvents Cancel As System.Windows.Forms.Button
	Public WithEvents TargetTable As System.Windows.Forms.ComboBox
	Public WithEvents LookDb As System.Windows.Forms.Button
	Public WithEvents TargetField_Label As System.Windows.Forms.Label
	Public WithEvents TargetSetting_Label As System.Windows.Forms.Label
	Public WithEvents TableLabel As System.Windows.Forms.Label
	'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
	'Windows フォーム デザイナを使用して変更できます。
	'コード エディタを使って変更しないでください。
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FLookDbMnu))
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
		Me.DataTrim = New System.Windows.Forms.Button
		Me.DupliRecord = New System.Windows.Forms.Button
		Me.TrueRecord = New System.Windows.Forms.Button
		Me.Frame1 = New System.Windows.Forms.GroupBox
		Me.info2 = New System.Windows.Forms.Label
		Me.info1 = New System.Windows.Forms.Label
		Me.InfoLabel2 = New System.Windows.Forms.Label
		Me.InfoLabel1 = New System.Windows.Forms.Label
		Me.TargetField = New System.Windows.Forms.ComboBox
		Me.tmpPass = New System.Windows.Forms.TextBox
		Me.tmpUid = New System.Windows.Forms.TextBox
		Me.TargetType = New System.Windows.Forms.TextBox
		Me.TargetSetting = New System.Windows.Forms.ComboBox
		Me.CommonDialog1Save = New System.Windows.Forms.SaveFileDialog
		Me.CsvExport = New System.Windows.Forms.Button
		Me.Cancel = New System.Windows.Forms.Button
		Me.TargetTable = New System.Windows.Forms.ComboBox
		Me.LookDb = New System.Windows.Forms.Button
		Me.TargetField_Label = New System.Windows.Forms.Label
		Me.TargetSetting_Label = New System.Windows.Forms.Label
		Me.TableLabel = New System.Windows.Forms.Label
		Me.Frame1.SuspendLayout()
		Me.SuspendLayout()
		'
		'DataTrim
		'
		Me.DataTrim.BackColor = System.Drawing.SystemColors.Control
		Me.DataTrim.Cursor = System.Windows.Forms.Cursors.Default
		Me.DataTrim.ForeColor = System.Drawing.SystemColors.ControlText
		Me.DataTrim.Location = New System.Drawing.Point(589, 180)
		Me.DataTrim.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
		Me.DataTrim.Name = "DataTrim"
		Me.DataTrim.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.DataTrim.Size = New System.Drawing.Size(132, 31)
		Me.DataTrim.TabIndex = 12
		Me.DataTrim.Text = "空白除去処理"
		Me.ToolTip1.SetToolTip(Me.DataTrim, "対象フィールドの値の前後にある空白を取り除きます。")
		Me.DataTrim.UseVisualStyleBackColor = False
		'
		'DupliRecord
		'
		Me.DupliRecord.BackColor = System.Drawing.SystemColors.Control
		Me.DupliRecord.Cursor = System.Windows.Forms.Cursors.Default
		Me.DupliRecord.ForeColor = System.Drawing.SystemColors.ControlText
		Me.DupliRecord.Location = New System.Drawing.Point(589, 100)
		Me.DupliRecord.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
		Me.DupliRecord.Name = "DupliRecord"
		Me.DupliRecord.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.DupliRecord.Size = New System.Drawing.Size(132, 31)
		Me.DupliRecord.TabIndex = 11
		Me.DupliRecord.Text = "重複レコード閲覧"
		Me.ToolTip1.SetToolTip(Me.DupliRecord, "対象フィールドの値が重複しているレコードを抽出表示します。")
		Me.DupliRecord.UseVisualStyleBackColor = False
		'
		'TrueRecord
		'
		Me.TrueRecord.BackColor = System.Drawing.SystemColors.Control
		Me.TrueRecord.Cursor = System.Windows.Forms.Cursors.Default
		Me.TrueRecord.ForeColor = System.Drawing.SystemColors.ControlText
		Me.TrueRecord.Location = New System.Drawing.Point(589, 60)
		Me.TrueRecord.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
		Me.TrueRecord.Name = "TrueRecord"
		Me.TrueRecord.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TrueRecord.Size = New System.Drawing.Size(132, 31)
		Me.TrueRecord.TabIndex = 10
		Me.TrueRecord.Text = "Trueレコード閲覧"
		Me.ToolTip1.SetToolTip(Me.TrueRecord, "Yes/No型のフィールドでTrueになっているレコードを表示します。")
		Me.TrueRecord.UseVisualStyleBackColor = False
		'
		'Frame1
		'
		Me.Frame1.BackColor = System.Drawing.SystemColors.Control
		Me.Frame1.Controls.Add(Me.info2)
		Me.Frame1.Controls.Add(Me.info1)
		Me.Frame1.Controls.Add(Me.InfoLabel2)
		Me.Frame1.Controls.Add(Me.InfoLabel1)
		Me.Frame1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Frame1.Location = New System.Drawing.Point(28, 110)
		Me.Frame1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
		Me.Frame1.Name = "Frame1"
		Me.Frame1.Padding = New System.Windows.Forms.Padding(3, 4, 3, 4)
		Me.Frame1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Frame1.Size = New System.Drawing.Size(539, 141)
		Me.Frame1.TabIndex = 15
		Me.Frame1.TabStop = False
		Me.Frame1.Text = "INFORMATION"
		'
		'info2
		'
		Me.info2.BackColor = System.Drawing.SystemColors.Control
		Me.info2.Cursor = System.Windows.Forms.Cursors.Default
		Me.info2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.info2.Location = New System.Drawing.Point(121, 80)
		Me.info2.Name = "info2"
		Me.info2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.info2.Size = New System.Drawing.Size(411, 41)
		Me.info2.TabIndex = 19
		'
		'info1
		'
		Me.info1.BackColor = System.Drawing.SystemColors.Control
		Me.info1.Cursor = System.Windows.Forms.Cursors.Default
		Me.info1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.info1.Location = New System.Drawing.Point(121, 30)
		Me.info1.Name = "info1"
		Me.info1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.info1.Size = New System.Drawing.Size(411, 40)
		Me.info1.TabIndex = 18
		'
		'InfoLabel2
		'
		Me.InfoLabel2.BackColor = System.Drawing.SystemColors.Control
		Me.InfoLabel2.Cursor = System.Windows.Forms.Cursors.Default
		Me.InfoLabel2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.InfoLabel2.Location = New System.Drawing.Point(9, 80)
		Me.InfoLabel2.Name = "InfoLabel2"
		Me.InfoLabel2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.InfoLabel2.Size = New System.Drawing.Size(104, 21)
		Me.InfoLabel2.TabIndex = 17
		Me.InfoLabel2.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'InfoLabel1
		'
		Me.InfoLabel1.BackColor = System.Drawing.SystemColors.Control
		Me.InfoLabel1.Cursor = System.Windows.Forms.Cursors.Default
		Me.InfoLabel1.ForeColor = System.Drawing.SystemColors.ControlText
		Me.InfoLabel1.Location = New System.Drawing.Point(9, 30)
		Me.InfoLabel1.Name = "InfoLabel1"
		Me.InfoLabel1.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.InfoLabel1.Size = New System.Drawing.Size(104, 21)
		Me.InfoLabel1.TabIndex = 16
		Me.InfoLabel1.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'TargetField
		'
		Me.TargetField.BackColor = System.Drawing.SystemColors.Window
		Me.TargetField.Cursor = System.Windows.Forms.Cursors.Default
		Me.TargetField.ForeColor = System.Drawing.SystemColors.WindowText
		Me.TargetField.Location = New System.Drawing.Point(168, 80)
		Me.TargetField.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
		Me.TargetField.Name = "TargetField"
		Me.TargetField.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TargetField.Size = New System.Drawing.Size(178, 23)
		Me.TargetField.TabIndex = 13
		'
		'tmpPass
		'
		Me.tmpPass.AcceptsReturn = True
		Me.tmpPass.BackColor = System.Drawing.SystemColors.Window
		Me.tmpPass.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.tmpPass.ForeColor = System.Drawing.SystemColors.WindowText
		Me.tmpPass.Location = New System.Drawing.Point(419, 82)
		Me.tmpPass.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
		Me.tmpPass.MaxLength = 0
		Me.tmpPass.Name = "tmpPass"
		Me.tmpPass.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.tmpPass.Size = New System.Drawing.Size(103, 23)
		Me.tmpPass.TabIndex = 9
		Me.tmpPass.Visible = False
		'
		'tmpUid
		'
		Me.tmpUid.AcceptsReturn = True
		Me.tmpUid.BackColor = System.Drawing.SystemColors.Window
		Me.tmpUid.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.tmpUid.ForeColor = System.Drawing.SystemColors.WindowText
		Me.tmpUid.Location = New System.Drawing.Point(419, 51)
		Me.tmpUid.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
		Me.tmpUid.MaxLength = 0
		Me.tmpUid.Name = "tmpUid"
		Me.tmpUid.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.tmpUid.Size = New System.Drawing.Size(103, 23)
		Me.tmpUid.TabIndex = 8
		Me.tmpUid.Visible = False
		'
		'TargetType
		'
		Me.TargetType.AcceptsReturn = True
		Me.TargetType.BackColor = System.Drawing.SystemColors.Window
		Me.TargetType.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.TargetType.ForeColor = System.Drawing.SystemColors.WindowText
		Me.TargetType.Location = New System.Drawing.Point(372, 50)
		Me.TargetType.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
		Me.TargetType.MaxLength = 0
		Me.TargetType.Name = "TargetType"
		Me.TargetType.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TargetType.Size = New System.Drawing.Size(28, 23)
		Me.TargetType.TabIndex = 7
		Me.TargetType.Visible = False
		'
		'TargetSetting
		'
		Me.TargetSetting.BackColor = System.Drawing.SystemColors.Window
		Me.TargetSetting.Cursor = System.Windows.Forms.Cursors.Default
		Me.TargetSetting.ForeColor = System.Drawing.SystemColors.WindowText
		Me.TargetSetting.Location = New System.Drawing.Point(168, 20)
		Me.TargetSetting.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
		Me.TargetSetting.Name = "TargetSetting"
		Me.TargetSetting.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TargetSetting.Size = New System.Drawing.Size(354, 23)
		Me.TargetSetting.TabIndex = 5
		'
		'CsvExport
		'
		Me.CsvExport.BackColor = System.Drawing.SystemColors.Control
		Me.CsvExport.Cursor = System.Windows.Forms.Cursors.Default
		Me.CsvExport.ForeColor = System.Drawing.SystemColors.ControlText
		Me.CsvExport.Location = New System.Drawing.Point(589, 140)
		Me.CsvExport.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
		Me.CsvExport.Name = "CsvExport"
		Me.CsvExport.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.CsvExport.Size = New System.Drawing.Size(132, 31)
		Me.CsvExport.TabIndex = 1
		Me.CsvExport.Text = "CSV形式出力"
		Me.CsvExport.UseVisualStyleBackColor = False
		'
		'Cancel
		'
		Me.Cancel.BackColor = System.Drawing.SystemColors.Control
		Me.Cancel.Cursor = System.Windows.Forms.Cursors.Default
		Me.Cancel.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Cancel.Location = New System.Drawing.Point(589, 220)
		Me.Cancel.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
		Me.Cancel.Name = "Cancel"
		Me.Cancel.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Cancel.Size = New System.Drawing.Size(132, 31)
		Me.Cancel.TabIndex = 3
		Me.Cancel.Text = "キャンセル"
		Me.Cancel.UseVisualStyleBackColor = False
		'
		'TargetTable
		'
		Me.TargetTable.BackColor = System.Drawing.SystemColors.Window
		Me.TargetTable.Cursor = System.Windows.Forms.Cursors.Default
		Me.TargetTable.ForeColor = System.Drawing.SystemColors.WindowText
		Me.TargetTable.Location = New System.Drawing.Point(168, 50)
		Me.TargetTable.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
		Me.TargetTable.Name = "TargetTable"
		Me.TargetTable.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TargetTable.Size = New System.Drawing.Size(178, 23)
		Me.TargetTable.TabIndex = 0
		'
		'LookDb
		'
		Me.LookDb.BackColor = System.Drawing.SystemColors.Control
		Me.LookDb.Cursor = System.Windows.Forms.Cursors.Default
		Me.LookDb.ForeColor = System.Drawing.SystemColors.ControlText
		Me.LookDb.Location = New System.Drawing.Point(589, 20)
		Me.LookDb.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
		Me.LookDb.Name = "LookDb"
		Me.LookDb.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.LookDb.Size = New System.Drawing.Size(132, 31)
		Me.LookDb.TabIndex = 2
		Me.LookDb.Text = "全データ閲覧"
		Me.LookDb.UseVisualStyleBackColor = False
		'
		'TargetField_Label
		'
		Me.TargetField_Label.BackColor = System.Drawing.SystemColors.Control
		Me.TargetField_Label.Cursor = System.Windows.Forms.Cursors.Default
		Me.TargetField_Label.ForeColor = System.Drawing.SystemColors.ControlText
		Me.TargetField_Label.Location = New System.Drawing.Point(19, 80)
		Me.TargetField_Label.Name = "TargetField_Label"
		Me.TargetField_Label.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TargetField_Label.Size = New System.Drawing.Size(132, 21)
		Me.TargetField_Label.TabIndex = 14
		Me.TargetField_Label.Text = "フィールド名"
		Me.TargetField_Label.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'TargetSetting_Label
		'
		Me.TargetSetting_Label.BackColor = System.Drawing.SystemColors.Control
		Me.TargetSetting_Label.Cursor = System.Windows.Forms.Cursors.Default
		Me.TargetSetting_Label.ForeColor = System.Drawing.SystemColors.ControlText
		Me.TargetSetting_Label.Location = New System.Drawing.Point(19, 20)
		Me.TargetSetting_Label.Name = "TargetSetting_Label"
		Me.TargetSetting_Label.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TargetSetting_Label.Size = New System.Drawing.Size(132, 21)
		Me.TargetSetting_Label.TabIndex = 6
		Me.TargetSetting_Label.Text = "設定名"
		Me.TargetSetting_Label.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'TableLabel
		'
		Me.TableLabel.BackColor = System.Drawing.SystemColors.Control
		Me.TableLabel.Cursor = System.Windows.Forms.Cursors.Default
		Me.TableLabel.ForeColor = System.Drawing.SystemColors.ControlText
		Me.TableLabel.Location = New System.Drawing.Point(19, 50)
		Me.TableLabel.Name = "TableLabel"
		Me.TableLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.TableLabel.Size = New System.Drawing.Size(132, 21)
		Me.TableLabel.TabIndex = 4
		Me.TableLabel.Text = "テーブル名"
		Me.TableLabel.TextAlign = System.Drawing.ContentAlignment.TopRight
		'
		'FLookDbMnu
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.ClientSize = New System.Drawing.Size(745, 276)
		Me.Controls.Add(Me.Frame1)
		Me.Controls.Add(Me.TargetField)
		Me.Controls.Add(Me.DataTrim)
		Me.Controls.Add(Me.DupliRecord)
		Me.Controls.Add(Me.TrueRecord)
		Me.Controls.Add(Me.tmpPass)
		Me.Controls.Add(Me.tmpUid)
		Me.Controls.Add(Me.TargetType)
		Me.Controls.Add(Me.TargetSetting)
		Me.Controls.Add(Me.CsvExport)
		Me.Controls.Add(Me.Cancel)
		Me.Controls.Add(Me.TargetTable)
		Me.Controls.Add(Me.LookDb)
		Me.Controls.Add(Me.TargetField_Label)
		Me.Controls.Add(Me.TargetSetting_Label)
		Me.Controls.Add(Me.TableLabel)
		Me.Cursor = System.Windows.Forms.Cursors.Default
		Me.Font = New System.Drawing.Font("Meiryo UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.Location = New System.Drawing.Point(3, 22)
		Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "FLookDbMnu"
		Me.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Text = "データベース閲覧保守"
		Me.Frame1.ResumeLayout(False)
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
#End Region 
End Class
