<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FMailDel
#Region "Windows フォーム デザイナで生成されたコード "
    <System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
        MyBase.New()
        'この呼び出しは、Windows フォーム デザイナで必要です。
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
    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    Public WithEvents SelectPOP3Port As System.Windows.Forms.TextBox
    Public WithEvents SelectPassword As System.Windows.Forms.TextBox
    Public WithEvents SelectAPOP As System.Windows.Forms.TextBox
    Public WithEvents SelectAccount As System.Windows.Forms.TextBox
    Public WithEvents c As System.Windows.Forms.TextBox
    Public WithEvents _MailHeaderList_ColumnHeader_1 As System.Windows.Forms.ColumnHeader
    Public WithEvents _MailHeaderList_ColumnHeader_2 As System.Windows.Forms.ColumnHeader
    Public WithEvents _MailHeaderList_ColumnHeader_3 As System.Windows.Forms.ColumnHeader
    Public WithEvents _MailHeaderList_ColumnHeader_4 As System.Windows.Forms.ColumnHeader
    Public WithEvents _MailHeaderList_ColumnHeader_5 As System.Windows.Forms.ColumnHeader
    Public WithEvents _MailHeaderList_ColumnHeader_6 As System.Windows.Forms.ColumnHeader
    Public WithEvents _MailHeaderList_ColumnHeader_7 As System.Windows.Forms.ColumnHeader
    Public WithEvents _MailHeaderList_ColumnHeader_8 As System.Windows.Forms.ColumnHeader
    Public WithEvents _MailHeaderList_ColumnHeader_9 As System.Windows.Forms.ColumnHeader
    Public WithEvents _MailHeaderList_ColumnHeader_10 As System.Windows.Forms.ColumnHeader
    Public WithEvents MailHeaderList As System.Windows.Forms.ListView
    Public WithEvents Timer1 As System.Windows.Forms.Timer
    Public WithEvents txtHonbun As System.Windows.Forms.TextBox
    Public WithEvents POP3Port_Label As System.Windows.Forms.Label
    Public WithEvents Password_Label As System.Windows.Forms.Label
    Public WithEvents APOP_Label As System.Windows.Forms.Label
    Public WithEvents POP3Server_Label As System.Windows.Forms.Label
    Public WithEvents AccountLabel As System.Windows.Forms.Label
    Public WithEvents lblInfo As System.Windows.Forms.Label
    Public WithEvents mnuExportText As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuExit As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuFile As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuConnectStart As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuStop As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuConnect As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents MainMenu1 As System.Windows.Forms.MenuStrip
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripLabel1 As System.Windows.Forms.ToolStripLabel
    Friend WithEvents SelectRule As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButton3 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButton4 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButton2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SelectPOPSSL As System.Windows.Forms.TextBox
    Public WithEvents SelectID As System.Windows.Forms.TextBox
    Public WithEvents ID_Label As System.Windows.Forms.Label
    Public WithEvents POPSSL_Label As System.Windows.Forms.Label
    Public CommonDialog1Save As System.Windows.Forms.SaveFileDialog
    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FMailDel))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.CommonDialog1Save = New System.Windows.Forms.SaveFileDialog()
        Me.SelectPOP3Port = New System.Windows.Forms.TextBox()
        Me.SelectPassword = New System.Windows.Forms.TextBox()
        Me.SelectAPOP = New System.Windows.Forms.TextBox()
        Me.SelectAccount = New System.Windows.Forms.TextBox()
        Me.c = New System.Windows.Forms.TextBox()
        Me.MailHeaderList = New System.Windows.Forms.ListView()
        Me._MailHeaderList_ColumnHeader_1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me._MailHeaderList_ColumnHeader_2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me._MailHeaderList_ColumnHeader_3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me._MailHeaderList_ColumnHeader_4 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me._MailHeaderList_ColumnHeader_5 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me._MailHeaderList_ColumnHeader_6 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me._MailHeaderList_ColumnHeader_7 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me._MailHeaderList_ColumnHeader_8 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me._MailHeaderList_ColumnHeader_9 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me._MailHeaderList_ColumnHeader_10 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.txtHonbun = New System.Windows.Forms.TextBox()
        Me.POP3Port_Label = New System.Windows.Forms.Label()
        Me.Password_Label = New System.Windows.Forms.Label()
        Me.APOP_Label = New System.Windows.Forms.Label()
        Me.POP3Server_Label = New System.Windows.Forms.Label()
        Me.AccountLabel = New System.Windows.Forms.Label()
        Me.lblInfo = New System.Windows.Forms.Label()
        Me.MainMenu1 = New System.Windows.Forms.MenuStrip()
        Me.mnuFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuExportText = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuExit = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuConnect = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuConnectStart = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuStop = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripLabel1 = New System.Windows.Forms.ToolStripLabel()
        Me.SelectRule = New System.Windows.Forms.ToolStripComboBox()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton1 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton2 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton3 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton4 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.SelectPOPSSL = New System.Windows.Forms.TextBox()
        Me.SelectID = New System.Windows.Forms.TextBox()
        Me.ID_Label = New System.Windows.Forms.Label()
        Me.POPSSL_Label = New System.Windows.Forms.Label()
        Me.MainMenu1.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'SelectPOP3Port
        '
        Me.SelectPOP3Port.AcceptsReturn = True
        Me.SelectPOP3Port.BackColor = System.Drawing.SystemColors.Control
        Me.SelectPOP3Port.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.SelectPOP3Port.Font = New System.Drawing.Font("Meiryo UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.SelectPOP3Port.ForeColor = System.Drawing.SystemColors.WindowText
        Me.SelectPOP3Port.Location = New System.Drawing.Point(769, 528)
        Me.SelectPOP3Port.MaxLength = 0
        Me.SelectPOP3Port.Name = "SelectPOP3Port"
        Me.SelectPOP3Port.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.SelectPOP3Port.Size = New System.Drawing.Size(33, 23)
        Me.SelectPOP3Port.TabIndex = 15
        '
        'SelectPassword
        '
        Me.SelectPassword.AcceptsReturn = True
        Me.SelectPassword.BackColor = System.Drawing.SystemColors.Control
        Me.SelectPassword.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.SelectPassword.Font = New System.Drawing.Font("Meiryo UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.SelectPassword.ForeColor = System.Drawing.SystemColors.WindowText
        Me.SelectPassword.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.SelectPassword.Location = New System.Drawing.Point(769, 500)
        Me.SelectPassword.MaxLength = 0
        Me.SelectPassword.Name = "SelectPassword"
        Me.SelectPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.SelectPassword.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.SelectPassword.Size = New System.Drawing.Size(97, 23)
        Me.SelectPassword.TabIndex = 14
        '
        'SelectAPOP
        '
        Me.SelectAPOP.AcceptsReturn = True
        Me.SelectAPOP.BackColor = System.Drawing.SystemColors.Control
        Me.SelectAPOP.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.SelectAPOP.Font = New System.Drawing.Font("Meiryo UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.SelectAPOP.ForeColor = System.Drawing.SystemColors.WindowText
        Me.SelectAPOP.Location = New System.Drawing.Point(768, 555)
        Me.SelectAPOP.MaxLength = 0
        Me.SelectAPOP.Name = "SelectAPOP"
        Me.SelectAPOP.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.SelectAPOP.Size = New System.Drawing.Size(49, 23)
        Me.SelectAPOP.TabIndex = 13
        '
        'SelectAccount
        '
        Me.SelectAccount.AcceptsReturn = True
        Me.SelectAccount.BackColor = System.Drawing.SystemColors.Control
        Me.SelectAccount.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.SelectAccount.Font = New System.Drawing.Font("Meiryo UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.SelectAccount.ForeColor = System.Drawing.SystemColors.WindowText
        Me.SelectAccount.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.SelectAccount.Location = New System.Drawing.Point(768, 472)
        Me.SelectAccount.MaxLength = 0
        Me.SelectAccount.Name = "SelectAccount"
        Me.SelectAccount.ReadOnly = True
        Me.SelectAccount.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.SelectAccount.Size = New System.Drawing.Size(161, 23)
        Me.SelectAccount.TabIndex = 12
        Me.SelectAccount.TabStop = False
        '
        'c
        '
        Me.c.AcceptsReturn = True
        Me.c.BackColor = System.Drawing.SystemColors.Control
        Me.c.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.c.Font = New System.Drawing.Font("Meiryo UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.c.ForeColor = System.Drawing.SystemColors.WindowText
        Me.c.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.c.Location = New System.Drawing.Point(768, 448)
        Me.c.MaxLength = 0
        Me.c.Name = "c"
        Me.c.ReadOnly = True
        Me.c.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.c.Size = New System.Drawing.Size(161, 23)
        Me.c.TabIndex = 11
        Me.c.TabStop = False
        '
        'MailHeaderList
        '
        Me.MailHeaderList.BackColor = System.Drawing.SystemColors.Window
        Me.MailHeaderList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me._MailHeaderList_ColumnHeader_1, Me._MailHeaderList_ColumnHeader_2, Me._MailHeaderList_ColumnHeader_3, Me._MailHeaderList_ColumnHeader_4, Me._MailHeaderList_ColumnHeader_5, Me._MailHeaderList_ColumnHeader_6, Me._MailHeaderList_ColumnHeader_7, Me._MailHeaderList_ColumnHeader_8, Me._MailHeaderList_ColumnHeader_9, Me._MailHeaderList_ColumnHeader_10})
        Me.MailHeaderList.Font = New System.Drawing.Font("Meiryo UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.MailHeaderList.ForeColor = System.Drawing.SystemColors.WindowText
        Me.MailHeaderList.FullRowSelect = True
        Me.MailHeaderList.LabelEdit = True
        Me.MailHeaderList.LabelWrap = False
        Me.MailHeaderList.Location = New System.Drawing.Point(0, 74)
        Me.MailHeaderList.Name = "MailHeaderList"
        Me.MailHeaderList.Size = New System.Drawing.Size(1008, 257)
        Me.MailHeaderList.TabIndex = 8
        Me.MailHeaderList.UseCompatibleStateImageBehavior = False
        Me.MailHeaderList.View = System.Windows.Forms.View.Details
        '
        '_MailHeaderList_ColumnHeader_1
        '
        Me._MailHeaderList_ColumnHeader_1.Text = "ID"
        Me._MailHeaderList_ColumnHeader_1.Width = 59
        '
        '_MailHeaderList_ColumnHeader_2
        '
        Me._MailHeaderList_ColumnHeader_2.Text = "From"
        Me._MailHeaderList_ColumnHeader_2.Width = 412
        '
        '_MailHeaderList_ColumnHeader_3
        '
        Me._MailHeaderList_ColumnHeader_3.Text = "Subject"
        Me._MailHeaderList_ColumnHeader_3.Width = 647
        '
        '_MailHeaderList_ColumnHeader_4
        '
        Me._MailHeaderList_ColumnHeader_4.Text = "Date"
        Me._MailHeaderList_ColumnHeader_4.Width = 265
        '
        '_MailHeaderList_ColumnHeader_5
        '
        Me._MailHeaderList_ColumnHeader_5.Text = "Type"
        Me._MailHeaderList_ColumnHeader_5.Width = 177
        '
        '_MailHeaderList_ColumnHeader_6
        '
        Me._MailHeaderList_ColumnHeader_6.Text = "Size"
        Me._MailHeaderList_ColumnHeader_6.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me._MailHeaderList_ColumnHeader_6.Width = 83
        '
        '_MailHeaderList_ColumnHeader_7
        '
        Me._MailHeaderList_ColumnHeader_7.Text = "Character Code"
        Me._MailHeaderList_ColumnHeader_7.Width = 170
        '
        '_MailHeaderList_ColumnHeader_8
        '
        Me._MailHeaderList_ColumnHeader_8.Text = "SortID"
        Me._MailHeaderList_ColumnHeader_8.Width = 0
        '
        '_MailHeaderList_ColumnHeader_9
        '
        Me._MailHeaderList_ColumnHeader_9.Text = "SortSize"
        Me._MailHeaderList_ColumnHeader_9.Width = 0
        '
        '_MailHeaderList_ColumnHeader_10
        '
        Me._MailHeaderList_ColumnHeader_10.Text = "Encoding"
        Me._MailHeaderList_ColumnHeader_10.Width = 170
        '
        'Timer1
        '
        Me.Timer1.Interval = 1
        '
        'txtHonbun
        '
        Me.txtHonbun.AcceptsReturn = True
        Me.txtHonbun.BackColor = System.Drawing.SystemColors.Window
        Me.txtHonbun.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtHonbun.Font = New System.Drawing.Font("Meiryo UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.txtHonbun.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtHonbun.Location = New System.Drawing.Point(0, 327)
        Me.txtHonbun.MaxLength = 0
        Me.txtHonbun.Multiline = True
        Me.txtHonbun.Name = "txtHonbun"
        Me.txtHonbun.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtHonbun.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtHonbun.Size = New System.Drawing.Size(657, 293)
        Me.txtHonbun.TabIndex = 3
        Me.txtHonbun.TabStop = False
        Me.txtHonbun.WordWrap = False
        '
        'POP3Port_Label
        '
        Me.POP3Port_Label.BackColor = System.Drawing.SystemColors.Control
        Me.POP3Port_Label.Cursor = System.Windows.Forms.Cursors.Default
        Me.POP3Port_Label.Font = New System.Drawing.Font("Meiryo UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.POP3Port_Label.ForeColor = System.Drawing.SystemColors.ControlText
        Me.POP3Port_Label.Location = New System.Drawing.Point(663, 532)
        Me.POP3Port_Label.Name = "POP3Port_Label"
        Me.POP3Port_Label.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.POP3Port_Label.Size = New System.Drawing.Size(96, 19)
        Me.POP3Port_Label.TabIndex = 18
        Me.POP3Port_Label.Text = "POP3Port"
        Me.POP3Port_Label.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Password_Label
        '
        Me.Password_Label.BackColor = System.Drawing.SystemColors.Control
        Me.Password_Label.Cursor = System.Windows.Forms.Cursors.Default
        Me.Password_Label.Font = New System.Drawing.Font("Meiryo UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Password_Label.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Password_Label.Location = New System.Drawing.Point(663, 504)
        Me.Password_Label.Name = "Password_Label"
        Me.Password_Label.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Password_Label.Size = New System.Drawing.Size(96, 19)
        Me.Password_Label.TabIndex = 17
        Me.Password_Label.Text = "Password"
        Me.Password_Label.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'APOP_Label
        '
        Me.APOP_Label.BackColor = System.Drawing.SystemColors.Control
        Me.APOP_Label.Cursor = System.Windows.Forms.Cursors.Default
        Me.APOP_Label.Font = New System.Drawing.Font("Meiryo UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.APOP_Label.ForeColor = System.Drawing.SystemColors.ControlText
        Me.APOP_Label.Location = New System.Drawing.Point(663, 559)
        Me.APOP_Label.Name = "APOP_Label"
        Me.APOP_Label.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.APOP_Label.Size = New System.Drawing.Size(96, 19)
        Me.APOP_Label.TabIndex = 16
        Me.APOP_Label.Text = "APOP"
        Me.APOP_Label.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'POP3Server_Label
        '
        Me.POP3Server_Label.BackColor = System.Drawing.SystemColors.Control
        Me.POP3Server_Label.Cursor = System.Windows.Forms.Cursors.Default
        Me.POP3Server_Label.Font = New System.Drawing.Font("Meiryo UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.POP3Server_Label.ForeColor = System.Drawing.SystemColors.ControlText
        Me.POP3Server_Label.Location = New System.Drawing.Point(663, 448)
        Me.POP3Server_Label.Name = "POP3Server_Label"
        Me.POP3Server_Label.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.POP3Server_Label.Size = New System.Drawing.Size(96, 19)
        Me.POP3Server_Label.TabIndex = 6
        Me.POP3Server_Label.Text = "POP3Server"
        Me.POP3Server_Label.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'AccountLabel
        '
        Me.AccountLabel.BackColor = System.Drawing.SystemColors.Control
        Me.AccountLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.AccountLabel.Font = New System.Drawing.Font("Meiryo UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.AccountLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.AccountLabel.Location = New System.Drawing.Point(663, 472)
        Me.AccountLabel.Name = "AccountLabel"
        Me.AccountLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.AccountLabel.Size = New System.Drawing.Size(96, 19)
        Me.AccountLabel.TabIndex = 5
        Me.AccountLabel.Text = "Account"
        Me.AccountLabel.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblInfo
        '
        Me.lblInfo.BackColor = System.Drawing.SystemColors.Control
        Me.lblInfo.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblInfo.Font = New System.Drawing.Font("Meiryo UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblInfo.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblInfo.Location = New System.Drawing.Point(688, 416)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblInfo.Size = New System.Drawing.Size(259, 17)
        Me.lblInfo.TabIndex = 4
        '
        'MainMenu1
        '
        Me.MainMenu1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFile, Me.mnuConnect})
        Me.MainMenu1.Location = New System.Drawing.Point(0, 0)
        Me.MainMenu1.Name = "MainMenu1"
        Me.MainMenu1.Size = New System.Drawing.Size(1052, 26)
        Me.MainMenu1.TabIndex = 20
        '
        'mnuFile
        '
        Me.mnuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuExportText, Me.mnuExit})
        Me.mnuFile.Name = "mnuFile"
        Me.mnuFile.Size = New System.Drawing.Size(85, 22)
        Me.mnuFile.Text = "ファイル(&F)"
        '
        'mnuExportText
        '
        Me.mnuExportText.Name = "mnuExportText"
        Me.mnuExportText.Size = New System.Drawing.Size(165, 22)
        Me.mnuExportText.Text = "テキスト出力(&E)"
        '
        'mnuExit
        '
        Me.mnuExit.Name = "mnuExit"
        Me.mnuExit.Size = New System.Drawing.Size(165, 22)
        Me.mnuExit.Text = "閉じる(&X)"
        '
        'mnuConnect
        '
        Me.mnuConnect.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuConnectStart, Me.mnuStop})
        Me.mnuConnect.Name = "mnuConnect"
        Me.mnuConnect.Size = New System.Drawing.Size(62, 22)
        Me.mnuConnect.Text = "接続(&C)"
        '
        'mnuConnectStart
        '
        Me.mnuConnectStart.Name = "mnuConnectStart"
        Me.mnuConnectStart.Size = New System.Drawing.Size(191, 22)
        Me.mnuConnectStart.Text = "ヘッダー一覧取得(&H)"
        '
        'mnuStop
        '
        Me.mnuStop.Name = "mnuStop"
        Me.mnuStop.Size = New System.Drawing.Size(191, 22)
        Me.mnuStop.Text = "接続中止(&S)"
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripLabel1, Me.SelectRule, Me.ToolStripSeparator1, Me.ToolStripButton1, Me.ToolStripSeparator2, Me.ToolStripButton2, Me.ToolStripSeparator5, Me.ToolStripButton3, Me.ToolStripSeparator3, Me.ToolStripButton4, Me.ToolStripSeparator4})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 26)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(1052, 26)
        Me.ToolStrip1.TabIndex = 21
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'ToolStripLabel1
        '
        Me.ToolStripLabel1.Name = "ToolStripLabel1"
        Me.ToolStripLabel1.Size = New System.Drawing.Size(104, 23)
        Me.ToolStripLabel1.Text = "受信メール設定名"
        '
        'SelectRule
        '
        Me.SelectRule.MaxDropDownItems = 20
        Me.SelectRule.Name = "SelectRule"
        Me.SelectRule.Size = New System.Drawing.Size(250, 26)
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 26)
        '
        'ToolStripButton1
        '
        Me.ToolStripButton1.Image = My.Resources.Resources.header
        Me.ToolStripButton1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton1.Name = "ToolStripButton1"
        Me.ToolStripButton1.Size = New System.Drawing.Size(124, 23)
        Me.ToolStripButton1.Text = "ヘッダー一覧取得"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 26)
        '
        'ToolStripButton2
        '
        Me.ToolStripButton2.Image = My.Resources.Resources.text
        Me.ToolStripButton2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton2.Name = "ToolStripButton2"
        Me.ToolStripButton2.Size = New System.Drawing.Size(76, 23)
        Me.ToolStripButton2.Text = "本文表示"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(6, 26)
        '
        'ToolStripButton3
        '
        Me.ToolStripButton3.Image = My.Resources.Resources.stopping
        Me.ToolStripButton3.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton3.Name = "ToolStripButton3"
        Me.ToolStripButton3.Size = New System.Drawing.Size(76, 23)
        Me.ToolStripButton3.Text = "接続中止"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 26)
        '
        'ToolStripButton4
        '
        Me.ToolStripButton4.Image = My.Resources.Resources.delete
        Me.ToolStripButton4.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton4.Name = "ToolStripButton4"
        Me.ToolStripButton4.Size = New System.Drawing.Size(52, 23)
        Me.ToolStripButton4.Text = "削除"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 26)
        '
        'SelectPOPSSL
        '
        Me.SelectPOPSSL.BackColor = System.Drawing.SystemColors.Control
        Me.SelectPOPSSL.Font = New System.Drawing.Font("Meiryo UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.SelectPOPSSL.Location = New System.Drawing.Point(768, 582)
        Me.SelectPOPSSL.Name = "SelectPOPSSL"
        Me.SelectPOPSSL.Size = New System.Drawing.Size(48, 23)
        Me.SelectPOPSSL.TabIndex = 23
        '
        'SelectID
        '
        Me.SelectID.AcceptsReturn = True
        Me.SelectID.BackColor = System.Drawing.SystemColors.Control
        Me.SelectID.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.SelectID.Font = New System.Drawing.Font("Meiryo UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.SelectID.ForeColor = System.Drawing.SystemColors.WindowText
        Me.SelectID.Location = New System.Drawing.Point(768, 609)
        Me.SelectID.MaxLength = 0
        Me.SelectID.Name = "SelectID"
        Me.SelectID.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.SelectID.Size = New System.Drawing.Size(49, 23)
        Me.SelectID.TabIndex = 24
        Me.SelectID.Visible = False
        '
        'ID_Label
        '
        Me.ID_Label.BackColor = System.Drawing.SystemColors.Control
        Me.ID_Label.Cursor = System.Windows.Forms.Cursors.Default
        Me.ID_Label.Font = New System.Drawing.Font("Meiryo UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.ID_Label.ForeColor = System.Drawing.SystemColors.ControlText
        Me.ID_Label.Location = New System.Drawing.Point(663, 613)
        Me.ID_Label.Name = "ID_Label"
        Me.ID_Label.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ID_Label.Size = New System.Drawing.Size(96, 19)
        Me.ID_Label.TabIndex = 25
        Me.ID_Label.Text = "ID"
        Me.ID_Label.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.ID_Label.Visible = False
        '
        'POPSSL_Label
        '
        Me.POPSSL_Label.BackColor = System.Drawing.SystemColors.Control
        Me.POPSSL_Label.Cursor = System.Windows.Forms.Cursors.Default
        Me.POPSSL_Label.Font = New System.Drawing.Font("Meiryo UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.POPSSL_Label.ForeColor = System.Drawing.SystemColors.ControlText
        Me.POPSSL_Label.Location = New System.Drawing.Point(663, 586)
        Me.POPSSL_Label.Name = "POPSSL_Label"
        Me.POPSSL_Label.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.POPSSL_Label.Size = New System.Drawing.Size(96, 19)
        Me.POPSSL_Label.TabIndex = 26
        Me.POPSSL_Label.Text = "POP over SSL"
        Me.POPSSL_Label.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'FMailDel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(1052, 706)
        Me.Controls.Add(Me.POPSSL_Label)
        Me.Controls.Add(Me.SelectID)
        Me.Controls.Add(Me.ID_Label)
        Me.Controls.Add(Me.SelectPOPSSL)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.SelectPOP3Port)
        Me.Controls.Add(Me.SelectPassword)
        Me.Controls.Add(Me.SelectAPOP)
        Me.Controls.Add(Me.SelectAccount)
        Me.Controls.Add(Me.c)
        Me.Controls.Add(Me.MailHeaderList)
        Me.Controls.Add(Me.txtHonbun)
        Me.Controls.Add(Me.POP3Port_Label)
        Me.Controls.Add(Me.Password_Label)
        Me.Controls.Add(Me.APOP_Label)
        Me.Controls.Add(Me.POP3Server_Label)
        Me.Controls.Add(Me.AccountLabel)
        Me.Controls.Add(Me.lblInfo)
        Me.Controls.Add(Me.MainMenu1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Location = New System.Drawing.Point(11, 57)
        Me.Name = "FMailDel"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Text = "CalvibexPRO-メールボックス保守"
        Me.MainMenu1.ResumeLayout(False)
        Me.MainMenu1.PerformLayout()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region
End Class
