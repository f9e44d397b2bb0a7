<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FGrid
	Inherits System.Windows.Forms.Form
#Region "Windows フォーム デザイナで生成されたコード "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'この呼び出しは、Windows フォーム デザイナで必要です。
		InitializeComponent()
	End Sub
	'Form はコンポーネント一覧をクリーンアップするために dispose をオーバーライドします。
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		Try
			If Disposing Then
				If Not components Is Nothing Then
					components.Dispose()
				End If
			End If
		Finally
			MyBase.Dispose(Disposing)
		End Try
	End Sub
	'Windows フォーム デザイナで必要です。
	Private components As System.ComponentModel.IContainer
	Public WithEvents Info As System.Windows.Forms.Label
	Public WithEvents Grid As System.Windows.Forms.DataGridView
	Public WithEvents MailName As System.Windows.Forms.DataGridViewTextBoxColumn
	Public WithEvents DBName As System.Windows.Forms.DataGridViewComboBoxColumn
	Public WithEvents Save_Button As System.Windows.Forms.Button
	Public WithEvents Cancel_Button As System.Windows.Forms.Button
	'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
	'変更するには、Windows フォーム デザイナを使用して行ってください。
	'コード エディタを使って変更しないでください。
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.Info = New System.Windows.Forms.Label()
		Me.Grid = New System.Windows.Forms.DataGridView()
		Me.MailName = New System.Windows.Forms.DataGridViewTextBoxColumn()
		Me.DBName = New System.Windows.Forms.DataGridViewComboBoxColumn()
		Me.Save_Button = New System.Windows.Forms.Button()
		Me.Cancel_Button = New System.Windows.Forms.Button()
		CType(Me.Grid, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'Info
		'
		Me.Info.Location = New System.Drawing.Point(12, 12)
		Me.Info.Name = "Info"
		Me.Info.Size = New System.Drawing.Size(536, 21)
		Me.Info.TabIndex = 0
		'
		'Grid
		'
		Me.Grid.AllowUserToAddRows = true
		Me.Grid.AllowUserToDeleteRows = true
		Me.Grid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
		Me.Grid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.MailName, Me.DBName})
		Me.Grid.Location = New System.Drawing.Point(12, 40)
		Me.Grid.Name = "Grid"
		Me.Grid.RowTemplate.Height = 21
		Me.Grid.Size = New System.Drawing.Size(536, 330)
		Me.Grid.TabIndex = 1
		'
		'MailName
		'
		Me.MailName.HeaderText = "メール項目名"
		Me.MailName.Name = "MailName"
		Me.MailName.Width = 230
		'
		'DBName
		'
		Me.DBName.HeaderText = "DBフィールド名"
		Me.DBName.Name = "DBName"
		Me.DBName.Width = 230
		'
		'Save_Button
		'
		Me.Save_Button.Location = New System.Drawing.Point(352, 380)
		Me.Save_Button.Name = "Save_Button"
		Me.Save_Button.Size = New System.Drawing.Size(94, 31)
		Me.Save_Button.TabIndex = 2
		Me.Save_Button.Text = "保存"
		Me.Save_Button.UseVisualStyleBackColor = true
		'
		'Cancel_Button
		'
		Me.Cancel_Button.Location = New System.Drawing.Point(454, 380)
		Me.Cancel_Button.Name = "Cancel_Button"
		Me.Cancel_Button.Size = New System.Drawing.Size(94, 31)
		Me.Cancel_Button.TabIndex = 3
		Me.Cancel_Button.Text = "キャンセル"
		Me.Cancel_Button.UseVisualStyleBackColor = true
		'
		'FGrid
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(7!, 15!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
		Me.ClientSize = New System.Drawing.Size(560, 424)
		Me.Controls.Add(Me.Info)
		Me.Controls.Add(Me.Grid)
		Me.Controls.Add(Me.Save_Button)
		Me.Controls.Add(Me.Cancel_Button)
		Me.Font = New System.Drawing.Font("Meiryo UI", 9!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128,Byte))
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.MaximizeBox = false
		Me.MinimizeBox = false
		Me.Name = "FGrid"
		Me.ShowInTaskbar = false
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "定義ファイル編集"
		CType(Me.Grid, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(false)

End Sub
#End Region
End Class
