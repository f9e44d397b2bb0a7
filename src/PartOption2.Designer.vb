<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PartOption2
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
	Public WithEvents Label4 As System.Windows.Forms.Label
	Public WithEvents MdbFile As System.Windows.Forms.Label
	Public WithEvents MdbTable As System.Windows.Forms.Label
	Public WithEvents DefFile As System.Windows.Forms.TextBox
	Public WithEvents Refer_Button As System.Windows.Forms.Button
	Public WithEvents Make_Button As System.Windows.Forms.Button
	Public WithEvents Cancel_Button As System.Windows.Forms.Button
	'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
	'変更するには、Windows フォーム デザイナを使用して行ってください。
	'コード エディタを使って変更しないでください。
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.Label1 = New System.Windows.Forms.Label()
		Me.Label2 = New System.Windows.Forms.Label()
		Me.Label3 = New System.Windows.Forms.Label()
		Me.Label4 = New System.Windows.Forms.Label()
		Me.MdbFile = New System.Windows.Forms.Label()
		Me.MdbTable = New System.Windows.Forms.Label()
		Me.DefFile = New System.Windows.Forms.TextBox()
		Me.Refer_Button = New System.Windows.Forms.Button()
		Me.Make_Button = New System.Windows.Forms.Button()
		Me.Cancel_Button = New System.Windows.Forms.Button()
		Me.SuspendLayout()
		'
		'Label4
		'
		Me.Label4.AutoSize = True
		Me.Label4.Location = New System.Drawing.Point(19, 15)
		Me.Label4.Name = "Label4"
		Me.Label4.Size = New System.Drawing.Size(452, 21)
		Me.Label4.TabIndex = 0
		Me.Label4.Text = "定義ファイルにあってテーブルにないフィールドをテキスト型で追加します。"
		'
		'Label1
		'
		Me.Label1.AutoSize = True
		Me.Label1.Location = New System.Drawing.Point(19, 48)
		Me.Label1.Name = "Label1"
		Me.Label1.Size = New System.Drawing.Size(80, 21)
		Me.Label1.TabIndex = 1
		Me.Label1.Text = "ACCESSファイル"
		'
		'MdbFile
		'
		Me.MdbFile.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me.MdbFile.Location = New System.Drawing.Point(125, 46)
		Me.MdbFile.Name = "MdbFile"
		Me.MdbFile.Size = New System.Drawing.Size(366, 23)
		Me.MdbFile.TabIndex = 2
		'
		'Label2
		'
		Me.Label2.Location = New System.Drawing.Point(19, 82)
		Me.Label2.Name = "Label2"
		Me.Label2.Size = New System.Drawing.Size(80, 21)
		Me.Label2.TabIndex = 3
		Me.Label2.Text = "テーブル名"
		'
		'MdbTable
		'
		Me.MdbTable.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
		Me.MdbTable.Location = New System.Drawing.Point(125, 80)
		Me.MdbTable.Name = "MdbTable"
		Me.MdbTable.Size = New System.Drawing.Size(220, 23)
		Me.MdbTable.TabIndex = 4
		'
		'Label3
		'
		Me.Label3.AutoSize = True
		Me.Label3.Location = New System.Drawing.Point(19, 117)
		Me.Label3.Name = "Label3"
		Me.Label3.Size = New System.Drawing.Size(80, 21)
		Me.Label3.TabIndex = 5
		Me.Label3.Text = "定義ファイル"
		'
		'DefFile
		'
		Me.DefFile.Location = New System.Drawing.Point(125, 114)
		Me.DefFile.Name = "DefFile"
		Me.DefFile.Size = New System.Drawing.Size(300, 23)
		Me.DefFile.TabIndex = 6
		'
		'Refer_Button
		'
		Me.Refer_Button.Location = New System.Drawing.Point(431, 112)
		Me.Refer_Button.Name = "Refer_Button"
		Me.Refer_Button.Size = New System.Drawing.Size(60, 27)
		Me.Refer_Button.TabIndex = 7
		Me.Refer_Button.Text = "参照..."
		Me.Refer_Button.UseVisualStyleBackColor = true
		'
		'Make_Button
		'
		Me.Make_Button.Location = New System.Drawing.Point(275, 156)
		Me.Make_Button.Name = "Make_Button"
		Me.Make_Button.Size = New System.Drawing.Size(94, 31)
		Me.Make_Button.TabIndex = 8
		Me.Make_Button.Text = "作成"
		Me.Make_Button.UseVisualStyleBackColor = true
		'
		'Cancel_Button
		'
		Me.Cancel_Button.Location = New System.Drawing.Point(377, 156)
		Me.Cancel_Button.Name = "Cancel_Button"
		Me.Cancel_Button.Size = New System.Drawing.Size(94, 31)
		Me.Cancel_Button.TabIndex = 9
		Me.Cancel_Button.Text = "閉じる"
		Me.Cancel_Button.UseVisualStyleBackColor = true
		'
		'PartOption2
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(7!, 15!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(530, 204)
		Me.Controls.Add(Me.Label4)
		Me.Controls.Add(Me.Label1)
		Me.Controls.Add(Me.MdbFile)
		Me.Controls.Add(Me.Label2)
		Me.Controls.Add(Me.MdbTable)
		Me.Controls.Add(Me.Label3)
		Me.Controls.Add(Me.DefFile)
		Me.Controls.Add(Me.Refer_Button)
		Me.Controls.Add(Me.Make_Button)
		Me.Controls.Add(Me.Cancel_Button)
		Me.Font = New System.Drawing.Font("Meiryo UI", 9!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128,Byte))
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.MaximizeBox = false
		Me.MinimizeBox = false
		Me.Name = "PartOption2"
		Me.ShowInTaskbar = false
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "ACCESSフィールド自動作成"
		Me.ResumeLayout(false)
		Me.PerformLayout

End Sub
#End Region
End Class
