<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FConn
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
	Public WithEvents Cancel_Button As System.Windows.Forms.Button
	Public WithEvents Close_Button As System.Windows.Forms.Button
	Public WithEvents Frame2 As System.Windows.Forms.GroupBox
	Friend WithEvents setMin As System.Windows.Forms.ComboBox
	Friend WithEvents setHour As System.Windows.Forms.ComboBox
	Public WithEvents Option5 As System.Windows.Forms.RadioButton
	Public WithEvents Option4 As System.Windows.Forms.RadioButton
	Public WithEvents Option3 As System.Windows.Forms.RadioButton
	Public WithEvents intervalVal As System.Windows.Forms.TextBox
	Public WithEvents Label9 As System.Windows.Forms.Label
	Public WithEvents Label5 As System.Windows.Forms.Label
	Public WithEvents Label4 As System.Windows.Forms.Label
	Public WithEvents Label3 As System.Windows.Forms.Label
	'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
	'変更するには、Windows フォーム デザイナを使用して行ってください。
	'コード エディタを使って変更しないでください。
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FConn))
		Me.Cancel_Button = New System.Windows.Forms.Button()
		Me.Close_Button = New System.Windows.Forms.Button()
		Me.Frame2 = New System.Windows.Forms.GroupBox()
		Me.setMin = New System.Windows.Forms.ComboBox()
		Me.setHour = New System.Windows.Forms.ComboBox()
		Me.Option5 = New System.Windows.Forms.RadioButton()
		Me.Option4 = New System.Windows.Forms.RadioButton()
		Me.Option3 = New System.Windows.Forms.RadioButton()
		Me.intervalVal = New System.Windows.Forms.TextBox()
		Me.Label9 = New System.Windows.Forms.Label()
		Me.Label5 = New System.Windows.Forms.Label()
		Me.Label4 = New System.Windows.Forms.Label()
		Me.Label3 = New System.Windows.Forms.Label()
		Me.Frame2.SuspendLayout()
		Me.SuspendLayout()
		'
		'Cancel_Button
		'
		Me.Cancel_Button.BackColor = System.Drawing.SystemColors.Control
		Me.Cancel_Button.Cursor = System.Windows.Forms.Cursors.Default
		Me.Cancel_Button.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Cancel_Button.Location = New System.Drawing.Point(374, 203)
		Me.Cancel_Button.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
		Me.Cancel_Button.Name = "Cancel_Button"
		Me.Cancel_Button.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Cancel_Button.Size = New System.Drawing.Size(94, 31)
		Me.Cancel_Button.TabIndex = 16
		Me.Cancel_Button.Text = "キャンセル"
		Me.Cancel_Button.UseVisualStyleBackColor = false
		'
		'Close_Button
		'
		Me.Close_Button.BackColor = System.Drawing.SystemColors.Control
		Me.Close_Button.Cursor = System.Windows.Forms.Cursors.Default
		Me.Close_Button.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Close_Button.Location = New System.Drawing.Point(272, 203)
		Me.Close_Button.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
		Me.Close_Button.Name = "Close_Button"
		Me.Close_Button.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Close_Button.Size = New System.Drawing.Size(94, 31)
		Me.Close_Button.TabIndex = 15
		Me.Close_Button.Text = "OK"
		Me.Close_Button.UseVisualStyleBackColor = false
		'
		'Frame2
		'
		Me.Frame2.BackColor = System.Drawing.SystemColors.Control
		Me.Frame2.Controls.Add(Me.setMin)
		Me.Frame2.Controls.Add(Me.setHour)
		Me.Frame2.Controls.Add(Me.Option5)
		Me.Frame2.Controls.Add(Me.Option4)
		Me.Frame2.Controls.Add(Me.Option3)
		Me.Frame2.Controls.Add(Me.intervalVal)
		Me.Frame2.Controls.Add(Me.Label9)
		Me.Frame2.Controls.Add(Me.Label5)
		Me.Frame2.Controls.Add(Me.Label4)
		Me.Frame2.Controls.Add(Me.Label3)
		Me.Frame2.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Frame2.Location = New System.Drawing.Point(19, 19)
		Me.Frame2.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
		Me.Frame2.Name = "Frame2"
		Me.Frame2.Padding = New System.Windows.Forms.Padding(3, 4, 3, 4)
		Me.Frame2.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Frame2.Size = New System.Drawing.Size(449, 176)
		Me.Frame2.TabIndex = 17
		Me.Frame2.TabStop = false
		Me.Frame2.Text = "自動接続の設定"
		'
		'setMin
		'
		Me.setMin.FormattingEnabled = true
		Me.setMin.Items.AddRange(New Object() {"0", "1", "2", "3", "4", "5", "6", "7", "8", "9", "10", "11", "12", "13", "14", "15", "16", "17", "18", "19", "20", "21", "22", "23", "24", "25", "26", "27", "28", "29", "30", "31", "32", "33", "34", "35", "36", "37", "38", "39", "40", "41", "42", "43", "44", "45", "46", "47", "48", "49", "50", "51", "52", "53", "54", "55", "56", "57", "58", "59"})
		Me.setMin.Location = New System.Drawing.Point(353, 136)
		Me.setMin.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
		Me.setMin.Name = "setMin"
		Me.setMin.Size = New System.Drawing.Size(52, 23)
		Me.setMin.TabIndex = 21
		'
		'setHour
		'
		Me.setHour.FormattingEnabled = true
		Me.setHour.Items.AddRange(New Object() {"7", "8", "9", "10", "11", "12", "13", "14", "15", "16", "17", "18", "19", "20", "21", "22", "23", "0", "1", "2", "3", "4", "5", "6"})
		Me.setHour.Location = New System.Drawing.Point(262, 134)
		Me.setHour.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
		Me.setHour.MaxDropDownItems = 24
		Me.setHour.Name = "setHour"
		Me.setHour.Size = New System.Drawing.Size(55, 23)
		Me.setHour.TabIndex = 20
		'
		'Option5
		'
		Me.Option5.BackColor = System.Drawing.SystemColors.Control
		Me.Option5.Cursor = System.Windows.Forms.Cursors.Default
		Me.Option5.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Option5.Location = New System.Drawing.Point(28, 134)
		Me.Option5.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
		Me.Option5.Name = "Option5"
		Me.Option5.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Option5.Size = New System.Drawing.Size(241, 21)
		Me.Option5.TabIndex = 7
		Me.Option5.TabStop = true
		Me.Option5.Text = "　毎日指定した時刻にメールを確認"
		Me.Option5.UseVisualStyleBackColor = false
		'
		'Option4
		'
		Me.Option4.BackColor = System.Drawing.SystemColors.Control
		Me.Option4.Cursor = System.Windows.Forms.Cursors.Default
		Me.Option4.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Option4.Location = New System.Drawing.Point(28, 94)
		Me.Option4.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
		Me.Option4.Name = "Option4"
		Me.Option4.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Option4.Size = New System.Drawing.Size(209, 21)
		Me.Option4.TabIndex = 5
		Me.Option4.TabStop = true
		Me.Option4.Text = "　指定した間隔でメールを確認"
		Me.Option4.UseVisualStyleBackColor = false
		'
		'Option3
		'
		Me.Option3.BackColor = System.Drawing.SystemColors.Control
		Me.Option3.Cursor = System.Windows.Forms.Cursors.Default
		Me.Option3.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Option3.Location = New System.Drawing.Point(28, 52)
		Me.Option3.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
		Me.Option3.Name = "Option3"
		Me.Option3.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Option3.Size = New System.Drawing.Size(199, 21)
		Me.Option3.TabIndex = 4
		Me.Option3.TabStop = true
		Me.Option3.Text = "　自動接続を行わない"
		Me.Option3.UseVisualStyleBackColor = false
		'
		'intervalVal
		'
		Me.intervalVal.AcceptsReturn = true
		Me.intervalVal.BackColor = System.Drawing.SystemColors.Window
		Me.intervalVal.Cursor = System.Windows.Forms.Cursors.IBeam
		Me.intervalVal.ForeColor = System.Drawing.SystemColors.WindowText
		Me.intervalVal.ImeMode = System.Windows.Forms.ImeMode.Disable
		Me.intervalVal.Location = New System.Drawing.Point(280, 94)
		Me.intervalVal.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
		Me.intervalVal.MaxLength = 0
		Me.intervalVal.Name = "intervalVal"
		Me.intervalVal.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.intervalVal.Size = New System.Drawing.Size(38, 23)
		Me.intervalVal.TabIndex = 6
		Me.intervalVal.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
		'
		'Label9
		'
		Me.Label9.BackColor = System.Drawing.SystemColors.Control
		Me.Label9.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label9.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label9.Location = New System.Drawing.Point(19, 25)
		Me.Label9.Name = "Label9"
		Me.Label9.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label9.Size = New System.Drawing.Size(421, 21)
		Me.Label9.TabIndex = 19
		Me.Label9.Text = "メール確認を行なう方法を選択し時間を指定してください。"
		'
		'Label5
		'
		Me.Label5.BackColor = System.Drawing.SystemColors.Control
		Me.Label5.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label5.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label5.Location = New System.Drawing.Point(413, 136)
		Me.Label5.Name = "Label5"
		Me.Label5.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label5.Size = New System.Drawing.Size(20, 21)
		Me.Label5.TabIndex = 17
		Me.Label5.Text = "分"
		'
		'Label4
		'
		Me.Label4.BackColor = System.Drawing.SystemColors.Control
		Me.Label4.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label4.Location = New System.Drawing.Point(327, 136)
		Me.Label4.Name = "Label4"
		Me.Label4.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label4.Size = New System.Drawing.Size(20, 21)
		Me.Label4.TabIndex = 16
		Me.Label4.Text = "時"
		'
		'Label3
		'
		Me.Label3.BackColor = System.Drawing.SystemColors.Control
		Me.Label3.Cursor = System.Windows.Forms.Cursors.Default
		Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
		Me.Label3.Location = New System.Drawing.Point(327, 94)
		Me.Label3.Name = "Label3"
		Me.Label3.RightToLeft = System.Windows.Forms.RightToLeft.No
		Me.Label3.Size = New System.Drawing.Size(38, 21)
		Me.Label3.TabIndex = 15
		Me.Label3.Text = "分毎"
		'
		'FConn
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(7!, 15!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(507, 253)
		Me.Controls.Add(Me.Cancel_Button)
		Me.Controls.Add(Me.Close_Button)
		Me.Controls.Add(Me.Frame2)
		Me.Font = New System.Drawing.Font("Meiryo UI", 9!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128,Byte))
		Me.Icon = CType(resources.GetObject("$this.Icon"),System.Drawing.Icon)
		Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
		Me.Name = "FConn"
		Me.Text = "接続"
		Me.Frame2.ResumeLayout(false)
		Me.Frame2.PerformLayout
		Me.ResumeLayout(false)

End Sub
#End Region
End Class
