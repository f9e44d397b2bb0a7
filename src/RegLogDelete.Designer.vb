<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RegLogDelete
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.LogCheck1 = New System.Windows.Forms.CheckBox()
        Me.LogDays1 = New System.Windows.Forms.NumericUpDown()
        Me.LogCheck2 = New System.Windows.Forms.CheckBox()
        Me.LogDays2 = New System.Windows.Forms.NumericUpDown()
        Me.LogCheck3 = New System.Windows.Forms.CheckBox()
        Me.LogDays3 = New System.Windows.Forms.NumericUpDown()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        CType(Me.LogDays1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LogDays2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LogDays3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(14, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(340, 15)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "起動時に、保存日数を過ぎたログを削除します。"
        '
        'LogCheck1
        '
        Me.LogCheck1.AutoSize = True
        Me.LogCheck1.Location = New System.Drawing.Point(17, 47)
        Me.LogCheck1.Name = "LogCheck1"
        Me.LogCheck1.Size = New System.Drawing.Size(130, 19)
        Me.LogCheck1.TabIndex = 1
        Me.LogCheck1.Text = "イベントログ"
        Me.LogCheck1.UseVisualStyleBackColor = True
        '
        'LogDays1
        '
        Me.LogDays1.Location = New System.Drawing.Point(160, 45)
        Me.LogDays1.Maximum = New Decimal(New Integer() {9999, 0, 0, 0})
        Me.LogDays1.Name = "LogDays1"
        Me.LogDays1.Size = New System.Drawing.Size(70, 23)
        Me.LogDays1.TabIndex = 2
        Me.LogDays1.Value = New Decimal(New Integer() {30, 0, 0, 0})
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(236, 48)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(90, 15)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "日間保存"
        '
        'LogCheck2
        '
        Me.LogCheck2.AutoSize = True
        Me.LogCheck2.Location = New System.Drawing.Point(17, 79)
        Me.LogCheck2.Name = "LogCheck2"
        Me.LogCheck2.Size = New System.Drawing.Size(130, 19)
        Me.LogCheck2.TabIndex = 4
        Me.LogCheck2.Text = "受信ログ"
        Me.LogCheck2.UseVisualStyleBackColor = True
        '
        'LogDays2
        '
        Me.LogDays2.Location = New System.Drawing.Point(160, 77)
        Me.LogDays2.Maximum = New Decimal(New Integer() {9999, 0, 0, 0})
        Me.LogDays2.Name = "LogDays2"
        Me.LogDays2.Size = New System.Drawing.Size(70, 23)
        Me.LogDays2.TabIndex = 5
        Me.LogDays2.Value = New Decimal(New Integer() {30, 0, 0, 0})
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(236, 80)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(90, 15)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "日間保存"
        '
        'LogCheck3
        '
        Me.LogCheck3.AutoSize = True
        Me.LogCheck3.Location = New System.Drawing.Point(17, 111)
        Me.LogCheck3.Name = "LogCheck3"
        Me.LogCheck3.Size = New System.Drawing.Size(130, 19)
        Me.LogCheck3.TabIndex = 7
        Me.LogCheck3.Text = "エラーログ"
        Me.LogCheck3.UseVisualStyleBackColor = True
        '
        'LogDays3
        '
        Me.LogDays3.Location = New System.Drawing.Point(160, 109)
        Me.LogDays3.Maximum = New Decimal(New Integer() {9999, 0, 0, 0})
        Me.LogDays3.Name = "LogDays3"
        Me.LogDays3.Size = New System.Drawing.Size(70, 23)
        Me.LogDays3.TabIndex = 8
        Me.LogDays3.Value = New Decimal(New Integer() {30, 0, 0, 0})
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(14, 143)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(340, 15)
        Me.Label4.TabIndex = 9
        Me.Label4.Text = "チェックしないログは削除しません。"
        '
        'OK_Button
        '
        Me.OK_Button.Location = New System.Drawing.Point(179, 174)
        Me.OK_Button.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(85, 26)
        Me.OK_Button.TabIndex = 10
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(270, 174)
        Me.Cancel_Button.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(85, 26)
        Me.Cancel_Button.TabIndex = 11
        Me.Cancel_Button.Text = "キャンセル"
        '
        'RegLogDelete
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(372, 216)
        Me.Controls.Add(Me.Cancel_Button)
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.LogDays3)
        Me.Controls.Add(Me.LogCheck3)
        Me.Controls.Add(Me.LogDays2)
        Me.Controls.Add(Me.LogCheck2)
        Me.Controls.Add(Me.LogDays1)
        Me.Controls.Add(Me.LogCheck1)
        Me.Controls.Add(Me.Label1)
        Me.Font = New System.Drawing.Font("Meiryo UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "RegLogDelete"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ログ削除ルール設定"
        CType(Me.LogDays1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LogDays2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LogDays3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents LogCheck1 As System.Windows.Forms.CheckBox
    Friend WithEvents LogDays1 As System.Windows.Forms.NumericUpDown
    Friend WithEvents LogCheck2 As System.Windows.Forms.CheckBox
    Friend WithEvents LogDays2 As System.Windows.Forms.NumericUpDown
    Friend WithEvents LogCheck3 As System.Windows.Forms.CheckBox
    Friend WithEvents LogDays3 As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
End Class
