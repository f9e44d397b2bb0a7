<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DialogLicensing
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
        Me.LicenseText = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Accept_Button = New System.Windows.Forms.Button()
        Me.Refuse_Button = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 12)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(400, 15)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "ご使用の前に、下記の使用許諾契約書をよくお読みください。"
        '
        'LicenseText
        '
        Me.LicenseText.BackColor = System.Drawing.SystemColors.Window
        Me.LicenseText.Location = New System.Drawing.Point(12, 36)
        Me.LicenseText.Multiline = True
        Me.LicenseText.Name = "LicenseText"
        Me.LicenseText.ReadOnly = True
        Me.LicenseText.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.LicenseText.Size = New System.Drawing.Size(514, 260)
        Me.LicenseText.TabIndex = 1
        Me.LicenseText.TabStop = False
        Me.LicenseText.Text = "CalvibexPRO 使用許諾契約書" & vbCrLf & vbCrLf & _
            "本契約は、お客様と弊社との間で締結される、本ソフトウェア製品（以下「本製品」）の使用に関する契約です。" & _
            "お客様が本製品を使用された時点で、本契約に同意されたものとみなします。" & vbCrLf & vbCrLf & _
            "第1条（使用許諾）" & vbCrLf & _
            "弊社は、お客様に対し、本製品を1ライセンスにつき1台のコンピュータで使用する非独占的な権利を許諾します。" & _
            "Windows Serverで使用する場合は、別途サーバー用のライセンスが必要です。" & vbCrLf & vbCrLf & _
            "第2条（試用）" & vbCrLf & _
            "ライセンス登録前の本製品は、試用開始から30日間に限り評価の目的で使用することができます。" & vbCrLf & vbCrLf & _
            "第3条（禁止事項）" & vbCrLf & _
            "お客様は、本製品の複製、改変、逆コンパイル、逆アセンブル、リバースエンジニアリング、" & _
            "第三者への譲渡・貸与・再使用許諾、ならびにライセンス情報の不正な取得・使用・開示を行ってはなりません。" & vbCrLf & vbCrLf & _
            "第4条（著作権）" & vbCrLf & _
            "本製品の著作権その他の知的財産権は弊社に帰属します。" & vbCrLf & vbCrLf & _
            "第5条（免責）" & vbCrLf & _
            "弊社は、本製品の使用または使用不能により生じたいかなる損害（データの消失、業務の中断等を含みます）についても責任を負いません。" & vbCrLf & vbCrLf & _
            "第6条（契約の終了）" & vbCrLf & _
            "お客様が本契約に違反した場合、弊社は直ちに本契約を終了することができます。" & _
            "この場合、お客様は本製品を直ちに削除しなければなりません。"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 306)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(400, 15)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "契約に同意される場合は「同意する」をクリックしてください。"
        '
        'Accept_Button
        '
        Me.Accept_Button.Location = New System.Drawing.Point(318, 334)
        Me.Accept_Button.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Accept_Button.Name = "Accept_Button"
        Me.Accept_Button.Size = New System.Drawing.Size(100, 26)
        Me.Accept_Button.TabIndex = 3
        Me.Accept_Button.Text = "同意する"
        Me.Accept_Button.UseVisualStyleBackColor = True
        '
        'Refuse_Button
        '
        Me.Refuse_Button.Location = New System.Drawing.Point(426, 334)
        Me.Refuse_Button.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Refuse_Button.Name = "Refuse_Button"
        Me.Refuse_Button.Size = New System.Drawing.Size(100, 26)
        Me.Refuse_Button.TabIndex = 4
        Me.Refuse_Button.Text = "同意しない"
        Me.Refuse_Button.UseVisualStyleBackColor = True
        '
        'DialogLicensing
        '
        Me.AcceptButton = Me.Accept_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Refuse_Button
        Me.ClientSize = New System.Drawing.Size(538, 373)
        Me.Controls.Add(Me.Refuse_Button)
        Me.Controls.Add(Me.Accept_Button)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.LicenseText)
        Me.Controls.Add(Me.Label1)
        Me.Font = New System.Drawing.Font("Meiryo UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "DialogLicensing"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "CalvibexPRO 使用許諾契約"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents LicenseText As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Accept_Button As System.Windows.Forms.Button
    Friend WithEvents Refuse_Button As System.Windows.Forms.Button
End Class
