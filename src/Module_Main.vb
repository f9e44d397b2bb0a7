' Holds the program's shared state as public module fields and builds OLE DB and ODBC connection
' strings from it. setConnectionString reads the type flag plus the file, server, database and
' credential fields, while setConnString takes the same values as arguments. The remaining helpers
' each point the Jet provider at one support file. getExcelFieldName reads a definition file of
' name pairs into ExcelField and calls getDBInfo to copy each pair's size and type from DBField,
' so DBField and fieldNum must be loaded first. Arrays filled here are used from index 1, and
' index 0 stays empty.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Security
Imports System.Security.Cryptography
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Data.Odbc
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Net.Sockets
Imports System.DirectoryServices
Imports Microsoft.Win32
Imports System.Security.AccessControl
Imports System.Security.Principal
Imports System.Net.Security


Partial Module Module_Main

    Public Const EXE_FILE_NAME As String = "GarteRen.exe"
    Public Const MAIL_SVR_FILE_NAME As String = "bppRule.nbs"
    Public Const LOG_FILE_NAME As String = "bppLog.nbs"
    Public Const SYS_FILE_NAME As String = "bpReg.nbs"
    Public Const DEFAULT_CHARASET As String = "iso-2022-jp"
    Public Const REGPASS As String = "<REGISTRY_DB_PASSWORD>" 'アクセスパスワード
    ''' <summary>
    ''' Holds the same file name as SYS_FILE_NAME, so both constants name one file.
    ''' </summary>
    Public Const REG_FILE_NAME As String = "bpReg.nbs" 'レジストリファイル

    Public UpdateDb As Boolean

    ''' <summary>
    ''' Chooses the branch in setConnectionString and setConnString: 0 and 1 Access, 10 and 11
    ''' Excel, 20 and 21 SQL Server, 30 Oracle OLE DB, and 40 and 50 ODBC DSN. Any other value
    ''' produces an empty connection string.
    ''' </summary>
    Public dbFileTypeFlag As Short  ' DBファイルタイプフラグ

    Public MdbFileName As String
    Public tableName As String
    ''' <summary>
    ''' Trimmed and used as the Data Source when dbFileTypeFlag is 0, 1, 10 or 11.
    ''' </summary>
    Public tableFileName As String
    Public regFileName As String
    Public logFileName As String
    Public eventLogFileName As String

    Public prgDirName As String
    Public strAppDataPath As String
    Public strCommonAppDataPath As String
    Public SettingName As String
    Public ExcelFileName As String
    Public csvDefFileName As String
    Public defNbitFile As String
    Public defaultNo As Integer
    Public accountNo As Integer
    Public textFileName As String
    Public fromName As String
    Public Apop As Byte
    Public CollateFldName As String
    Public MarkFldName As String
    Public CollateType As Short
    Public strFromAddress As String
    Public MessageFldName As String
    Public HeaderFldName As String
    ''' <summary>
    ''' Put into the connection string for the Access, SQL Server login, Oracle and ODBC cases. The
    ''' Excel cases and flag 20 leave it out.
    ''' </summary>
    Public dbPassword As String
    Public MdbPwd As String
    ''' <summary>
    ''' Read as the server for flags 20 and 21, the Oracle data source for 30, and the DSN name for
    ''' 40 and 50.
    ''' </summary>
    Public ServerName As String
    Public DatabaseName As String
    Public dbUserID As String
    Public lngMailNo As Integer     ' メール一括処理時の最後のメール番号
    Public TmpMessage As String 'DB登録用メールメッセージバッファー

    Public connectName As String

    Public autoConnectMode As Short             ' 自動接続モード
    Public autoConnectTime As DateTime          ' 自動接続時間
    Public autoConnectInterval As Short         ' 自動接続間隔
    Public nextExecTime As Date                 ' 次回実行時刻

    '-------------------------------------------------------------------------------
    'ソケット通信API定義
    '-------------------------------------------------------------------------------

    Public Const FILE_ERROR As Short = 1002
    ''' <summary>
    ''' The plain and SSL streams and their received text are public module fields, so every routine
    ''' that touches them shares one connection state.
    ''' </summary>
    Public _stream As NetworkStream
    Public _recMsg As String
    Public _sslstream As SslStream
    Public _sslrecMsg As String

    Public StateValue As Short
    Public _AssemblyName As String = My.Application.Info.AssemblyName

    '///// 2006/7/18 POP3接続処理をすべてソース内に記述 Private Declaration Section

    ' 情報表示用
    '○20081210 Add SSL POP3
    Public blnSslReceive As Boolean       ' SSL受信可能かどうかの判定
    '--- ADD 2009/02/03 -----------------------------------------------------------------------------------------------------

    Public strPOP3ServerName As String                      ' アカウントに設定されたPOP3サーバ名
    Public strPop3Account As String                         ' アカウント名
    Public strPop3Password As String
    Public POP3PortNum As Short                             ' デフォルトポート番号
    Public strConvertFolder As String                       ' 変換メール保存フォルダ

    Public SendErrFlag As Boolean                           ' エラー機メール送信フラグ
    Public strFromAdd As String                             ' アカウントメールアドレス
    Public strToAdd As String                              ' エラー送信先メールアドレス
    Public strSMTPServer As String                          ' SMTPサーバ
    Public SMTPAuthFlag As Boolean                          ' SMTP認証有無
    Public strSMTPAccount As String                         ' SMTPアカウント
    Public strSMTPPasswd As String
    Public SMTPPortNo As Short


    '//Winsock関連

    'データのフォーマット
    Public strLineData As String
    Public Cut255 As Short

    Public WinOsType As Short                               ' MS-WindowsOSタイプ(WIN95,98,2000,XP)

    Public SysFileType As Short
    '   0:Message.cnf
    '   1:bpReg.nbs
    '   2:bppRule.nbs            'ADD 2007/02/07
    '   3:bppLog.mdb
    '   4:新規メッセージファイル ADD 2007/01/15
    '   5:arrive.txt                            ' ADD 2005/11/09


    '--- ADD 2009/08/26  -------------------------------------------------------------------------------------------
    Public AutoFlag As Short
    'Rule.nbs参照用
    Public rtnInfo() As rtnInfoCode
    Public rtnCount As Integer

    Public connectInfo As Short

    Public cancelFlag As Integer                            ' 処理中断フラグ
    Public delMale As Short                                 ' サーバーメール削除再開フラグ
    Public MsgReceiveFlag As Short                          ' メール取込続行フラグ
    Public AllMsg As Boolean                                ' POP3全取得フラグ
    Public TypeCheckFlag As Short                           ' 添付ファイル名チェックフラグ
    Public strCharset As String                             ' メールヘッダー文字コード格納用
    Public PickOutFlag As Short                             ' 結果取得状況チェックフラグ
    Public convSubject As String                            ' Subject退避用
    Public addSubErrCode As Short                           ' 拡張メールデータ格納エラーコード
    Public addSubErrCode2 As Short                          ' 拡張メールデータ格納エラーコード
    Public CheckSubFlag As Short                            ' Subject項目有無チェックフラグ
    Public mailTextNo As Short                              ' メール規定数
    Public mailText() As String                             ' メール%%コード格納用
    Public mailNo() As Short

    ' 連番再取得用
    Public intAutoNumFlag As Short                          ' 連番再取得可否フラグ
    Public lngLinkNumMax As Integer                         ' メイン最大連番

    Public intSubAutoNumFlag As Short                       ' 子テーブル1連番再取得可否フラグ
    Public lngSubLinkNumMax As Integer                      '子テーブル1最大連番

    ' DBフィールド条件
    '-----------------------------------------------------------------------------
    Public Structure DBFiledDef
        ''' <summary>
        ''' getDBInfo compares this value, trimmed, against the requested field name and copies Size
        ''' and Type out on a match.
        ''' </summary>
        Dim name As String
        Dim Type As Integer
        Dim Size As Integer
        Dim TableName As String
    End Structure
    ''' <summary>
    ''' getDBInfo reads indexes 1 through fieldNum. The array must therefore have an upper bound of
    ''' at least fieldNum and be filled before getExcelFieldName runs.
    ''' </summary>
    Public DBField() As DBFiledDef                          ' DB定義
    ''' <summary>
    ''' Sets the upper bound of the lookup loop in getDBInfo. A value of 0 makes every lookup return
    ''' -1.
    ''' </summary>
    Public fieldNum As Integer                              ' DBフィールド数
    Public fieldData() As String                            ' フィールドデータアドレス
    Public fieldMemo As String                              ' メモ用フィールドデータ
    Public fieldMemoNo As Short                             ' メモ用フィールド番号

    '---ADD 2005/10/19 -----------------------------------------------------------------
    Public TableMode As Short                          ' DB接続モード 0:MDB 1:SQL DISABLED  2004/10/04 VB10 ADDED
    '----------------------------------------------------------------------------------

    ' EXCEL ONLY 20021219 START ----------------------------------------------
    Public TeigiOption As Boolean                       '取込定義オプション処理（項目名をキーにする）
    Public fieldNo() As Short                           ' フィールド対象番号
    Public Separator As Short                           ' 修正 '

    '-----------------------------------------------------------------------------
    ' フィールド条件EXCEL
    '-----------------------------------------------------------------------------
    Public Structure ExcelFieldDef
        ''' <summary>
        ''' Filled from the first value of each pair in the definition file; DBName takes the second
        ''' value, and Type and Size are copied in by getDBInfo.
        ''' </summary>
        Dim ExcelName As String
        Dim DBName As String
        Dim Type As Integer
        Dim Size As Integer
    End Structure
    ''' <summary>
    ''' getExcelFieldName fills this at indexes 1 to ExcelFieldNum. The ReDim leaves index 0 unused.
    ''' </summary>
    Public ExcelField() As ExcelFieldDef                ' DB定義
    ''' <summary>
    ''' Holds the number of name pairs counted on the first pass over the definition file.
    ''' </summary>
    Public ExcelFieldNum As Integer                     ' DBフィールド数

    Public subExcelFileName As String
    Public mainLinkName As String
    Public subTableName As String
    Public subLinkName As String
    Public subTableFlag As Short
    Public SubTableNum As Short
    Public mainLinkVal As Object
    Public subExcelField() As ExcelFieldDef             ' DB定義
    Public subExcelFieldNum As Integer                  ' サブDBフィールド数

    ''' <summary>
    ''' Has the same layout as DBField and holds the first child table's definitions.
    ''' </summary>
    Public subDBField() As DBFiledDef                   ' 子DB1定義
    Public subfieldNum As Integer                       ' 子DB1フィールド数
    Public subfieldData() As String                     ' 子DB1フィールドデータ
    Public subfieldMemo As String                       ' 子DB1メモ用フィールドデータ
    Public subfieldMemoNo As Short                      ' 子DB1フィールド番号
    Public subMailTextNo As Short                       ' 子DB1メール規定数

    Public subMailText() As String                      ' 子DB1メール%%コード格納用
    Public subMailNo() As Short

    Public ExcelField2() As ExcelFieldDef             ' DB定義
    Public ExcelField2Num As Integer                  ' サブDB2フィールド数

    Public subExcelFileName2 As String
    Public mainLinkName2 As String
    Public subTableName2 As String
    Public subLinkName2 As String
    Public subTableFlag2 As Short
    Public SubTableNum2 As Short
    Public subLinkVal As Object
    Public subExcelField2() As ExcelFieldDef          ' DB定義
    Public subExcelField2Num As Integer               ' サブDB2フィールド数

    Public subDBField2() As DBFiledDef                ' 子DB2定義
    Public subfield2Num As Integer                    ' 子DB2フィールド数
    Public subfieldData2() As String                  ' 子DB2フィールドデータ
    Public subfieldMemo2 As String                    ' 子DB2メモ用フィールドデータ
    Public subfieldMemo2No As Short                   ' 子DB2フィールド番号
    Public subMailText2No As Short                    ' 子DB2メール規定数

    Public subMailText2() As String                   ' 子DB2メール%%コード格納用
    Public subMailNo2() As Short


    'ADD 2009/08/011
    Public sub2StartPos As Integer                         ' テキスト形式項目１の開始位置
    Public sub2EndPos As Integer                           ' テキスト形式項目１の終了位置
    Public subTable1LinkName As String              ' サブテーブル1連結キー項目名
    Public subTable2LinkName As String              ' サブテーブル2連結キー項目名

    ' データなしフラグ(ADD 2007/01/30)
    Public NothingDBFlg As Boolean


    ''--- ADD 2005/11/09 -------------------------------------
    Public strAttachFolder As String                    ' 添付ファイル移動先フォルダ
    ''' <summary>
    ''' Its upper bound is 4, so it holds five paths at indexes 0 to 4.
    ''' </summary>
    Public AttachFilePath(4) As String                  ' 添付ファイルパス退避変数
    Public strAttachField1 As String                    ' 添付ファイル項目名1
    Public strAttachField2 As String                    ' 添付ファイル項目名2
    Public strAttachField3 As String                    ' 添付ファイル項目名3
    Public strAttachField4 As String                    ' 添付ファイル項目名4
    Public strAttachField5 As String                    ' 添付ファイル項目名5

    ' 定義ファイル０検索結果確保用
    Public tmpHeader As String
    Public tmpUidl As String
    '--------------------------------------------------------

    ' スレッド処理用再呼び出し有無
    Public PerSubject As Byte
    ' Excel用&CSV&LOTUSファイル用
    Public aryMessageID() As String                                     ' メッセージID格納用

    Public intFRegistOpenMode As Short                                   ' レジストリファイルオープン時の書く

    '///// 2006/07/10 パスワードチェック処理をすべてソース内に記述 Public Declaration Section

    Public TargetSetting As String
    Public TargetMailSubject As String
    Public RegUserName As String
    Public RegGroupName As String
    Public RegCodeNumber As String
    Public ModeFlag As Short
    Public TrialLevel As Short
    Public SerialCode As String
    Public RegSerialKey1 As String
    Public RegSerialKey2 As String
    Public RegSerialKey3 As String
    Public RegSerialKey4 As String
    Public RegSerialKey5 As String
    Public RegSerialKey6 As String
    Public CryptFlag As String
    Public CryptCode As String
    Public OrgCode As String
    Public RegVersion As String
    Public OrgPasswd As String
    Public CryptPasswd As String
    Public SerialCodeMD5 As String
    Public ydata1 As Short
    Public ydata2 As Short
    Public mdata As Short
    Public ddata As Short
    Public TrialStartDate As Date

    Public lngHeaderID As Integer           ' ヘッダーID
    Public strErrorCode As String           ' チェックエラー

    ' change 20090317

    Public strHeaderFrom As String          ' Fromアドレス
    Public strHeaderSubject As String       ' 一般Subject
    Public strHeaderOrgDate As String       ' 生Date項目
    Public strHeaderDate As String          ' 整形Date項目
    Public strHeaderType As String          ' Fromタイプ
    Public strHeaderTo As String            ' Toのアドレス
    Public strHeaderReplyTo As String       ' 返信先アドレス ADD 2007/01/29
    Public strHeaderMessageID As String          ' メッセージID
    Public strHeaderChar As String          ' メール文字コード
    Public strTransferEncoding As String    ' エンコードタイプ
    Public strBoundary As String            ' Boundary
    Public strMessageID As String           ' ユニークID

    Public dtDT1 As DateTime                ' 開始時間
    Public dtDT2 As DateTime                ' 終了時間
    Public q As Short
    Public bytDecode() As Byte
    Public StopFlag As Byte                'Thread中止フラグ
    ' 画面ウィンドウ情報
    Public intWindowState As Short         ' 状態
    Public intTop As Short                 ' 上記位置
    Public intLeft As Short                ' 左端
    Public intHeight As Short             ' 高さ
    Public intWidth As Short              ' 幅
    Public strReadMail As String          ' メール本文
    Public mainFieldAI As String            ' メインテーブル連番格納項目
    Public sub1FieldAI As String            ' サブ1テーブル連番格納項目
    Public sub2FieldAI As String            ' サブ2テーブル連番格納項目
    Public WindowsType As String          ' メール受信アクセス状況
    Public ListViewSort As Short
    Public strFID As String
    '----------------------------------------------------------------------------
    ' エラーメール編集用(ADD 2006/07/14)
    Public schema As DataTable            ' メインテーブルスキーマ格納変数
    Public schema1 As DataTable           ' 子テーブル1スキーマ格納変数
    Public schema2 As DataTable           ' 子テーブル2スキーマ格納変数 ADD 2007/01/19

    Public tbl As DataTable     ' 受信メール登録用
    Public MainTableName As String          ' トランザクション用
    Public SubTable1Name As String          ' トランザクション用
    Public SubTable2Name As String          ' トランザクション用
    Public tbl1 As DataTable    ' トランザクション用
    Public tbl2 As DataTable

    '{メインDBファイル/テーブル}と{サブDBファイル/テーブル}の接続ｽﾄﾘﾝｸﾞパラメータを返す関数(変更 2004/02/24)
    '---------------------------------------------------------------------------------------
    Function setConnectionString() As String
        Dim tmpStr As String

        ' Stays empty when no case matches, so the caller gets an empty string rather than
        ' Nothing.
        tmpStr = ""

        Const strProvider As String = "Microsoft.Jet.OLEDB.4.0"

        Select Case dbFileTypeFlag
            Case 0  ' MDB 2003/11/28
                ' Example: flag 0, tableFileName " data.mdb " and dbPassword "pw" give
                ' Provider=Microsoft.Jet.OLEDB.4.0;Data Source=data.mdb;Jet OLEDB:Database
                ' Password=pw;.
                tmpStr = "Provider=" & strProvider & ";Data Source=" _
                    & VB.Trim(tableFileName.ToString) & ";Jet OLEDB:Database Password=" & dbPassword & ";"
            Case 1  ' Access2007 ADD 2011/11/29
                ' Uses the ACE provider with the same database password keyword as the Jet case.
                tmpStr = "Provider=" & "Microsoft.ACE.OLEDB.12.0" & ";Data Source=" _
                    & VB.Trim(tableFileName.ToString) & ";Jet OLEDB:Database Password=" & dbPassword & ";"

            Case 10  ' EXCEL 2003以前 2007/01/30 ADD

                ' Excel workbooks opened through Jet get no password; Extended Properties tells
                ' the provider to read the file as a workbook.
                tmpStr = "Provider=" & "Microsoft.Jet.OLEDB.4.0" & ";Data Source=" _
                    & VB.Trim(tableFileName.ToString) & ";;Extended Properties=Excel 8.0;"
            Case 11  ' EXCEL 2007以降 2011/11/29 ADD

                ' The Extended Properties value is wrapped in Chr(34) quotes because it contains a
                ' semicolon. Without the quotes, HDR=YES would be parsed as a separate key.
                ' HDR=YES makes the first row supply the column names.
                tmpStr = "Provider=" & "Microsoft.ACE.OLEDB.12.0" & ";Data Source=" _
                    & VB.Trim(tableFileName.ToString) & ";Extended Properties=" & Chr(34) & "Excel 12.0 Xml;HDR=YES" & Chr(34) & ";"

            ' Uses Windows integrated authentication through SSPI, so dbUserID and dbPassword are
            ' not included.
            Case 20  ' SQL Server 2003以前
                ' システムＤＳＮ使用時
                tmpStr = "Provider=SQLOLEDB;Server=" _
                      & VB.Trim(ServerName) & ";Database=" & VB.Trim(DatabaseName) _
                        & ";Persist Security Info=FALSE;Integrated Security=SSPI"     ' Trusted_Connection"
                ' SQL Server 2000以降
            Case 21
                ' Logs in to SQL Server with dbUserID and dbPassword instead of Windows
                ' credentials.
                tmpStr = "PROVIDER=SQLOLEDB;Data Source=" & Trim(ServerName) & _
                     ";Initial catalog=" & Trim(DatabaseName) & ";User ID=" & dbUserID & ";Password=" & dbPassword & ";"

            Case 30  ' Oracle 2003以前
                ' Each value is wrapped in single quotes, and + joins the strings. No trimming is
                ' done in this branch.
                tmpStr = "Provider=OraOLEDB.Oracle;Data Source='" + _
                     ServerName + "';" + "User ID='" + dbUserID + "';" + "Password='" + _
                     dbPassword + "'"
            Case 40  ' ODBC 2003以前
                ' ServerName is the ODBC data source name here; case 50 builds the identical
                ' string.
                tmpStr = "dsn=" & VB.Trim(ServerName) & ";UID=" & dbUserID & ";PWD=" & dbPassword & ";"

            Case 50   ' ADD 2009/02/05 ODBC Oracle用
                tmpStr = "dsn=" & VB.Trim(ServerName) & ";UID=" & dbUserID & ";PWD=" & dbPassword & ";"

        End Select

        Return (tmpStr)

    End Function

    '{デフォルト定義ファイル用}接続ｽﾄﾘﾝｸﾞパラメータを返す関数
    '---------------------------------------------------------------------------------------
    Public Function setDefNbitConnectionString() As String

        ' Calls Trim on defNbitFile directly, so the field must be set before this is called. No
        ' password is sent.
        setDefNbitConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & defNbitFile.Trim()

    End Function

    '{レジストリファイル}接続ｽﾄﾘﾝｸﾞパラメータを返す関数
    '---------------------------------------------------------------------------------------
    Public Function setRegConnectionString() As String

        ' Gives the registry file a password written into the string itself rather than reading
        ' dbPassword.
        setRegConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & regFileName.Trim() & _
        ";Jet OLEDB:Database Password=<REGISTRY_DB_PASSWORD>;"

    End Function

    '{ログファイル}接続ｽﾄﾘﾝｸﾞパラメータを返す関数
    '---------------------------------------------------------------------------------------
    Public Function setLogConnectionString() As String

        ' Like the other support-file helpers, this builds a Jet string with no password from a
        ' trimmed module field.
        setLogConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & logFileName.Trim()

    End Function

    'EventLog用
    '---------------------------------------------------------------------------------------
    Public Function setEVLogConnectionString() As String

        setEVLogConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & eventLogFileName.Trim()

    End Function

    '=================================================================================================================


    '{メインDBファイル／テーブル}と{サブDBファイル／テーブル}の
    '接続ｽﾄﾘﾝｸﾞパラメータを返す関数
    '---------------------------------------------------------------------------------------
    Function setConnString(ByRef strFile As String, ByRef strSrv As String, _
        ByRef strDb As String, ByRef strUsr As String, ByRef strPass As String) As String

        Dim tmpStr As String

        tmpStr = ""

        ' Follows the same flag mapping as setConnectionString but takes its values from the
        ' arguments. Only the DSN in cases 40 and 50 is trimmed, so this can describe a database
        ' other than the one in the module fields.
        Select Case dbFileTypeFlag
            Case 0  ' MDB 2003/11/28
                tmpStr = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" _
                    & strFile & ";Jet OLEDB:Database Password=" & strPass & ";"

            Case 1  ' Access2007 ADD 2011/11/29
                tmpStr = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" _
                    & strFile & ";Jet OLEDB:Database Password=" & strPass & ";"

            Case 10  ' EXCEL 2003以前 2007/01/30 ADD

                tmpStr = "Provider=Microsoft.Jet.OLEDB.4.0" & ";Data Source=" _
                    & strFile & ";Extended Properties=Excel 8.0;"
            Case 11  ' EXCEL 2007以降 2011/11/29 ADD

                ' Unlike setConnectionString, this branch passes Excel 12.0 without the Xml
                ' keyword.
                tmpStr = "Provider=Microsoft.ACE.OLEDB.12.0" & ";Data Source=" _
                    & strFile & ";Extended Properties=" & Chr(34) & "Excel 12.0;HDR=YES" & Chr(34) & ";"


            Case 20  ' SQL Server 2003以前
                ' Uses Windows authentication, so strUsr and strPass are ignored in this case.
                tmpStr = "Provider=SQLOLEDB;Server=" _
                    & strSrv & ";Database=" & strDb _
                    & ";Persist Security Info=FALSE;Integrated Security=SSPI"     ' Trusted_Connection" '--- SSPI はWindows認証用のパラメータです 20091124

            Case 21     ' SQL Server 2000
                tmpStr = "PROVIDER=SQLOLEDB;Data Source=" & strSrv & _
                     ";Initial catalog=" & strDb & ";User ID=" & strUsr & ";Password=" & strPass & ";"

            Case 30  ' Oracle 2003以前
                tmpStr = "Provider=OraOLEDB.Oracle;Data Source='" + _
                    strSrv + "';" + "User ID='" + strUsr + "';" + "Password='" + _
                    strPass + "'"

            Case 40     ' 2004/01/28 ASA8 ODBC接続追加
                tmpStr = "DSN=" & Trim(strSrv) & ";UID=" & strUsr & ";PWD=" & strPass & ";"

            Case 50     ' ODBC ADD Oracleテスト用 2009/02/04

                tmpStr = "DSN=" & Trim(strSrv) & ";UID=" & strUsr & ";PWD=" & strPass & ";"


        End Select

        setConnString = tmpStr

    End Function


    ' --8<-------------------------------------------------------------------------
    '*******************************************************************************
    '*
    '*  関数名 : getExcelFieldName
    '*
    '*  機能 :   定義ファイルのフィールド定義をすべてロードする。
    '*
    '*  引数 :   tmpFileName - 定義ファイルのパス
    '*
    '*  返値 :   0 - 成功
    '*          負数 - エラーコード
    '*
    '*******************************************************************************
    ' Code change	2002/11/29
    '---------------------------------------------------------------------------------------
    Public Function getExcelFieldName(ByRef tmpFileName As String) As Short

        Dim tmpExcelName As String
        Dim tmpDBName As String
        Dim FieldCount As Short


        tmpExcelName = ""
        tmpDBName = ""
        ' This value is replaced by 0 on success or by the negated error number on failure.
        getExcelFieldName = -1


        Err.Clear()
        ' Any failure while opening or reading jumps to Line_Error, which returns the negated
        ' error number and closes file number 1.
        On Error GoTo Line_Error

        ' Uses the fixed file number 1, so no other routine may have file 1 open while this runs.
        FileOpen(1, VB.Trim(tmpFileName), OpenMode.Input)

        FieldCount = 0

        ' The first pass only counts entries. Each loop reads two delimited values, a column name
        ' and then a field name, so a file with three pairs gives FieldCount 3.
        Do Until EOF(1)
            Input(1, tmpExcelName)
            Input(1, tmpDBName)
            FieldCount = FieldCount + 1

        Loop

        ExcelFieldNum = FieldCount

        FileClose(1)

        ' ReDim uses ExcelFieldNum as the upper bound, giving indexes 0 to ExcelFieldNum. With 3
        ' pairs that is 4 slots, and slot 0 stays empty.
        ReDim ExcelField(ExcelFieldNum)

        ' Reopening the file starts again at the beginning for the second pass, which stores the
        ' values.
        FileOpen(1, VB.Trim(tmpFileName), OpenMode.Input)

        For FieldCount = 1 To ExcelFieldNum

            Input(1, tmpExcelName)

            Input(1, tmpDBName)

            ' A name that is blank after trimming is stored as an empty string. Other names keep
            ' their surrounding spaces, and getDBInfo trims them when comparing.
            If VB.Trim(tmpExcelName) = "" Then
                ExcelField(FieldCount).ExcelName = ""
            Else
                ExcelField(FieldCount).ExcelName = tmpExcelName
            End If

            If VB.Trim(tmpDBName) = "" Then
                ExcelField(FieldCount).DBName = ""
            Else
                ExcelField(FieldCount).DBName = tmpDBName
            End If

            ' Passes Size and Type ByRef so getDBInfo writes them straight into this entry. Its
            ' return code is not checked, so a field name with no match leaves Size and Type at 0.
            Call getDBInfo(VB.Trim(ExcelField(FieldCount).DBName), ExcelField(FieldCount).Size, ExcelField(FieldCount).Type)

        Next FieldCount

        FileClose(1)

        ' On success, control falls through into Line_Error; Err.Number is 0 there, so the 0
        ' result stands.
        getExcelFieldName = 0

Line_Error:

        ' A failure replaces the result with the negated error number, so error 53 returns -53,
        ' and the file is closed even if reading stopped partway.
        If Err.Number > 0 Then
            getExcelFieldName = 0 - Err.Number
            FileClose(1)
        End If

        On Error GoTo 0

    End Function

    ' --8<-------------------------------------------------------------------------
    '*******************************************************************************
    '*
    '*  関数名 : getDBInfo
    '*
    '*  機能 :   フィールド名をキーにしてDBフィールド定義をロードします。
    '*
    '*
    '*  引数 :   FieldName - フィールド名
    '*            tmpSize - フィールドサイズ
    '*            tmpType - フィールドタイプ
    '*
    '*  返値 :   0 - 成功
    '*          -1 - 該当フィールドなし
    '*
    '*******************************************************************************
    Function getDBInfo(ByRef FieldName As String, ByRef tmpSize As Integer, ByRef tmpType As Integer) As Short

        Dim cnt As Short
        Dim ErrFlag As Short

        ErrFlag = -1
        ' Resets the outputs first, so a name with no match returns -1 with size and type both 0.
        tmpSize = 0
        tmpType = 0

        ' Scans indexes 1 to fieldNum without stopping at a match, so when two entries share a
        ' name the later one's size and type are kept. With fieldNum 0 the loop does not run and
        ' -1 is returned.
        For cnt = 1 To fieldNum

            ' Both sides are trimmed before comparing, so "Name " matches "Name".
            If VB.Trim(DBField(cnt).name) = VB.Trim(FieldName) Then
                tmpSize = DBField(cnt).Size
                tmpType = DBField(cnt).Type
                ErrFlag = 0
            End If

        Next cnt

        getDBInfo = ErrFlag

    End Function

End Module
