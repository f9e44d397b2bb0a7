<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FConvert
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FConvert))
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.Ok_Button = New System.Windows.Forms.Button()
        Me.Refer_Button = New System.Windows.Forms.Button()
        Me.FileFolder = New System.Windows.Forms.TextBox()
        Me.FileList = New System.Windows.Forms.ListBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TargetSetting = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TargetSubject = New System.Windows.Forms.TextBox()
        Me.Convert_Button = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Cancel_Button
        '
        Me.Cancel_Button.BackColor = System.Drawing.SystemColors.Control
        Me.Cancel_Button.Cursor = System.Windows.Forms.Cursors.Default
        Me.Cancel_Button.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Cancel_Button.Location = New System.Drawing.Point(625, 389)
        Me.Cancel_Button.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Cancel_Button.Size = New System.Drawing.Size(94, 31)
        Me.Cancel_Button.TabIndex = 18
        Me.Cancel_Button.Text = "キャンセル"
        Me.Cancel_Button.UseVisualStyleBackColor = False
        '
        'Ok_Button
        '
        Me.Ok_Button.BackColor = System.Drawing.SystemColors.Control
        Me.Ok_Button.Cursor = System.Windows.Forms.Cursors.Default
        Me.Ok_Button.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Ok_Button.Location = New System.Drawing.Point(523, 389)
        Me.Ok_Button.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Ok_Button.Name = "Ok_Button"
        Me.Ok_Button.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Ok_Button.Size = New System.Drawing.Size(94, 31)
        Me.Ok_Button.TabIndex = 17
        Me.Ok_Button.Text = "OK"
        Me.Ok_Button.UseVisualStyleBackColor = False
        '
        'Refer_Button
        '
        Me.Refer_Button.Location = New System.Drawing.Point(507, 41)
        Me.Refer_Button.Name = "Refer_Button"
        Me.Refer_Button.Size = New System.Drawing.Size(51, 24)
        Me.Refer_Button.TabIndex = 19
        Me.Refer_Button.Text = "参照"
        Me.Refer_Button.UseVisualStyleBackColor = True
        '
        'FileFolder
        '
        Me.FileFolder.Location = New System.Drawing.Point(21, 43)
        Me.FileFolder.Name = "FileFolder"
        Me.FileFolder.Size = New System.Drawing.Size(480, 23)
        Me.FileFolder.TabIndex = 20
        '
        'FileList
        '
        Me.FileList.FormattingEnabled = True
        Me.FileList.ItemHeight = 15
        Me.FileList.Location = New System.Drawing.Point(21, 81)
        Me.FileList.Name = "FileList"
        Me.FileList.Size = New System.Drawing.Size(698, 229)
        Me.FileList.TabIndex = 21
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(22, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(99, 15)
        Me.Label1.TabIndex = 22
        Me.Label1.Text = "コンバート用フォルダ"
        '
        'TargetSetting
        '
        Me.TargetSetting.FormattingEnabled = True
        Me.TargetSetting.Location = New System.Drawing.Point(21, 348)
        Me.TargetSetting.Name = "TargetSetting"
        Me.TargetSetting.Size = New System.Drawing.Size(285, 23)
        Me.TargetSetting.TabIndex = 23
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(26, 328)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(95, 15)
        Me.Label2.TabIndex = 24
        Me.Label2.Text = "受信メール設定名"
        '
        'TargetSubject
        '
        Me.TargetSubject.Location = New System.Drawing.Point(19, 389)
        Me.TargetSubject.Name = "TargetSubject"
        Me.TargetSubject.Size = New System.Drawing.Size(287, 23)
        Me.TargetSubject.TabIndex = 25
        '
        'Convert_Button
        '
        Me.Convert_Button.Location = New System.Drawing.Point(614, 328)
        Me.Convert_Button.Name = "Convert_Button"
        Me.Convert_Button.Size = New System.Drawing.Size(105, 35)
        Me.Convert_Button.TabIndex = 26
        Me.Convert_Button.Text = "コンバート"
        Me.Convert_Button.UseVisualStyleBackColor = True
        '
        'FConvert
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(747, 458)
        Me.Controls.Add(Me.Convert_Button)
        Me.Controls.Add(Me.TargetSubject)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.TargetSetting)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.FileList)
        Me.Controls.Add(Me.FileFolder)
        Me.Controls.Add(Me.Refer_Button)
        Me.Controls.Add(Me.Cancel_Button)
        Me.Controls.Add(Me.Ok_Button)
        Me.Font = New System.Drawing.Font("Meiryo UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Name = "FConvert"
        Me.Text = "FConvert"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents Cancel_Button As System.Windows.Forms.Button
    Public WithEvents Ok_Button As System.Windows.Forms.Button
    Friend WithEvents Refer_Button As System.Windows.Forms.Button
    Friend WithEvents FileFolder As System.Windows.Forms.TextBox
    Friend WithEvents FileList As System.Windows.Forms.ListBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TargetSetting As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TargetSubject As System.Windows.Forms.TextBox
    Friend WithEvents Convert_Button As System.Windows.Forms.Button
End Class
