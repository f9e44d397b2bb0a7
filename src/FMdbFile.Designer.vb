<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FMdbFile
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
	Public WithEvents Label1 As System.Windows.Forms.Label
	Public WithEvents Label2 As System.Windows.Forms.Label
	Public WithEvents Label3 As System.Windows.Forms.Label
	Public WithEvents MdbFile As System.Windows.Forms.TextBox
	Public WithEvents MdbPass As System.Windows.Forms.TextBox
	Public WithEvents MdbTable As System.Windows.Forms.ComboBox
	Public WithEvents Refer_Button As System.Windows.Forms.Button
	Public WithEvents OK_Button As System.Windows.Forms.Button
	Public WithEvents Cancel_Button As System.Windows.Forms.Button
	'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
	'変更するには、Windows フォーム デザイナを使用して行ってください。
	'コード エディタを使って変更しないでください。
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.Label1 = New System.Windows.Forms.Label()
		Me.Label2 = New System.Windows.Forms.Label()
		Me.Label3 = New System.Windows.Forms.Label()
		Me.MdbFile = New System.Windows.Forms.TextBox()
		Me.MdbPass = New System.Windows.Forms.TextBox()
		Me.MdbTable = New System.Windows.Forms.ComboBox()
		Me.Refer_Button = New System.Windows.Forms.Button()
		Me.OK_Button = New System.Windows.Forms.Button()
		Me.Cancel_Button = New System.Windows.Forms.Button()
		Me.SuspendLayout()
		'
		'Label1
		'
		Me.Label1.Location = New System.Drawing.Point(19, 22)
		Me.Label1.Name = "Label1"
		Me.Label1.Size = New System.Drawing.Size(80, 21)
		Me.Label1.TabIndex = 0
		Me.Label1.Text = "ファイル名"
		'
		'MdbFile
		'
		Me.MdbFile.Location = New System.Drawing.Point(105, 19)
		Me.MdbFile.Name = "MdbFile"
		Me.MdbFile.Size = New System.Drawing.Size(300, 23)
		Me.MdbFile.TabIndex = 1
		'
		'Refer_Button
		'
		Me.Refer_Button.Location = New System.Drawing.Point(411, 17)
		Me.Refer_Button.Name = "Refer_Button"
		Me.Refer_Button.Size = New System.Drawing.Size(60, 27)
		Me.Refer_Button.TabIndex = 2
		Me.Refer_Button.Text = "参照..."
		Me.Refer_Button.UseVisualStyleBackColor = true
		'
		'Label2
		'
		Me.Label2.Location = New System.Drawing.Point(19, 60)
		Me.Label2.Name = "Label2"
		Me.Label2.Size = New System.Drawing.Size(80, 21)
		Me.Label2.TabIndex = 3
		Me.Label2.Text = "パスワード"
		'
		'MdbPass
		'
		Me.MdbPass.Location = New System.Drawing.Point(105, 57)
		Me.MdbPass.Name = "MdbPass"
		Me.MdbPass.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
		Me.MdbPass.Size = New System.Drawing.Size(160, 23)
		Me.MdbPass.TabIndex = 4
		'
		'Label3
		'
		Me.Label3.Location = New System.Drawing.Point(19, 98)
		Me.Label3.Name = "Label3"
		Me.Label3.Size = New System.Drawing.Size(80, 21)
		Me.Label3.TabIndex = 5
		Me.Label3.Text = "テーブル名"
		'
		'MdbTable
		'
		Me.MdbTable.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.MdbTable.FormattingEnabled = true
		Me.MdbTable.Location = New System.Drawing.Point(105, 95)
		Me.MdbTable.Name = "MdbTable"
		Me.MdbTable.Size = New System.Drawing.Size(220, 23)
		Me.MdbTable.TabIndex = 6
		'
		'OK_Button
		'
		Me.OK_Button.Location = New System.Drawing.Point(275, 138)
		Me.OK_Button.Name = "OK_Button"
		Me.OK_Button.Size = New System.Drawing.Size(94, 31)
		Me.OK_Button.TabIndex = 7
		Me.OK_Button.Text = "OK"
		Me.OK_Button.UseVisualStyleBackColor = true
		'
		'Cancel_Button
		'
		Me.Cancel_Button.Location = New System.Drawing.Point(377, 138)
		Me.Cancel_Button.Name = "Cancel_Button"
		Me.Cancel_Button.Size = New System.Drawing.Size(94, 31)
		Me.Cancel_Button.TabIndex = 8
		Me.Cancel_Button.Text = "キャンセル"
		Me.Cancel_Button.UseVisualStyleBackColor = true
		'
		'FMdbFile
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(7!, 15!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(490, 186)
		Me.Controls.Add(Me.Label1)
		Me.Controls.Add(Me.MdbFile)
		Me.Controls.Add(Me.Refer_Button)
		Me.Controls.Add(Me.Label2)
		Me.Controls.Add(Me.MdbPass)
		Me.Controls.Add(Me.Label3)
		Me.Controls.Add(Me.MdbTable)
		Me.Controls.Add(Me.OK_Button)
		Me.Controls.Add(Me.Cancel_Button)
		Me.Font = New System.Drawing.Font("Meiryo UI", 9!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128,Byte))
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.MaximizeBox = false
		Me.MinimizeBox = false
		Me.Name = "FMdbFile"
		Me.ShowInTaskbar = false
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "ACCESSファイル設定"
		Me.ResumeLayout(false)
		Me.PerformLayout

End Sub
#End Region
End Class
