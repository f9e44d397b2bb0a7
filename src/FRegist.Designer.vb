<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FRegist
	Inherits System.Windows.Forms.Form
#Region "Windows フォーム デザイナによって生成されたコード "

	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'フォーム デザイナで必要です。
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

	'フォーム デザイナで必要です。
	Private components As System.ComponentModel.IContainer

	Private DataEnvironment1 As New ADODB.Connection
	Private regist As ADODB.Recordset
    Public WithEvents ExcelFileFlag As System.Windows.Forms.TextBox
    Public WithEvents subject As System.Windows.Forms.TextBox
    Public WithEvents Label_POP3Port As System.Windows.Forms.Label
    Public WithEvents Label_POP3Server As System.Windows.Forms.Label
    Public WithEvents Label_POP3Account As System.Windows.Forms.Label
    Public WithEvents Label_POP3PassWord As System.Windows.Forms.Label
    Public WithEvents ApopCheck As System.Windows.Forms.CheckBox
    Public WithEvents POP3Port As System.Windows.Forms.TextBox
    Public WithEvents POP3Server As System.Windows.Forms.TextBox
    Public WithEvents POP3Account As System.Windows.Forms.TextBox
    Public WithEvents POP3PassWord As System.Windows.Forms.TextBox
    Public WithEvents _SSTab1_TabPage0 As System.Windows.Forms.TabPage
    Public WithEvents Label16 As System.Windows.Forms.Label
    Public WithEvents subMode As System.Windows.Forms.TextBox
    Public WithEvents Option4 As System.Windows.Forms.RadioButton
    Public WithEvents Option3 As System.Windows.Forms.RadioButton
    Public WithEvents CollateType As System.Windows.Forms.TextBox
    Public WithEvents MarkType As System.Windows.Forms.TextBox
    Public WithEvents CollateTypeList As System.Windows.Forms.ComboBox
    Public WithEvents ReceiveMode As System.Windows.Forms.TextBox
	Friend WithEvents OpenFileDialog_SubCsv1OpenButtonButton1 As Button
    Friend WithEvents OpenFileDialog_SubCsv2OpenButtonButton2 As Button
    Friend WithEvents OpenFileDialog_CsvOpenButtonButton As Button
    Friend WithEvents OpenFileDialog_DBOpenButtonButton As Button
    Friend WithEvents SettingName As TextBox
    Friend WithEvents Label_SettingName As Label
    Friend WithEvents SSLCheck As CheckBox
    Friend WithEvents Label_Port As Label
    Friend WithEvents _SSTab1_TabPage5 As TabPage
    Friend WithEvents Label_AttachSaveFolder As Label
    Friend WithEvents OpenFolderDialog_DBOpenButtonButton As Button
    Friend WithEvents GroupBox_Attache As GroupBox
    Friend WithEvents AttachSaveField3 As ComboBox
    Friend WithEvents Label_AttachSaveField3 As Label
    Friend WithEvents AttachSaveField2 As ComboBox
    Friend WithEvents Label_AttachSaveField2 As Label
    Friend WithEvents AttachSaveField1 As ComboBox
    Friend WithEvents Label_AttachSaveField1 As Label
    Friend WithEvents AttachSaveField5 As ComboBox
    Friend WithEvents Label_AttachSaveField5 As Label
    Friend WithEvents AttachSaveField4 As ComboBox
    Friend WithEvents Label_AttachSaveField4 As Label
    Friend WithEvents _SSTab1_TabPage6 As TabPage
    Friend WithEvents Label1 As Label
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents ToolTip_FRegist As ToolTip
    Friend WithEvents Method2 As RadioButton
    Friend WithEvents Method1 As RadioButton
    Friend WithEvents Label8 As Label
    Friend WithEvents Label_FileFolder As Label
    Friend WithEvents FileFolder As TextBox
    Friend WithEvents Refer_Button As Button
    Friend WithEvents RcvMethod As TextBox
    Friend WithEvents Label_To As Label
    Friend WithEvents Label_SMTPServer As Label
    Friend WithEvents Label_From As Label
    Friend WithEvents Label_SMTPPort As Label
    Friend WithEvents Label_SMTPAccount As Label
    Friend WithEvents Label_SMTPPassWord As Label
    Friend WithEvents SendTest_Button As Button
    Friend WithEvents RM2Option As CheckBox
    Friend WithEvents Label_RM2Option As Label
    Friend WithEvents TestButton As Button
    Friend WithEvents defFileName As RichTextBox
    Friend WithEvents ExcelFileName As RichTextBox
    Friend WithEvents subExcelFileName As RichTextBox
    Friend WithEvents subExcelFileName2 As RichTextBox
    Private NotDataCnt As Byte
    Private rst As ADODB.Recordset
    Friend WithEvents AttachSaveFolder As RichTextBox
#End Region
End Class
