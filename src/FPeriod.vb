''' <summary>
''' Lets the user pick a receive rule and a date range, then starts a receive run on the main form.
''' Load fills the rule list from ConnectRule rows whose ReceiveMethod is 0 and presets the range to
''' the last 24 hours. The start button checks the input and stores the dates and the all-messages
''' choice in dtDT1, dtDT2 and AllMsg, which are not declared in this class. It then calls
''' ExecCalvibex with flag 1 while most of the main form's menus and two toolbar buttons are
''' disabled.
''' </summary>
Public Class FPeriod

    Private Sub FPeriod_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim DbCon As New System.Data.OleDb.OleDbConnection
        ' Any failure while reading rules is silently swallowed, which can leave the list empty or
        ' partial. Finally disposes the connection either way.
        Try
            DbCon.ConnectionString = setDefNbitConnectionString()
            DbCon.Open()

            Dim SQL As String
            Dim Dbcmd As New System.Data.OleDb.OleDbCommand
            Dim DbRead As System.Data.OleDb.OleDbDataReader

            Dbcmd.Connection = DbCon

            SQL = "SELECT SettingName FROM ConnectRule WHERE ReceiveMethod=0 ORDER BY SettingName ASC;"
            Dbcmd.CommandText = SQL
            DbRead = Dbcmd.ExecuteReader

            Me.TargetRule.Items.Clear()
            While DbRead.Read
                Dim DiffMailName As String = DbRead.Item("SettingName").ToString
                Me.TargetRule.Items.Add(DiffMailName)
            End While
            DbRead.Close()

        Catch ex As Exception
        Finally
            DbCon.Dispose()
        End Try

        Try
            Dim obj As DateTime = DateTime.Now
            ' Example: if the form opens at 10:00, DT1 shows 10:00 on the previous day and DT2
            ' shows 10:00 today.
            Me.DT1.Value = obj.AddDays(-1)
            Me.DT2.Value = obj

        Catch ex As Exception

        End Try

    End Sub


    Private Sub Close_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Close_Button.Click
        Me.Close()
    End Sub

    Private Sub Start_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Start_Button.Click

        ' The rule name is the only required input. The date and checkbox values always have a
        ' state.
        If Me.TargetRule.Text = "" Then
            MessageBox.Show("受信メール設定名は、必ず選択してください。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        dtDT1 = Me.DT1.Value
        dtDT2 = Me.DT2.Value

        ' Date.Compare returns 1 only when DT1 is later than DT2. Equal times return 0 and pass,
        ' so a zero-length range is accepted.
        Select Case Date.Compare(dtDT1, dtDT2)
            Case 1
                MessageBox.Show("日時指定の設定に矛盾があります。", _AssemblyName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
        End Select

        Dim dret As DialogResult
        dret = MessageBox.Show("受信処理を開始します。", _AssemblyName, MessageBoxButtons.OKCancel, MessageBoxIcon.Question)

        If dret = System.Windows.Forms.DialogResult.Cancel Then
            Exit Sub
        End If

        If Me.AllMsgReceive.CheckState = CheckState.Checked Then
            AllMsg = True
        Else
            AllMsg = False
        End If

        With F_Calvibex
            With .ReceiveMailList
                ' Results from any earlier run are cleared before the new run fills the list.
                .Items.Clear()
            End With

            .mnuMailGet.Enabled = False
            .mnuFile.Enabled = False
            .mnuEstablish.Enabled = False
            .mnuHosyu.Enabled = False
            .mnuReg.Enabled = False
            .ToolStripButton3.Enabled = False
            .ToolStripButton4.Enabled = False

            Dim _flag As Byte = 1
            ExecCalvibex(_flag, Me.TargetRule.Text)

            ' The controls are enabled again only after ExecCalvibex returns.
            .ToolStripButton3.Enabled = True
            .ToolStripButton4.Enabled = True
            .mnuEstablish.Enabled = True
            .mnuHosyu.Enabled = True
            .mnuReg.Enabled = True
            .mnuFile.Enabled = True
            .mnuMailGet.Enabled = True

        End With

    End Sub

    Private Sub DT1_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DT1.ValueChanged

    End Sub
End Class
