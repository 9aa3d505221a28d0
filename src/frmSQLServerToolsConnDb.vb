' Builds audit logging for one SQL Server database from a Windows form: it lists the user tables
' and, for each chosen source table, creates a log table with the same columns plus four trigger
' columns. It also adds a primary key and an index to that log table, and two triggers on the
' source table that copy rows from the deleted pseudo-table into the log. Button handlers drive
' the work: GetTableList fills the table lists and then PutSchemaList; CrateLogTableTrigger,
' CreateTrigger and CreateFieldInfo2TriggerSQL build the DDL; ReCheckLogTable brings an existing
' log table back in line with its source. Every statement goes through ExecuteQuery, which opens
' and closes the shared connection around it, so callers must hand it a closed connection. LstLog
' is the running output, and AddLogTitle saves it to a daily file before starting a new section.
' mbolReadInfo keeps long operations from overlapping, and the connection settings are restored on
' load and saved on closing.
Imports System.Data.SqlClient
Imports System.IO

Public Class frmSQLServerToolsConnDb
    ''' <summary>
    ''' Within this form it is only read, to number the window title with Format(..., "000"); a
    ''' value of 7 shows as "[ 007 ]".
    ''' </summary>
    Public pFormNumber As Integer = 0
    ''' <summary>
    ''' True only while CmdAddAll_Click or CmdDelAll_Click is walking a list. Those loops change
    ''' SelectedIndex on every pass, and this flag makes the double-click handlers return at once so
    ''' that no item is moved a second time.
    ''' </summary>
    Private bolAllEvents As Boolean = False
    ''' <summary>
    ''' Holds the last MsgBox answer, which is compared with vbYes. In CmdDelLogTables_Click it also
    ''' receives the GetTableList result.
    ''' </summary>
    Private mRetCode As Integer = 0
    ''' <summary>
    ''' Set to True at the start of each long operation and cleared at its end. Handlers that would
    ''' start overlapping work check it and exit. This matters because PutMDIStatusText calls
    ''' Application.DoEvents, so clicks can be handled in the middle of a running loop.
    ''' </summary>
    Private mbolReadInfo As Boolean = False '処理中は重複しない
    ''' <summary>
    ''' Assigned in Load and used by PutMDIStatusText and GetTableList. Any status update that runs
    ''' before Load has set it would fail.
    ''' </summary>
    Private MDIf As frmSQLServerToolsMain
    Private mMSG_APPTITLE As String = "DataBase Tools"
    Private mMSG_LBLNOTLOG As String = "■ログテーブル未作成"
    Private mMSG_LBLLOGTABLE As String = "■ログテーブル一覧"
    ''' <summary>
    ''' PutTableName2FieldInfo writes this text at the start of the first LstLog line.
    ''' PutlstLog2File checks for it there so that field listings are never written to the log file.
    ''' </summary>
    Private mMSG_TABLEINFO As String = "■フィールド情報"

    ''' <summary>
    ''' AddField2CreateInfo matches the four RECORD_CREATE_* names against sp_columns COLUMN_NAME by
    ''' exact text. Its ALTER TABLE statements spell the same column names literally, so a rename
    ''' must change both places.
    ''' </summary>
    Private Const mFIELD_CREATE_DATE As String = "RECORD_CREATE_DATE" 'レコード追加時の項目:作成時間
    Private Const mFIELD_CREATE_HOST_NAME As String = "RECORD_CREATE_HOST" 'レコード追加時の項目:作成ＰＣ
    Private Const mFIELD_CREATE_HOST_ID As String = "RECORD_CREATE_HOST_ID" 'レコード追加時の項目:作成ＩＤ
    Private Const mFIELD_CREATE_RECORD_ID As String = "RECORD_CREATE_ID"
    ''' <summary>
    ''' AddLogTable2Field appends these four names to every log table. CreateFieldInfo2TriggerSQL
    ''' fills the first three with GETDATE(), HOST_NAME() and the trigger suffix. ReCheckLogTable
    ''' never reports them as removed columns.
    ''' </summary>
    Private Const mFIELD_TRIGGER_LOG_DATE As String = "TRIGGER_LOG_DATE" 'ログテーブル項目:トリガー発生時間
    Private Const mFIELD_TRIGGER_HOST_NAME As String = "TRIGGER_HOST_NAME" 'ログテーブル項目:トリガー発生ＰＣ
    Private Const mFIELD_TRIGGER_MODE As String = "TRIGGER_MODE"
    Private Const mFIELD_TRIGGER_NUMBER As String = "TRIGGER_NUMBER" 'ログテーブル項目シーケンス

    ''' <summary>
    ''' Used as the trigger name suffix (trg_&lt;table&gt;_UPD or trg_&lt;table&gt;_DEL) and as the
    ''' literal stored in TRIGGER_MODE. CreateFieldInfo2TriggerSQL compares against mMSG_UPD to
    ''' choose AFTER UPDATE; any other suffix produces AFTER DELETE.
    ''' </summary>
    Private Const mMSG_UPD As String = "_UPD"
    Private Const mMSG_DEL As String = "_DEL"

    ''' <summary>
    ''' One row collected by GetTableList: the owner, the bare table name, and the bracketed
    ''' "[owner].[table]" text that the list boxes show.
    ''' </summary>
    Public Structure TableRecord
        Dim Owner As String
        Dim TableName As String
        Dim PutName As String
    End Structure

    ''' <summary>
    ''' One column as read from sp_columns. DataType holds the DATA_TYPE code that
    ''' CreateDataType2SQLfield switches on, DataLen holds PRECISION and DataScale holds SCALE. Only
    ''' ReCheckLogTable's matching sets the three flags.
    ''' </summary>
    Private Structure mstFdInfo
        Dim Name As String
        Dim DataType As Integer
        Dim TypeName As String
        Dim DataLen As Integer
        Dim DataScale As Integer

        ''' <summary>
        ''' Set when this column has been paired with a column of the same name in the other table.
        ''' Each column can be paired at most once.
        ''' </summary>
        Dim bolFind As Boolean
        Dim bolUnMachLen As Boolean   '型長さ不一致
        Dim bolUnMachTypeName As Boolean   '型名不一致

    End Structure

    ''' <summary>
    ''' Moves the selected table from the "not logged" list to the "to create" list. The item is
    ''' added to the target before it is removed from the source, and the removal is done by its
    ''' text.
    ''' </summary>
    Private Sub CmdAdd_Click(sender As Object, e As EventArgs) Handles CmdAdd.Click
        Dim strTable As String

        If LstNotLog.SelectedIndex >= 0 Then
            strTable = LstNotLog.SelectedItem.ToString
            pAddListBoxItem(strTable, LstCreate, True, False, True, False, False, False, True)
            LstNotLog.Items.Remove(LstNotLog.SelectedItem.ToString)
        End If

        PutMDIStatusText("")
    End Sub

    ''' <summary>
    ''' Moves every entry of LstNotLog into LstCreate. BeginUpdate/EndUpdate stop the two lists from
    ''' repainting on each item, and bolAllEvents blocks the double-click path while SelectedIndex
    ''' changes.
    ''' </summary>
    Private Sub CmdAddAll_Click(sender As Object, e As EventArgs) Handles CmdAddAll.Click
        Dim lngCnt As Integer = 0
        Dim strTable As String

        LstNotLog.BeginUpdate()
        LstCreate.BeginUpdate()
        bolAllEvents = True
        ' Nothing is removed inside the loop, so the count taken at the start stays valid for
        ' every index. The source list is cleared only after all items have been copied.
        For lngCnt = 0 To LstNotLog.Items.Count - 1
            LstNotLog.SelectedIndex = lngCnt
            strTable = LstNotLog.SelectedItem.ToString
            pAddListBoxItem(strTable, LstCreate, True, False, True, False, False, False, True)
        Next
        LstNotLog.Items.Clear()
        bolAllEvents = False

        LstNotLog.EndUpdate()
        LstCreate.EndUpdate()

        PutMDIStatusText("")
    End Sub

    ''' <summary>
    ''' Reverse of CmdAdd_Click: the selected entry goes from LstCreate back to LstNotLog.
    ''' </summary>
    Private Sub CmdDel_Click(sender As Object, e As EventArgs) Handles CmdDel.Click
        Dim strTable As String

        If LstCreate.SelectedIndex >= 0 Then
            strTable = LstCreate.SelectedItem.ToString
            pAddListBoxItem(strTable, LstNotLog, True, False, True, False, False, False, True)
            LstCreate.Items.Remove(LstCreate.SelectedItem.ToString)
        End If

        PutMDIStatusText("")
    End Sub

    ''' <summary>
    ''' Reverse of CmdAddAll_Click, built the same way: copy every entry by index, then clear
    ''' LstCreate.
    ''' </summary>
    Private Sub CmdDelAll_Click(sender As Object, e As EventArgs) Handles CmdDelAll.Click
        Dim lngCnt As Integer = 0
        Dim strTable As String

        LstNotLog.BeginUpdate()
        LstCreate.BeginUpdate()
        bolAllEvents = True
        For lngCnt = 0 To LstCreate.Items.Count - 1
            LstCreate.SelectedIndex = lngCnt
            strTable = LstCreate.SelectedItem.ToString
            pAddListBoxItem(strTable, LstNotLog, True, False, True, False, False, False, True)
        Next
        LstCreate.Items.Clear()
        bolAllEvents = False

        LstNotLog.EndUpdate()
        LstCreate.EndUpdate()

        PutMDIStatusText("")
    End Sub

    ''' <summary>
    ''' No connection is held between operations, because each one builds its own from the input
    ''' controls. Disconnecting therefore only resets the form.
    ''' </summary>
    Private Sub CmdDisConnect_Click(sender As Object, e As EventArgs) Handles CmdDisConnect.Click
        FormClear()
    End Sub

    ''' <summary>
    ''' After a yes/no prompt, visits every table in LstTables and adds whichever RECORD_CREATE_*
    ''' columns it lacks. Each table gets its own connection inside AddField2CreateInfo.
    ''' </summary>
    Private Sub CmdAddField_Click(sender As Object, e As EventArgs) Handles CmdAddField.Click
        Dim strMsg As String = ""
        Dim lngCnt As Integer = 0
        Dim strFullName As String = ""
        Dim strOwner As String = ""

        If mbolReadInfo Then Exit Sub
        If LstTables.Items.Count < 0 Then Exit Sub

        strMsg = "各テーブルにレコード追加時の項目を追加します."
        mRetCode = MsgBox(strMsg, vbQuestion + vbYesNo, "確認")
        If mRetCode = vbYes Then
            ' The busy flag and the disabled buttons stay in place for the whole loop and are
            ' restored only after the last table.
            mbolReadInfo = True

            pEnabledCommandBoutton(Me, False, False, True)

            AddLogTitle("■レコード追加時の項目追加の開始")

            For lngCnt = 0 To LstTables.Items.Count - 1
                strFullName = LstTables.Items(lngCnt).ToString
                PutMDIStatusText("テーブルチェック中です..." & strFullName)

                ' strFullName first carries the display text for the status line and is then
                ' reused for the bare table name that goes to AddField2CreateInfo.
                pGetOwnerTable2div(LstTables.Items(lngCnt).ToString, strOwner, strFullName)

                pRetVal = AddField2CreateInfo(strOwner, strFullName, strMsg)

                ' Only the "other" branch writes a success line. AddField2CreateInfo starts from
                ' enumRetCode.Other and keeps it when it reached the ALTER statements and none of
                ' them failed. When all four columns already exist it returns Ok, and on failure
                ' it logs its own lines.
                If pRetVal = basComm.eRetCode.failed Then
                ElseIf pRetVal = basComm.eRetCode.ok Then
                ElseIf pRetVal = basComm.eRetCode.other Then
                    pAddListBoxItem("項目追加 OK : " & strFullName, LstLog, False, False, True, False, False, False, True)
                End If

            Next

            PutMDIStatusText("")
            pEnabledCommandBoutton(Me, True, True, True)

            mbolReadInfo = False
        End If

    End Sub

    ''' <summary>
    ''' Hides the log detail viewer that LstLog_Click opens.
    ''' </summary>
    Private Sub CmdCloseDetail_Click(sender As Object, e As EventArgs) Handles CmdCloseDetail.Click
        CmdCloseDetail.Visible = False
        TxtLogDetail.Visible = False
        CmdCloseDetail.Enabled = True
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Creates a log table and its triggers for every entry in LstCreate. One SqlConnection and
    ''' SqlCommand are shared across all tables; the helpers open and close the connection for each
    ''' statement.
    ''' </summary>
    Private Sub CmdCreateLog_Click(sender As Object, e As EventArgs) Handles CmdCreateLog.Click
        Dim lngCnt As Integer = 0
        Dim lngOk As Integer = 0
        Dim objConn As SqlConnection = Nothing
        Dim objCmd As SqlCommand = Nothing
        Dim strConn As String = ""
        Dim strOwner As String = ""
        Dim strTableName As String = ""
        Dim strLogHead As String = ""
        Dim strLogOwner As String = ""
        Dim strMsg As String = ""
        Dim strCreateNames(0) As String
        Dim strCreateTableName As String = ""

        If mbolReadInfo Then Exit Sub

        If LstCreate.Items.Count = 0 Then
            strMsg = "作成対象のテーブルが未設定です."
            MsgBox(strMsg, MsgBoxStyle.Critical, "確認")
        Else
            ' ChkSchemaName only looks at the names PutSchemaList loaded into LstSchema. The log
            ' schema must already exist, because this form never creates it.
            pRetVal = ChkSchemaName(TxtLogSchema.Text)
            If pRetVal = eRetCode.failed Then
                strMsg = "ログテーブル所有スキーマが存在しません."
                MsgBox(strMsg, MsgBoxStyle.Critical, "確認")
            Else
                strMsg = "ログテーブルの作成及びトリガーを作成します."
                mRetCode = MsgBox(strMsg, vbQuestion + vbYesNo, "確認")
                If mRetCode = vbYes Then
                    TxtLogDetail.Text = ""
                    mbolReadInfo = True

                    pEnabledCommandBoutton(Me, False, False, True)

                    AddLogTitle("■ログテーブル及びトリガーの作成開始")

                    strLogOwner = TxtLogSchema.Text

                    Try
                        ' The connection string is rebuilt from the input controls, which
                        ' CmdConnect_Click locked after a successful connect.
                        strConn = gConnectString(CmbServer.Text, TxtDbName.Text, TxtUser.Text, TxtPass.Text)
                        objConn = New SqlClient.SqlConnection(strConn)
                        objCmd = objConn.CreateCommand

                        For lngCnt = 0 To LstCreate.Items.Count - 1
                            PutMDIStatusText(LstCreate.Items(lngCnt).ToString & " を作成中です...")
                            pGetOwnerTable2div(LstCreate.Items(lngCnt).ToString, strOwner, strTableName)
                            ' The log table name is the prefix, the source owner and an
                            ' underscore, followed by the table name. With prefix "l_" and owner
                            ' "dbo", the table Orders becomes [log].[l_dbo_Orders] under the
                            ' default schema "log".
                            strLogHead = TxtLogHeader.Text & strOwner & "_"
                            pRetVal = CrateLogTableTrigger(strOwner, strTableName, strLogOwner, strLogHead, objConn, objCmd, strCreateTableName)
                            If pRetVal = eRetCode.ok Then
                                pAddListBoxItem("Create Log Table :" & LstCreate.Items(lngCnt).ToString, LstLog, False, False, True, False, False, False, True)
                                ' The new log table is shown right away in LstLogTable, without
                                ' re-reading the catalog.
                                LstLogTable.Items.Add(strCreateTableName)
                                lngOk = lngOk + 1
                                ' Grows the array by one slot per success. The first success
                                ' reuses slot 0, which Dim strCreateNames(0) already made.
                                ReDim Preserve strCreateNames(lngOk - 1)

                                strCreateNames(lngOk - 1) = LstCreate.Items(lngCnt).ToString
                            End If
                        Next
                        ' Successful entries are removed only after the loop. Removing them inside
                        ' the index loop would shift the remaining items and skip some. Failed
                        ' tables stay in LstCreate so they can be retried.
                        If lngOk > 0 Then
                            For lngCnt = 0 To lngOk - 1
                                LstCreate.Items.Remove(strCreateNames(lngCnt))
                            Next
                        End If

                    Catch ex As Exception
                        MsgBox("Connect DataBase" & vbCrLf & ex.Message)
                    Finally
                        objConn.Close()
                    End Try
                    pEnabledCommandBoutton(Me, True, True, True)
                End If
            End If
        End If

        PutMDIStatusText("")
        ' Reached on every path, including the early message-box paths where the flag was never
        ' set.
        mbolReadInfo = False
    End Sub

    ''' <summary>
    ''' GetTableList doubles as the connection test. On failure the inputs are logged without the
    ''' password. On success the inputs are locked, so every later operation, which rebuilds its
    ''' connection string from these controls, uses the values that were tested.
    ''' </summary>
    Private Sub CmdConnect_Click(sender As Object, e As EventArgs) Handles CmdConnect.Click
        FormClear()

        pRetVal = ChkFromData2ServerInfo()
        If pRetVal <> eRetCode.failed Then

            pShowMessageLabel(frmSQLServerToolsMain, frmSQLServerToolsMain.lblMessage, True, "接続中です...", 3)

            AddLogTitle("■SQLServerへのログイン処理...")
            pEnabledCommandBoutton(Me, False, False, True)

            ' bolEnabledButton is False because this handler has already disabled the buttons
            ' itself.
            pRetVal = GetTableList(TxtLogHeader.Text, TxtLogSchema.Text, False, True)
            If pRetVal = eRetCode.failed Then
                FormClear()
                pAddListBoxItem("×接続失敗しました.", LstLog, False, False, True, False, False, False, True)
                pAddListBoxItem(vbTab & "サーバー名  :" & CmbServer.Text, LstLog, False, False, True, False, False, False, True)
                pAddListBoxItem(vbTab & "データベース:" & TxtDbName.Text, LstLog, False, False, True, False, False, False, True)
                pAddListBoxItem(vbTab & "ユーザー名  :" & TxtUser.Text, LstLog, False, False, True, False, False, False, True)

            Else

                pEnabledCommandBoutton(Me, True, False, True)
                pAddListBoxItem("○接続成功しました.", LstLog, False, False, True, False, False, False, True)
                pAddListBoxItem(vbTab & "サーバー名  :" & CmbServer.Text, LstLog, False, False, True, False, False, False, True)
                pAddListBoxItem(vbTab & "データベース:" & TxtDbName.Text, LstLog, False, False, True, False, False, False, True)
                pAddListBoxItem(vbTab & "ユーザー名  :" & TxtUser.Text, LstLog, False, False, True, False, False, False, True)

                ' For server SRV1, database Sales and form number 3, the title becomes
                ' "SRV1-Sales- [ 003 ]".
                Me.Text = CmbServer.Text & "-" & TxtDbName.Text & "- [ " & Format(pFormNumber, "000") & " ]"

                PanDetail.Enabled = True
                CmdRefesh.Enabled = True
                CmdOpenLogTable.Enabled = True

                CmdConnect.Enabled = False
                CmbServer.Enabled = False
                TxtDbName.Enabled = False
                TxtUser.Enabled = False
                TxtPass.Enabled = False

                Application.DoEvents()

            End If
        End If

        ' Runs whether or not validation passed, so it always hides the message label.
        pShowMessageLabel(frmSQLServerToolsMain, frmSQLServerToolsMain.lblMessage, False, "接続中です...", 3)
    End Sub

    ''' <summary>
    ''' Checks each log table in LstLogTable against its source table. ReCheckLogTable reports and
    ''' applies the differences, and this handler keeps only the lines that carry news.
    ''' </summary>
    Private Sub CmdMatch_Click(sender As Object, e As EventArgs) Handles CmdMatch.Click
        '--------------------------
        'ログテーブルと対象テーブルの項目整合性チェック
        '--------------------------
        Dim strMsg As String = ""
        Dim lngCnt As Integer = 0
        Dim strFullName As String = ""
        Dim lngOk As Integer = 0
        Dim objConn As SqlConnection = Nothing
        Dim objCmd As SqlCommand = Nothing
        Dim strConn As String = ""
        Dim bolOpen As Boolean = False
        Dim strLogOwner As String = ""
        Dim strLogTableName As String = ""
        Dim bolRenTable As Boolean = False


        If LstLogTable.Items.Count = 0 Then
            strMsg = "対象となるログテーブルがありません."
            MsgBox(strMsg, MsgBoxStyle.Critical, "確認")
        Else

            ' The busy check comes after the empty-list message, so that message still appears
            ' while another operation is running.
            If mbolReadInfo Then Exit Sub

            strMsg = "ログテーブルの整合性を確認します."
            mRetCode = MsgBox(strMsg, vbQuestion + vbYesNo, "確認")
            If mRetCode = vbYes Then
                TxtLogDetail.Text = ""
                mbolReadInfo = True

                pEnabledCommandBoutton(Me, False, False, True)

                AddLogTitle("■ログテーブルの整合性チェック開始")

                strConn = gConnectString(CmbServer.Text, TxtDbName.Text, TxtUser.Text, TxtPass.Text)

                ' Creating a SqlConnection does not open it; ExecuteQuery and
                ' GetTableName2FieldInf open it later. This Try therefore mostly catches a
                ' connection string that cannot be parsed.
                Try
                    objConn = New SqlClient.SqlConnection(strConn)
                    objCmd = objConn.CreateCommand
                    bolOpen = True

                Catch ex As Exception
                    MsgBox("Connect DataBase" & vbCrLf & ex.Message)
                End Try

                If bolOpen Then

                    For lngCnt = 0 To LstLogTable.Items.Count - 1
                        strFullName = "Checked:" & LstLogTable.Items(lngCnt).ToString
                        pAddListBoxItem(strFullName, LstLog, False, False, True, False, False, False, True)
                        pGetOwnerTable2div(LstLogTable.Items(lngCnt).ToString, strLogOwner, strLogTableName)

                        ' bolRenTable comes back True when any add, delete or type/length section
                        ' ran for this table, even if its ALTER statements failed.
                        pRetVal = ReCheckLogTable(strLogOwner, strLogTableName, objConn, objCmd, strMsg, bolRenTable)

                        If pRetVal = eRetCode.ok Then
                            ' An empty message means the table needed nothing, so its "Checked:"
                            ' line is taken out again and the log shows only tables with changes
                            ' or errors.
                            If strMsg = "" Then
                                LstLog.Items.Remove(strFullName)
                            End If
                            If bolRenTable = True Then
                                lngOk = lngOk + 1
                            End If
                        Else
                            pAddListBoxItem("--" & strMsg, LstLog, False, False, True, False, False, False, True)
                        End If
                    Next
                    LstLog.SelectedItem = -1

                    ' lngOk counts the tables that had any change section run. Zero adds a single
                    ' "no changes" line.
                    If lngOk = 0 Then
                        pAddListBoxItem("--変更はありませんでした.", LstLog, False, False, True, False, False, False, True)
                    End If
                    objConn.Close()
                End If
                pEnabledCommandBoutton(Me, True, True, True)
            End If
        End If

        mbolReadInfo = False
        PutMDIStatusText("")
    End Sub

    ''' <summary>
    ''' Re-reads the catalog and clears LstLog. Any entries moved between LstNotLog and LstCreate
    ''' are lost, because GetTableList refills both lists.
    ''' </summary>
    Private Sub CmdRefesh_Click(sender As Object, e As EventArgs) Handles CmdRefesh.Click
        pRetVal = GetTableList(TxtLogHeader.Text, TxtLogSchema.Text, True, True)
        If pRetVal = eRetCode.failed Then Exit Sub

    End Sub

    ''' <summary>
    ''' LstLogTable is laid over LstTables in Load. The second assignment always makes LstTables the
    ''' opposite of LstLogTable, so exactly one of the two is visible.
    ''' </summary>
    Private Sub CmdOpenLogTable_Click(sender As Object, e As EventArgs) Handles CmdOpenLogTable.Click
        If LstTables.Items.Count < 0 Then Exit Sub

        LstLogTable.Visible = Not LstLogTable.Visible
        LstTables.Visible = Not LstLogTable.Visible

    End Sub

    ''' <summary>
    ''' Saves the connection settings and flushes whatever is in LstLog to the daily file before the
    ''' form goes away.
    ''' </summary>
    Private Sub frmSQLServerToolsConnDb_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        pRetVal = GetSaveFormSetting(False)

        PutlstLog2File()
    End Sub

    ''' <summary>
    ''' Settings are read before anything else so the input controls are filled. MDIf is set before
    ''' any call that writes status text.
    ''' </summary>
    Private Sub frmSQLServerToolsConnDb_Load(sender As Object, e As EventArgs) Handles Me.Load

        pRetVal = GetSaveFormSetting(True)
        ' Fills CmbServer from the saved server list, using the hidden lstDummy as scratch space.
        pRetVal = SetServerList()

        MDIf = frmSQLServerToolsMain

        lstDummy.Visible = False

        'ログテーブル
        LstLogTable.Width = LstTables.Width
        ' Gives LstLogTable the same rectangle as LstTables so that CmdOpenLogTable_Click can swap
        ' between them.
        LstLogTable.Height = LstTables.Height
        LstLogTable.Top = LstTables.Top
        LstLogTable.Left = LstTables.Left
        LstLogTable.Visible = False
        LstLogTable.MultiColumn = False

        ' Fixed pixel size and position for the server information panel that CmdServerInfo_Click
        ' toggles.
        PanInfo.Visible = False
        PanInfo.Width = 424
        PanInfo.Height = 335
        PanInfo.Top = 179
        PanInfo.Left = 258

        TxtLogDetail.Visible = False
        CmdCloseDetail.Visible = False 'ログ詳細閉じるボタン
        CmdCloseDetail.Enabled = True

        FormClear()

        Me.Text = mMSG_APPTITLE & " [ " & Format(pFormNumber, "000") & " ]"

        ' The defaults apply only when the settings file gave no value, so saved prefixes and
        ' schemas win.
        If TxtLogHeader.Text = "" Then TxtLogHeader.Text = "l_"
        If TxtLogSchema.Text = "" Then TxtLogSchema.Text = "log"

    End Sub

    ''' <summary>
    ''' Copies the clicked log line into TxtLogDetail, so a long error message can be read in full.
    ''' </summary>
    Private Sub LstLog_Click(sender As Object, e As EventArgs) Handles LstLog.Click
        If LstLog.Items.Count <= 0 Or LstLog.SelectedItem Is Nothing Then Exit Sub

        TxtLogDetail.Text = LstLog.SelectedItem.ToString
        TxtLogDetail.Visible = True
        CmdCloseDetail.Visible = True
        CmdCloseDetail.Enabled = True

    End Sub

    Private Sub LstLog_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LstLog.SelectedIndexChanged
        If LstLog.Items.Count <= 0 Then Exit Sub

        ' Once the detail box is open, moving the selection (for example with the arrow keys)
        ' keeps its text in step. Before the first click nothing happens.
        If TxtLogDetail.Visible = False Or LstLog.SelectedItem Is Nothing Then Exit Sub

        TxtLogDetail.Text = LstLog.SelectedItem.ToString

    End Sub

    ''' <summary>
    ''' Shows the column list of the selected log table in LstLog. Unlike LstTables_Click, it clears
    ''' LstLog without saving it to the file first.
    ''' </summary>
    Private Sub LstLogTable_Click(sender As Object, e As EventArgs) Handles LstLogTable.Click
        Dim strOwner As String = ""
        Dim strTableName As String = ""

        If LstLogTable.SelectedIndex < 0 Then
            PutMDIStatusText(" ")
            Exit Sub
        End If
        ' A mouse click can raise both SelectedIndexChanged and Click, and both lead here. The
        ' flag only stops a call that starts while another is still running.
        If mbolReadInfo Then Exit Sub
        mbolReadInfo = True

        LstLog.BeginUpdate()
        LstLog.Items.Clear()

        ' The "[owner].[table]" display text is split into owner and table before the column
        ' lookup.
        pGetOwnerTable2div(LstLogTable.SelectedItem.ToString, strOwner, strTableName)
        PutTableName2FieldInfo(strOwner, strTableName)

        LstLog.EndUpdate()
        mbolReadInfo = False
        PutMDIStatusText(LstLogTable.SelectedItem.ToString & "　のフィールド情報")
    End Sub

    ''' <summary>
    ''' Keyboard selection changes go through the same code as a click.
    ''' </summary>
    Private Sub LstLogTable_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LstLogTable.SelectedIndexChanged
        LstLogTable_Click(sender, e)
    End Sub

    ''' <summary>
    ''' Same as LstLogTable_Click, but the current LstLog content is saved to the daily file first.
    ''' PutlstLog2File skips it when it is already a field listing.
    ''' </summary>
    Private Sub LstTables_Click(sender As Object, e As EventArgs) Handles LstTables.Click
        Dim strOwner As String = ""
        Dim strTableName As String = ""

        If LstTables.SelectedIndex < 0 Then
            PutMDIStatusText(" ")
            Exit Sub
        End If
        If mbolReadInfo Then Exit Sub
        mbolReadInfo = True

        LstLog.BeginUpdate()
        PutlstLog2File()
        LstLog.Items.Clear()

        pGetOwnerTable2div(LstTables.SelectedItem.ToString, strOwner, strTableName)
        PutTableName2FieldInfo(strOwner, strTableName)

        LstLog.EndUpdate()

        mbolReadInfo = False
        PutMDIStatusText(LstTables.SelectedItem.ToString & "　のフィールド情報")
    End Sub

    Private Sub LstTables_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LstTables.SelectedIndexChanged
        LstTables_Click(sender, e)
    End Sub

    ''' <summary>
    ''' Double-click moves the item just as the Add button does. It is ignored while a bulk move is
    ''' running.
    ''' </summary>
    Private Sub LstNotLog_DoubleClick(sender As Object, e As EventArgs) Handles LstNotLog.DoubleClick
        If bolAllEvents Then Exit Sub
        CmdAdd_Click(sender, e)
    End Sub

    ''' <summary>
    ''' Double-click on LstCreate sends the item back, just as the Del button does.
    ''' </summary>
    Private Sub LstCreate_DoubleClick(sender As Object, e As EventArgs) Handles LstCreate.DoubleClick
        If bolAllEvents Then Exit Sub
        CmdDel_Click(sender, e)
    End Sub
    ''' <summary>
    ''' Starts a new log section. The previous lines are appended to the daily file and cleared, the
    ''' detail viewer is hidden, and the title goes in first.
    ''' </summary>
    Private Sub AddLogTitle(ByVal strMoji As String)
        PutlstLog2File()
        LstLog.Items.Clear()
        TxtLogDetail.Visible = False
        CmdCloseDetail.Visible = False
        CmdCloseDetail.Enabled = True

        pAddListBoxItem(strMoji, LstLog, False, True, True, False, False, False, True)

        ' Lets the cleared list and the title paint before the long-running work that follows.
        Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Does two jobs for the callers. It appends the four trigger column names to infFd, which is
    ''' passed by reference, so the trigger builder lists them too. It also returns a DDL fragment
    ''' that begins with a comma, to follow the last source column inside CREATE TABLE.
    ''' </summary>
    Private Function AddLogTable2Field(ByRef infFd() As mstFdInfo) As String

        Dim lngFd As Integer
        Dim strCommand As String = ""

        ' With three source columns (UBound 2), the new names land in slots 3 to 6, and
        ' TRIGGER_NUMBER is always the last element. CreateFieldInfo2TriggerSQL stops one short of
        ' the last element, so the identity column is left out of the trigger INSERT and SQL
        ' Server numbers it.
        lngFd = UBound(infFd)
        lngFd = lngFd + 1

        ReDim Preserve infFd(lngFd)

        ' Only Name is set on the appended entries. Their empty TypeName means the
        ' text/ntext/image filter in the trigger builder never skips them.
        infFd(lngFd).Name = mFIELD_TRIGGER_LOG_DATE

        lngFd = lngFd + 1
        ReDim Preserve infFd(lngFd)
        infFd(lngFd).Name = mFIELD_TRIGGER_HOST_NAME

        lngFd = lngFd + 1
        ReDim Preserve infFd(lngFd)
        infFd(lngFd).Name = mFIELD_TRIGGER_MODE

        lngFd = lngFd + 1
        ReDim Preserve infFd(lngFd)
        infFd(lngFd).Name = mFIELD_TRIGGER_NUMBER

        'ログテーブル作成時に付加するフィールド
        strCommand = ",[TRIGGER_LOG_DATE] [datetime] NULL"

        strCommand = strCommand & ",[TRIGGER_HOST_NAME] [varchar] (100) NULL"
        strCommand = strCommand & ",[TRIGGER_MODE] [varchar] (10) NULL"
        ' TRIGGER_NUMBER counts log rows from 1 and later becomes the primary key column. It is
        ' the only added column without NULL.
        strCommand = strCommand & ",[TRIGGER_NUMBER] [int] IDENTITY(1,1)"

        AddLogTable2Field = strCommand
    End Function
    ''' <summary>
    ''' Adds any missing RECORD_CREATE_* column to one table. The function returns Ok when all four
    ''' already exist, Infail when the column read or any ALTER fails, and Other when it ran ALTERs
    ''' and none of them failed. A failed ALTER is logged and the remaining columns are still tried.
    ''' </summary>
    Private Function AddField2CreateInfo(ByVal strOwner As String, ByVal strTableName As String, ByRef rMsg As String) As enumRetCode
        Dim infFd() As mstFdInfo
        Dim lngCnt As Integer = 0
        Dim strCmd As String = ""
        Dim bolRecordCreateDate As Boolean = False
        Dim bolRecordCreateHost As Boolean = False
        Dim bolRecordCreateHostId As Boolean = False
        Dim bolRecordCreateRecordID As Boolean = False

        Dim objConn As SqlConnection = Nothing
        Dim objCmd As SqlCommand = Nothing
        Dim strConn As String = ""
        Dim bolOpen As Boolean = False

        AddField2CreateInfo = enumRetCode.Other

        ReDim infFd(0)

        ' This function builds its own connection for each table rather than sharing one across
        ' the caller's loop.
        strConn = gConnectString(CmbServer.Text, TxtDbName.Text, TxtUser.Text, TxtPass.Text)

        Try
            objConn = New SqlClient.SqlConnection(strConn)
            bolOpen = True
            objCmd = objConn.CreateCommand
        Catch ex As Exception
        End Try

        If bolOpen Then
            ' bolDelIndentity is False here because only the column names are compared.
            pRetVal = GetTableName2FieldInf(infFd, strOwner, strTableName, objConn, objCmd, False)
            If pRetVal = eRetCode.failed Then
                rMsg = "テーブル情報の取得に失敗しまた."

                Return enumRetCode.Infail
            Else
                ' Each column name is tested against the four fixed names by exact text; a
                ' different spelling counts as missing.
                For lngCnt = 0 To UBound(infFd)
                    Select Case infFd(lngCnt).Name
                        Case mFIELD_CREATE_DATE
                            bolRecordCreateDate = True
                        Case mFIELD_CREATE_HOST_NAME
                            bolRecordCreateHost = True
                        Case mFIELD_CREATE_HOST_ID
                            bolRecordCreateHostId = True
                        Case mFIELD_CREATE_RECORD_ID
                            bolRecordCreateRecordID = True
                    End Select
                Next
                If bolRecordCreateDate And bolRecordCreateHost And bolRecordCreateHostId And bolRecordCreateRecordID Then

                    AddField2CreateInfo = enumRetCode.Ok

                Else
                    If Not bolRecordCreateDate Then
                        ' The DEFAULT expressions fill the new columns on later inserts that omit
                        ' them: the server time, the client host name, the host process id, and a
                        ' new GUID for RECORD_CREATE_ID.
                        strCmd = "ALTER TABLE [" & strOwner & "].[" & strTableName & "] ADD [RECORD_CREATE_DATE] [datetime] null DEFAULT (GETDATE()) "
                        ' rMsg is shared by all four ALTER steps. ExecuteQuery clears it on each
                        ' call, so after the loop it holds only the last step's message.
                        pRetVal = ExecuteQuery(strCmd, rMsg, objConn, objCmd)
                        If pRetVal = eRetCode.failed Then
                            AddField2CreateInfo = enumRetCode.Infail
                            pAddListBoxItem("--RECORD_CREATE_DATEの追加に失敗しました." & rMsg, LstLog, False, False, True, False, False, False, True)

                        End If

                    End If

                    If Not bolRecordCreateHost Then
                        strCmd = "ALTER TABLE [" & strOwner & "].[" & strTableName & "] ADD [RECORD_CREATE_HOST] [varchar] (50) null DEFAULT (HOST_NAME()) "
                        pRetVal = ExecuteQuery(strCmd, rMsg, objConn, objCmd)
                        If pRetVal = eRetCode.failed Then
                            AddField2CreateInfo = enumRetCode.Infail
                            pAddListBoxItem("--RECORD_CREATE_HOSTの追加に失敗しました." & rMsg, LstLog, False, False, True, False, False, False, True)

                        End If
                    End If

                    If Not bolRecordCreateHostId Then
                        strCmd = "ALTER TABLE [" & strOwner & "].[" & strTableName & "] ADD [RECORD_CREATE_HOST_ID] [varchar] (50) null DEFAULT (HOST_ID()) "
                        pRetVal = ExecuteQuery(strCmd, rMsg, objConn, objCmd)
                        If pRetVal = eRetCode.failed Then
                            AddField2CreateInfo = enumRetCode.Infail
                            pAddListBoxItem("--RECORD_CREATE_HOST_IDの追加に失敗しました." & rMsg, LstLog, False, False, True, False, False, False, True)
                        End If

                    End If

                    If Not bolRecordCreateRecordID Then
                        strCmd = "ALTER TABLE [" & strOwner & "].[" & strTableName & "] ADD [RECORD_CREATE_ID] [uniqueidentifier] DEFAULT NEWID()"
                        pRetVal = ExecuteQuery(strCmd, rMsg, objConn, objCmd)
                        If pRetVal = eRetCode.failed Then
                            AddField2CreateInfo = enumRetCode.Infail

                            pAddListBoxItem("--RECORD_CREATE_IDの追加に失敗しました." & rMsg, LstLog, False, False, True, False, False, False, True)
                        End If

                    End If
                End If

            End If
            ' Reached only when bolOpen is True, that is, when the connection and command objects
            ' exist.
            objCmd.Dispose()
            objConn.Close()
        End If

        objCmd = Nothing
        objConn = Nothing

    End Function

    ''' <summary>
    ''' Checks the connection inputs in a fixed order and stops at the first one that is empty. It
    ''' shows one message and moves focus to that control if it can take focus.
    ''' </summary>
    Private Function ChkFromData2ServerInfo() As enumRetCode
        Dim ctrl As Control = CmbServer
        Dim strMsg As String = ""
        ChkFromData2ServerInfo = enumRetCode.Ok

        If CmbServer.Text = "" Then
            strMsg = "サーバー名が未設定です."
            ctrl = CmbServer
        ElseIf TxtDbName.Text = "" Then
            strMsg = "データベース名が未設定です."
            ctrl = TxtDbName
        ElseIf TxtUser.Text = "" Then
            strMsg = "ユーザーが未設定です."
            ctrl = TxtUser
        ElseIf TxtPass.Text = "" And ChkPassword.Checked = False Then
            strMsg = "パスワードが未設定です."
            ctrl = TxtPass
        ElseIf IsNull(TxtLogHeader.Text, True) Then
            strMsg = "ログテーブル接頭文字が未設定です."
            ctrl = TxtLogHeader
        ElseIf IsNull(TxtLogSchema.Text, True) Then
            strMsg = "ログテーブル所有スキーマが未設定です."
            ctrl = TxtLogSchema
        End If

        If strMsg <> "" Then
            MsgBox(strMsg, vbCritical, "確認")
            ChkFromData2ServerInfo = enumRetCode.Infail
            If ctrl.Enabled Then ctrl.Focus()
        End If
    End Function

    ''' <summary>
    ''' Creates the log table for one source table and then the objects that depend on it. Each step
    ''' runs even if an earlier one failed; the result is Infail if any step failed, and every
    ''' failure is logged to LstLog. The caller's connection must be closed on entry, because this
    ''' function opens it for the column read.
    ''' </summary>
    Private Function CrateLogTableTrigger(ByVal strOwner As String, ByVal strTableName As String,
                                          ByVal strLogOwner As String, ByVal strLogHeader As String,
                                          ByVal objConn As SqlConnection, ByVal objCmd As SqlCommand,
                                          ByRef rLogTableName As String) As enumRetCode
        Dim objReader As SqlDataReader = Nothing
        Dim strSQLLog As String = ""
        Dim strCmpCrtLog2 As String = ""
        Dim lngFieldCount As Integer = -1
        Dim infFd() As mstFdInfo
        Dim strType As String = ""
        CrateLogTableTrigger = enumRetCode.Ok

        Dim lngPlace As Integer = 0
        Dim strErrMsg As String = ""
        Dim infField As mstFdInfo

        ' Like the other column readers, this starts from a one-slot array. lngFieldCount starting
        ' at -1 makes the first column land in slot 0.
        ReDim infFd(0)

        lngFieldCount = -1
        ' Single quotes in names are doubled to keep the string literal intact. A table named
        ' O'Hara becomes 'O''Hara'.
        strSQLLog = "sp_columns @table_name='" & Replace(strTableName, "'", "''") & "'"
        If strOwner <> "" Then strSQLLog = strSQLLog & ",@table_owner = '" & Replace(strOwner, "'", "''") & "'"

        objCmd.CommandText = strSQLLog

        objConn.Open()
        objReader = objCmd.ExecuteReader

        Do While (objReader.Read())
            strType = objReader("TYPE_NAME").ToString
            ' sp_columns reports identity columns as, for example, "int identity". InStr finds
            ' "identity" at 5, the first space is at 4, and Mid/Trim leave "int", so the log
            ' column is a plain int and the trigger can insert copied values into it.
            If InStr(strType, "identity") > 1 Then
                lngPlace = InStr(strType, " ")
                strType = Trim(Mid(strType, 1, lngPlace))
            End If
            strCmpCrtLog2 = "[" & objReader("COLUMN_NAME").ToString & "] "
            strCmpCrtLog2 = strCmpCrtLog2 & " [" & strType & "] "

            infField.Name = objReader("COLUMN_NAME").ToString
            ' Only strType, which has identity removed, goes into the CREATE TABLE text. The
            ' stored TypeName keeps the raw value, and CreateFieldInfo2TriggerSQL strips it again
            ' later.
            infField.DataType = pIn2Number(objReader("DATA_TYPE"))
            infField.TypeName = objReader("TYPE_NAME").ToString
            infField.DataLen = pIn2Number(objReader("PRECISION"))
            infField.DataScale = pIn2Number(objReader("SCALE"))

            lngFieldCount = lngFieldCount + 1
            ReDim Preserve infFd(lngFieldCount)
            infFd(lngFieldCount) = infField

            strCmpCrtLog2 = strCmpCrtLog2 & CreateDataType2SQLfield(infField)
            ' Every copied column is declared NULL whatever the source's nullability, and no
            ' source default or constraint is carried over.
            strCmpCrtLog2 = strCmpCrtLog2 & " NULL "

            ' The first column also starts the statement and sets rLogTableName. Later columns are
            ' appended with a leading comma. For [dbo].[Orders](Id int, Name nvarchar(50)), the
            ' statement begins "CREATE TABLE [log].[l_dbo_Orders](" followed by "[Id]  [int]
            ' NULL" and ",[Name]  [nvarchar] (50)  NULL".
            If lngFieldCount = 0 Then
                rLogTableName = "[" & strLogOwner & "].[" & strLogHeader & strTableName & "]"
                strSQLLog = "CREATE TABLE " & rLogTableName & "(" & vbCrLf
                strSQLLog = strSQLLog & strCmpCrtLog2 & vbCrLf
            Else
                strSQLLog = strSQLLog & "," & strCmpCrtLog2 & vbCrLf
            End If
        Loop
        ' The trigger columns are added to infFd here. The same array then feeds CreateTrigger, so
        ' both the table and the triggers share one column order.
        strSQLLog = strSQLLog & AddLogTable2Field(infFd)
        strSQLLog = strSQLLog & ") ON [PRIMARY]" & vbCrLf

        objReader.Close()
        ' The reader and the connection must be closed first, because ExecuteQuery opens the same
        ' connection again and SqlConnection.Open throws when it is already open.
        objConn.Close()

        pRetVal = ExecuteQuery(strSQLLog, strErrMsg, objConn, objCmd)
        If pRetVal = eRetCode.failed Then
            CrateLogTableTrigger = enumRetCode.Infail
            pAddListBoxItem("Create Log table:" & strErrMsg, LstLog, False, False, True, False, False, False, True)
        End If

        ' The ALTER targets the raw bracketed log table name, while the constraint name passes the
        ' table name through pReplaceNGKeyWord.
        strSQLLog = "ALTER TABLE [" & strLogOwner & "].[" & strLogHeader & strTableName & "]" & vbCrLf
        strSQLLog = strSQLLog & " ADD CONSTRAINT PK_" & strLogHeader & pReplaceNGKeyWord(strTableName) & " PRIMARY KEY "

        strSQLLog = strSQLLog & vbCrLf
        strSQLLog = strSQLLog & "   NONCLUSTERED (TRIGGER_NUMBER) " & vbCrLf
        ' FILLFACTOR 80 leaves a fifth of each index leaf page free when the index is built.
        strSQLLog = strSQLLog & "   WITH FILLFACTOR = 80 "

        strSQLLog = strSQLLog & " ON [PRIMARY]"

        pRetVal = ExecuteQuery(strSQLLog, strErrMsg, objConn, objCmd)
        If pRetVal = eRetCode.failed Then
            CrateLogTableTrigger = enumRetCode.Infail
            pAddListBoxItem("Create Primary Key:" & strErrMsg, LstLog, False, False, True, False, False, False, True)
        End If

        ' A nonclustered index on TRIGGER_LOG_DATE, ascending, supports lookups by time of change.
        strSQLLog = "CREATE NONCLUSTERED INDEX [IDX_" & strLogHeader & pReplaceNGKeyWord(strTableName) & "_001] " & vbCrLf
        strSQLLog = strSQLLog & "   ON [" & strLogOwner & "].[" & strLogHeader & strTableName & "] " & vbCrLf
        strSQLLog = strSQLLog & " (" & vbCrLf
        strSQLLog = strSQLLog & "   [TRIGGER_LOG_DATE] Asc" & vbCrLf
        strSQLLog = strSQLLog & " ) ON [PRIMARY]"

        pRetVal = ExecuteQuery(strSQLLog, strErrMsg, objConn, objCmd)
        If pRetVal = eRetCode.failed Then
            CrateLogTableTrigger = enumRetCode.Infail
            pAddListBoxItem("Create Log Index:" & strErrMsg, LstLog, False, False, True, False, False, False, True)

        End If
        ' The triggers go on the source table under the source owner, and they insert into the log
        ' table under strLogOwner.
        pRetVal = CreateTrigger(strOwner, strTableName, strLogOwner, strLogHeader, infFd, strErrMsg, objConn, objCmd)

        If pRetVal = eRetCode.failed Then CrateLogTableTrigger = enumRetCode.Infail

        Return CrateLogTableTrigger

    End Function

    ''' <summary>
    ''' Adds the size suffix for a column from its sp_columns DATA_TYPE code. Codes 2 and 3 get
    ''' (precision,scale), for example PRECISION 10 and SCALE 2 give "(10,2) ". money and smallmoney
    ''' take no precision and are left bare. The listed string and binary codes get (length). Every other
    ''' code gets nothing. The same text is used for the DDL and for the field display.
    ''' </summary>
    Private Function CreateDataType2SQLfield(ByVal InfF As mstFdInfo) As String
        Dim strCmp As String = ""

        Select Case InfF.DataType
            Case 2, 3
                If InfF.TypeName = "money" Or InfF.TypeName = "smallmoney" Then

                Else
                    strCmp = "(" & InfF.DataLen.ToString & "," & InfF.DataScale.ToString & ") "
                End If
            Case -9, -8, 12, 1, -3, -2 'nvarchar  -9
                strCmp = "(" & InfF.DataLen.ToString & ") "
            Case -10, -1, -7, -6, -5, -4, 0
            Case Else

        End Select
        Return strCmp
    End Function
    ''' <summary>
    ''' Creates the _UPD trigger and then the _DEL trigger from one column list. Either failure is
    ''' logged and makes the result Infail, and the second trigger is tried even if the first
    ''' failed. The function leaves strMsg holding the message of the second statement.
    ''' </summary>
    Private Function CreateTrigger(ByVal strOwner As String, ByVal strTableName As String, ByVal strLogOwner As String,
                                   ByVal strHead As String, ByVal infField() As mstFdInfo, ByRef strMsg As String,
                                   ByVal objConn As SqlConnection, ByVal objCmd As SqlCommand) As enumRetCode
        Dim intCnt As Integer = 0
        Dim strTriggerName As String = ""
        Dim strCmd As String = ""

        CreateTrigger = enumRetCode.Ok
        For intCnt = 0 To 1
            If intCnt = 0 Then
                strTriggerName = mMSG_UPD
            Else
                strTriggerName = mMSG_DEL
            End If
            ' The builder runs its own DROP TRIGGER first, so the connection is opened and closed
            ' twice for each trigger.
            strCmd = CreateFieldInfo2TriggerSQL(strHead, strOwner, strTableName, strTriggerName, strLogOwner, infField, objConn, objCmd)

            pRetVal = ExecuteQuery(strCmd, strMsg, objConn, objCmd)
            If pRetVal = eRetCode.failed Then
                CreateTrigger = enumRetCode.Infail
                pAddListBoxItem("Create Trigger:" & strMsg, LstLog, False, False, True, False, False, False, True)
            End If
        Next


    End Function

    ''' <summary>
    ''' Returns the CREATE TRIGGER text after dropping any trigger of the same name. The drop's
    ''' result is ignored, since the first creation has nothing to drop. infFd is passed ByVal, but
    ''' arrays are reference types, so the identity trimming below also changes the caller's
    ''' entries.
    ''' </summary>
    Private Function CreateFieldInfo2TriggerSQL(ByVal strHead As String, ByVal strOwner As String, ByVal strTableName As String, ByVal strTriggerNameRear As String, ByVal strLogOwner As String,
                                               ByVal infFd() As mstFdInfo, ByVal objConn As SqlConnection, ByVal objCmd As SqlCommand) As String

        '------------------
        '項目リストを元にトリガー作成SQL文生成
        '------------------
        Dim strCmdTrigger As String = ""
        ' The loops run to lngFd - 1, so the last element is never listed. After AddLogTable2Field
        ' that element is TRIGGER_NUMBER, which lets the identity fill itself.
        Dim lngFd As Integer = UBound(infFd)
        Dim strMsg As String = ""
        Dim intCnt As Integer = 0
        Dim intCnt2 As Integer = 0
        Dim lngCnt As Integer = 0
        Dim strLoweType As String = ""

        '-----------------
        '既存トリガー削除
        '-----------------
        strCmdTrigger = "DROP TRIGGER [" & strOwner & "].[trg_" & pReplaceNGKeyWord(strTableName) & strTriggerNameRear & "]"
        pRetVal = ExecuteQuery(strCmdTrigger, strMsg, objConn, objCmd)
        If pRetVal = eRetCode.failed Then

        End If

        '-----------------------
        'フィールド名の作成
        '-----------------------
        For intCnt = 0 To lngFd - 1
            ' SQL Server does not allow text, ntext or image columns to be referenced in the
            ' deleted table of an AFTER trigger. Such columns are skipped in both loops and stay
            ' NULL in the log.
            strLoweType = LCase(Trim(infFd(intCnt).TypeName))
            If strLoweType = "text" Then
                Continue For
            ElseIf strLoweType = "ntext" Then
                Continue For
            ElseIf strLoweType = "image" Then
                Continue For
            End If
            ' Here the match must be after position 1. "int identity" gives 5, and Mid keeps the
            ' first 4 characters, "int ". Later passes over the same array find no "IDENTITY" and
            ' leave it alone.
            intCnt2 = InStr(UCase(infFd(intCnt).TypeName), "IDENTITY")
            If intCnt2 > 1 Then
                infFd(intCnt).TypeName = Mid(infFd(intCnt).TypeName, 1, intCnt2 - 1)
            End If

            ' lngCnt counts only the columns that were kept, so the trigger header and the first
            ' name are written at the first kept column even when index 0 was skipped.
            If lngCnt = 0 Then
                strCmdTrigger = " Create TRIGGER [" & strOwner & "].[trg_" & pReplaceNGKeyWord(strTableName) & strTriggerNameRear & "]" & vbCrLf
                strCmdTrigger = strCmdTrigger & " ON [" & strOwner & "].[" & strTableName & "]" & vbCrLf
                If strTriggerNameRear = mMSG_UPD Then
                    strCmdTrigger = strCmdTrigger & " AFTER UPDATE " & vbCrLf
                Else
                    strCmdTrigger = strCmdTrigger & " AFTER DELETE " & vbCrLf
                End If

                strCmdTrigger = strCmdTrigger & " AS " & vbCrLf
                strCmdTrigger = strCmdTrigger & " INSERT INTO [" & strLogOwner & "].[" & strHead & strTableName & "] " & vbCrLf
                strCmdTrigger = strCmdTrigger & "   ( " & vbCrLf
                strCmdTrigger = strCmdTrigger & "    [" & infFd(intCnt).Name & "]"
            Else
                strCmdTrigger = strCmdTrigger & ",[" & infFd(intCnt).Name & "]"
                ' The line break after every fifth index (5, 10, ...) only keeps the SQL text
                ' readable; it has no effect on the statement.
                If intCnt Mod 5 = 0 Then strCmdTrigger = strCmdTrigger & vbCrLf

            End If
            lngCnt = lngCnt + 1
        Next
        ' Closes the INSERT column list. The SELECT below must produce the same number of values
        ' in the same order, so both loops apply the same skip rules.
        strCmdTrigger = strCmdTrigger & vbCrLf & ")" & vbCrLf

        '-------------------
        'トリガーフィールド値
        '-------------------
        lngCnt = 0
        For intCnt = 0 To lngFd - 1
            strLoweType = LCase(Trim(infFd(intCnt).TypeName))
            If strLoweType = "text" Then
                Continue For
            ElseIf strLoweType = "ntext" Then
                Continue For
            ElseIf strLoweType = "image" Then
                Continue For
            End If

            ' For a table named Orders whose name pReplaceNGKeyWord leaves unchanged, the result
            ' reads: Create TRIGGER [dbo].[trg_Orders_UPD] ON [dbo].[Orders] AFTER UPDATE AS
            ' INSERT INTO [log].[l_dbo_Orders]
            ' ([Id],[Name],[TRIGGER_LOG_DATE],[TRIGGER_HOST_NAME],[TRIGGER_MODE]) Select
            ' [Id],[Name],GETDATE(),HOST_NAME(),'_UPD' From deleted.
            If lngCnt = 0 Then
                strCmdTrigger = strCmdTrigger & " Select " & vbCrLf

                strCmdTrigger = strCmdTrigger & "    [" & infFd(intCnt).Name & "] "
            Else

                Select Case infFd(intCnt).Name
                    Case mFIELD_TRIGGER_LOG_DATE
                        strCmdTrigger = strCmdTrigger & ",GETDATE()"
                    Case mFIELD_TRIGGER_HOST_NAME
                        strCmdTrigger = strCmdTrigger & ",HOST_NAME()"
                    Case mFIELD_TRIGGER_MODE
                        ' TRIGGER_MODE stores the suffix itself, '_UPD' or '_DEL', which tells the
                        ' two kinds of log rows apart.
                        strCmdTrigger = strCmdTrigger & ",'" & strTriggerNameRear & "'"
                    Case Else
                        strCmdTrigger = strCmdTrigger & ",[" & infFd(intCnt).Name & "] "
                End Select
                If intCnt Mod 5 = 0 Then strCmdTrigger = strCmdTrigger & vbCrLf
            End If
            lngCnt = lngCnt + 1
        Next
        ' Both triggers read from deleted, so an update logs the row as it was before the change
        ' and a delete logs the removed row. Each affected row gives one log row.
        strCmdTrigger = strCmdTrigger & vbCrLf & " From deleted "

        Return strCmdTrigger
    End Function

    ''' <summary>
    ''' Runs one statement that returns no rows on a connection that must be closed on entry. The
    ''' function opens the connection, executes, and closes it again. On any exception it returns
    ''' Infail with the exception text in rMsg.
    ''' </summary>
    Private Function ExecuteQuery(ByVal Sql As String, ByRef rMsg As String, ByVal objConn As SqlConnection,
                                  ByVal objCmd As SqlCommand) As enumRetCode
        'SQL文処理
        ExecuteQuery = enumRetCode.Ok

        Dim bolOpen As Boolean = False

        ' Cleared first so a caller can treat an empty rMsg as success, as CmdMatch_Click does.
        rMsg = ""

        objCmd.CommandText = Sql

        Try
            objConn.Open()
            bolOpen = True
            objCmd.ExecuteNonQuery()
            objCmd.Dispose()
        Catch e As Exception
            ExecuteQuery = enumRetCode.Infail
            rMsg = e.Message
        Finally
            ' Close is called only when Open succeeded, so a failed Open is reported through rMsg
            ' alone.
            If bolOpen Then objConn.Close()
        End Try
    End Function
    ''' <summary>
    ''' Returns the form to its unconnected state. The lists are emptied and the operation controls
    ''' disabled, but the input texts are kept so the user can reconnect straight away.
    ''' </summary>
    Private Sub FormClear()

        Me.Text = mMSG_APPTITLE & " [ " & Format(pFormNumber, "000") & " ]"

        LstTables.Items.Clear()
        LstNotLog.Items.Clear()
        LstCreate.Items.Clear()
        LstLog.Items.Clear()
        LstLogTable.Items.Clear()
        LstSchema.Items.Clear()

        TxtLogDetail.Text = ""
        lblNum.Text = ""

        PanDetail.Enabled = False
        CmdDisConnect.Enabled = False
        CmdRefesh.Enabled = False
        CmdOpenLogTable.Enabled = False

        CmdConnect.Enabled = True
        CmbServer.Enabled = True
        TxtDbName.Enabled = True
        TxtUser.Enabled = True
        TxtPass.Enabled = True

    End Sub
    ''' <summary>
    ''' Lists one table's columns in LstLog. The first line carries mMSG_TABLEINFO, followed by one
    ''' line per column: the name padded to 20, a tab, the type with its size padded to 15, then
    ''' "null" or "not null". A row count from a second query goes into lblTableRows.
    ''' </summary>
    Private Function PutTableName2FieldInfo(ByVal strOwner As String, ByVal strTableName As String) As enumRetCode
        '---------------------
        'フィールド一覧をテーブルログに出力
        '---------------------
        Dim strCmd As String = ""
        Dim strView As String = ""
        Dim strTypeName As String = ""

        Dim infFd As mstFdInfo

        Dim objConn As SqlConnection = Nothing
        Dim objCmd As SqlCommand = Nothing
        Dim objReader As SqlDataReader = Nothing
        Dim strConn As String = ""
        Dim bolOpen As Boolean = False

        PutTableName2FieldInfo = enumRetCode.Ok

        LstLog.Items.Clear()

        TxtLogDetail.Visible = False
        CmdCloseDetail.Visible = False
        CmdCloseDetail.Enabled = True

        ' Reset first so the label shows 0 if the count query finds no row.
        lblTableRows.Text = 0

        If strOwner <> "" Then
            strView = mMSG_TABLEINFO & ":" & "[" & strOwner & "].[" & strTableName & "]"
        Else
            strView = mMSG_TABLEINFO & ":" & "[" & strTableName & "]"
        End If

        LstLog.Items.Add(strView)

        strConn = gConnectString(CmbServer.Text, TxtDbName.Text, TxtUser.Text, TxtPass.Text)
        Try
            objConn = New SqlClient.SqlConnection(strConn)
            objCmd = objConn.CreateCommand
        Catch ex As Exception
        End Try

        ' Quoting follows the same rule as in CrateLogTableTrigger, and the owner is added only
        ' when one is known.
        strCmd = "sp_columns @table_name='" & Replace(strTableName, "'", "''") & "'"
        If strOwner <> "" Then strCmd = strCmd & ",@table_owner ='" & Replace(strOwner, "'", "''") & "'"
        Try
            objCmd.CommandText = strCmd
            objConn.Open()
            bolOpen = True
            objReader = objCmd.ExecuteReader
            '型名【TYPE_NAME】:int: 列の長さの取得がない
            '型名PRECISION（または文字型の長さ)
            '：数値型の有効桁数 を求める場合

            Do While (objReader.Read())

                strView = pAddRightSpace(objReader("COLUMN_NAME").ToString, 20)

                infFd.Name = objReader("COLUMN_NAME").ToString
                infFd.DataType = pIn2Number(objReader("DATA_TYPE"))
                infFd.TypeName = objReader("TYPE_NAME").ToString
                infFd.DataLen = pIn2Number(objReader("PRECISION"))
                infFd.DataScale = pIn2Number(objReader("SCALE"))

                ' Uses the same size suffix as the DDL builder, so an nvarchar column with
                ' PRECISION 50 shows as "nvarchar(50) ".
                strTypeName = objReader("TYPE_NAME").ToString & CreateDataType2SQLfield(infFd)

                strView = strView & vbTab & pAddRightSpace(strTypeName, 15)

                ' sp_columns reports NULLABLE as 0 for a column that does not allow NULL.
                If pIn2Number(objReader("NULLABLE").ToString) = 0 Then
                    strView = strView & " not null"
                Else
                    strView = strView & " null"
                End If

                LstLog.Items.Add(strView)
            Loop

        Catch ex As Exception
            PutTableName2FieldInfo = enumRetCode.Infail
            strView = "テーブル:" & strTableName
            strView = strView & vbCrLf & "フィールド情報取得に失敗しました."
            strView = strView & vbCrLf & " " & ex.Message
            strView = strView & vbCrLf & "のエラーがありました."
            MsgBox(strView, vbCritical, "確認")
        Finally
            ' The row count runs in Finally, but only when the first connection opened. It uses a
            ' fresh connection object built from the same string.
            If bolOpen Then
                If objReader IsNot Nothing Then objReader.Close()
                objConn.Close()


                objConn = New SqlConnection(strConn)
                objCmd = objConn.CreateCommand()
                ' Reads the rows column of sysindexes for the named table. The filter is on the
                ' table name alone, not the owner, and only the first row returned is used.
                strCmd = "Select rows as 件数"
                strCmd = strCmd & " From sysindexes as i"
                strCmd = strCmd & "   INNER JOIN sysobjects as o"
                strCmd = strCmd & "       ON i.id = o.id "
                strCmd = strCmd & " Where o.name = '" & Replace(strTableName, "'", "''") & "' "
                objCmd.CommandText = strCmd

                objConn.Open()
                objReader = objCmd.ExecuteReader

                If objReader.Read() Then
                    ' The count is shown with thousands separators, so 12345 becomes "12,345".
                    lblTableRows.Text = Format(pIn2Number(objReader("件数")), "#,##0")
                End If

                objReader.Close()
                objConn.Close()

            End If

        End Try

    End Function
    ''' <summary>
    ''' Reads all user tables and sorts them into lists. Log tables, identified by prefix and owner,
    ''' go to LstLogTable; every other table goes to both LstTables and LstNotLog. Then it removes
    ''' from LstNotLog every source table that already has a log table, records the connection
    ''' inputs on the main form, and reloads the schema list.
    ''' </summary>
    Private Function GetTableList(Optional ByVal strHead As String = "",
                                  Optional ByVal strLogOwner As String = "",
                                  Optional ByVal bolEnabledButton As Boolean = True,
                                  Optional ByVal bolClearLog As Boolean = True) As enumRetCode

        Dim objConn As SqlConnection = Nothing
        Dim objCmd As SqlCommand = Nothing
        Dim objReader As SqlDataReader = Nothing

        Dim enmVer As enumSQLServerVer = enumSQLServerVer.vErr

        Dim strConn As String = ""
        Dim strOwner As String = ""
        Dim strTableName As String = ""
        Dim strView As String = ""

        Dim infLogTable() As TableRecord
        Dim infObjectTable() As TableRecord
        Dim lngLogTable As Integer = -1
        Dim lngObjectTable As Integer = -1
        Dim lngCntLog As Integer = 0
        Dim lngCntObject As Integer = 0
        GetTableList = enumRetCode.Ok
        Dim bolOpen As Boolean = False
        Dim bolOpen2 As Boolean = False
        Dim strSql As String = ""
        Dim strDbInfo As String = ""

        If bolEnabledButton Then pEnabledCommandBoutton(Me, False, False, True)

        PutMDIStatusText("データベース接続中です...")

        LstTables.Items.Clear()
        LstNotLog.Items.Clear()
        LstCreate.Items.Clear()
        LstLogTable.Items.Clear()

        ' CmdDelLogTables_Click passes False here so that its drop results stay visible after the
        ' reload.
        If bolClearLog Then LstLog.Items.Clear()
        lblNum.Text = ""
        ReDim infLogTable(0)
        ReDim infObjectTable(0)

        lngLogTable = -1

        strDbInfo = CmbServer.Text & vbTab & TxtDbName.Text & vbTab & TxtUser.Text & vbTab & TxtPass.Text

        strConn = gConnectString(CmbServer.Text, TxtDbName.Text, TxtUser.Text, TxtPass.Text)

        Try
            enmVer = pGetSQLServerVersion(CmbServer.Text, TxtDbName.Text, TxtUser.Text, TxtPass.Text)

            ' The catalog query depends on the detected server version. The 2000 query also drops
            ' objects with a negative status, and the fallback reads sys.all_objects without
            ' system-shipped objects. Every branch returns TABLE_NAME and TABLE_OWNER, which the
            ' loop reads by name.
            Select Case enmVer
                Case enumSQLServerVer.v2000
                    strSql = "SELECT "
                    strSql = strSql & " o.name as TABLE_NAME"
                    strSql = strSql & ",u.NAME AS TABLE_OWNER"
                    strSql = strSql & " FROM sysobjects as o"
                    strSql = strSql & "   INNER JOIN sysusers as u"
                    strSql = strSql & "       ON o.uid = u.uid"
                    strSql = strSql & " WHERE o.xtype = 'u'"
                    strSql = strSql & " And o.STATUS >= 0"
                    strSql = strSql & " Order By 2,1"
                Case enumSQLServerVer.v2005, enumSQLServerVer.v2008, enumSQLServerVer.v2012
                    strSql = "SELECT "
                    strSql = strSql & " o.name as TABLE_NAME"
                    strSql = strSql & ",u.NAME AS TABLE_OWNER"
                    strSql = strSql & " FROM sysobjects as o"
                    strSql = strSql & "   INNER JOIN sysusers as u"
                    strSql = strSql & "       ON o.uid = u.uid"
                    strSql = strSql & " WHERE o.xtype = 'u'"
                    strSql = strSql & " Order By 2,1"
                Case enumSQLServerVer.vErr
                    strSql = "Select distinct"
                    strSql = strSql & " TABLE_NAME = Name"
                    strSql = strSql & ",TABLE_OWNER     = convert(sysname,schema_name(schema_id))"
                    strSql = strSql & ",TABLE_TYPE =TYPE_DESC"
                    strSql = strSql & " From sys.all_objects"
                    strSql = strSql & " where TYPE_DESC = 'USER_TABLE'"
                    strSql = strSql & " And is_ms_shipped = 0 "
                    strSql = strSql & " Order By 2,1"
            End Select

            objConn = New SqlClient.SqlConnection(strConn)
            bolOpen2 = True

            objCmd = objConn.CreateCommand
            objCmd.CommandText = strSql

            objConn.Open()
            PutMDIStatusText("テーブル情報取得中です...")
            objReader = objCmd.ExecuteReader
            bolOpen = True

            Do While (objReader.Read())
                strOwner = objReader("TABLE_OWNER").ToString
                strTableName = objReader("TABLE_NAME").ToString
                strView = "[" & strOwner & "].[" & strTableName & "]"

                ' sysdiagrams is never listed in either list.
                If strTableName <> "sysdiagrams" Then
                    ' A table counts as a log table only when its name starts with the prefix and
                    ' its owner equals the log schema. With "l_" and "log", [log].[l_dbo_Orders]
                    ' qualifies but [dbo].[l_items] does not.
                    If InStr(strTableName, strHead) = 1 And strOwner = strLogOwner Then
                        LstLogTable.Items.Add(strView)

                        lngLogTable = lngLogTable + 1
                        ReDim Preserve infLogTable(lngLogTable)

                        infLogTable(lngLogTable).TableName = strTableName
                        infLogTable(lngLogTable).Owner = strOwner
                        infLogTable(lngLogTable).PutName = strView
                    Else

                        LstTables.Items.Add(strView)
                        LstNotLog.Items.Add(strView)
                        lngObjectTable = lngObjectTable + 1

                        ReDim Preserve infObjectTable(lngObjectTable)
                        infObjectTable(lngObjectTable).TableName = strTableName
                        infObjectTable(lngObjectTable).Owner = strOwner
                        infObjectTable(lngObjectTable).PutName = strView

                    End If
                End If
            Loop

            ' Removes from the "no log yet" list every source table that already has a log table.
            ' The prefix and the source owner are cut off the log table name. Example: "l_dbo_Orders"
            ' with prefix "l_" leaves "Orders". Matching uses the table name only, so a table
            ' with that name under any owner is removed.
            If lngLogTable > -1 Then

                ' Runs the removal described above, once for each log table found.
                For lngCntLog = 0 To lngLogTable
                    pGetLogOwnerTable2div(infLogTable(lngCntLog).TableName, strHead, strOwner, strTableName)
                    For lngCntObject = 0 To lngObjectTable
                        If infObjectTable(lngCntObject).TableName = strTableName Then
                            strView = "[" & infObjectTable(lngCntObject).Owner & "].[" & infObjectTable(lngCntObject).TableName & "]"
                            Try
                                LstNotLog.Items.Remove(strView)
                            Catch ex As Exception
                            End Try
                        End If
                    Next
                Next
            End If
            ' Reached only when the table read did not throw, so only inputs that worked are added
            ' to the main form's list and to the server combo.
            pAddListBoxItem(strDbInfo, MDIf.lstDbInfo, True, False, True, False, False, False, True)
            pAddComboBoxItem(CmbServer.Text, CmbServer, True, False, False)

        Catch ex As Exception
            GetTableList = enumRetCode.Infail
            MsgBox("GetTableInfo" & vbCrLf & ex.Message)

        Finally
            ' The reader is closed only if ExecuteReader returned, and the connection only if its
            ' object was created.
            If bolOpen Then objReader.Close()
            If bolOpen2 Then objConn.Close()
        End Try

        If LstTables.Items.Count > 0 Then LstTables.Focus()
        ' lblNum counts source tables only; log tables are not included.
        lblNum.Text = LstTables.Items.Count.ToString
        PutMDIStatusText("")
        If bolEnabledButton Then pEnabledCommandBoutton(Me, True, True, True)


        ' Runs after every table reload, so ChkSchemaName in CmdCreateLog_Click sees the current
        ' schemas.
        PutSchemaList()

    End Function

    ''' <summary>
    ''' Fills rInf with one entry per sp_columns row and returns Infail when no row came back. With
    ''' no rows the array still holds the single empty entry made by ReDim rInf(0). The caller's
    ''' connection must be closed on entry; this function opens and closes it.
    ''' </summary>
    Private Function GetTableName2FieldInf(ByRef rInf() As mstFdInfo, ByVal strOwner As String, ByVal strTableName As String,
                                                ByVal objConn As SqlConnection, ByVal objCmd As SqlCommand, Optional ByVal bolDelIndentity As Boolean = False) As enumRetCode
        '--------------------
        'テーブルフィールド一覧取得
        '--------------------
        Dim strCmd As String = ""
        Dim intCnt As Integer = -1
        Dim objReader As SqlDataReader = Nothing
        Dim bolOpen As Boolean = False

        GetTableName2FieldInf = enumRetCode.Ok
        ReDim rInf(0)

        strCmd = "sp_columns @table_name='" & Replace(strTableName, "'", "''") & "' "
        If strOwner <> "" Then strCmd = strCmd & ",@table_owner ='" & Replace(strOwner, "'", "''") & "'"
        Try
            objCmd.CommandText = strCmd
            objConn.Open()
            bolOpen = True
            objReader = objCmd.ExecuteReader

            Do While (objReader.Read())
                intCnt = intCnt + 1

                ReDim Preserve rInf(intCnt)
                With rInf(intCnt)
                    .Name = objReader("COLUMN_NAME").ToString
                    .DataType = pIn2Number(objReader("DATA_TYPE"))
                    .TypeName = Trim(objReader("TYPE_NAME").ToString)
                    .DataLen = pIn2Number(objReader("PRECISION"))
                    .DataScale = pIn2Number(objReader("SCALE"))
                    If bolDelIndentity Then
                        ' With bolDelIndentity, "int identity" has " IDENTITY" at 4. Mid keeps
                        ' "int " and Trim leaves "int", so types from log and source tables
                        ' compare equal even though only the source column is an identity.
                        If InStr(UCase(.TypeName), " IDENTITY") > 0 Then
                            .TypeName = Trim(Mid(.TypeName, 1, InStr(UCase(.TypeName), " IDENTITY")))
                        End If
                    End If
                End With
            Loop
            objReader.Close()

            If intCnt > -1 Then
                GetTableName2FieldInf = enumRetCode.Ok
            Else
                GetTableName2FieldInf = enumRetCode.Infail
            End If

        Catch ex As Exception
            GetTableName2FieldInf = enumRetCode.Infail

        Finally
            objReader = Nothing

            If bolOpen Then
                objConn.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Reads (True) or writes (False) setting\SQLServerToolsConnDb.ini. Each line is "KEY:value"
    ''' and is split at the first colon only, so a value may itself contain colons. Example:
    ''' "DATABASE_NAME:Sales" sets TxtDbName to "Sales". The password is written protected for the
    ''' current user (DB_PASSWORD_PROTECTED); a plain DB_PASSWORD line of an older file is still read.
    ''' </summary>
    Private Function GetSaveFormSetting(ByVal bolGet As Boolean) As enumRetCode
        Dim strError As String = ""
        Dim strFile As String = ""
        Dim strPath As String = ""
        Dim strText As String = ""
        Dim strHead As String = ""
        Dim lngCnt As Integer = 0
        GetSaveFormSetting = enumRetCode.Ok

        ' The settings file lives in a setting folder under the application path, which is created
        ' if missing.
        strPath = pAppPath() & "\setting"
        pCreatePath(strPath)

        strFile = strPath & "\SQLServerToolsConnDb.ini"

        If bolGet Then
            If Not File.Exists(strFile) Then Return enumRetCode.Infail

            Try
                Dim sw As New StreamReader(strFile)
                Do
                    strText = sw.ReadLine()
                    ' ReadLine returns Nothing at end of file, and in Visual Basic Nothing = "" is
                    ' True. So the last pass also lands in this empty branch, and then Loop Until
                    ' stops.
                    If (strText = "") Then
                    Else
                        ' Lines without a colon, such as the dashed separator lines, are ignored.
                        ' Keys not present in the file leave their control unchanged.
                        lngCnt = InStr(strText, ":")
                        If lngCnt > 0 Then
                            strHead = Mid(strText, 1, lngCnt)
                            Select Case strHead
                                Case "SERVER_COMPUTER_NAME:"
                                    CmbServer.Text = Mid(strText, lngCnt + 1)
                                Case "DATABASE_NAME:"
                                    TxtDbName.Text = Mid(strText, lngCnt + 1)
                                Case "DB_USER_NAME:"
                                    TxtUser.Text = Mid(strText, lngCnt + 1)
                                Case "DB_PASSWORD:"
                                    TxtPass.Text = Mid(strText, lngCnt + 1)
                                Case "DB_PASSWORD_PROTECTED:"
                                    TxtPass.Text = pUnprotectText(Mid(strText, lngCnt + 1))
                                Case "LOG_HEADER:"
                                    TxtLogHeader.Text = Mid(strText, lngCnt + 1)
                                Case "LOG_SCHEMA:"
                                    TxtLogSchema.Text = Mid(strText, lngCnt + 1)

                            End Select
                        End If
                    End If
                Loop Until strText Is Nothing

                sw.Close()

            Catch e As Exception
                strError = e.Message
                Return enumRetCode.Infail
            End Try

        Else

            ' On saving, the old file is deleted first. If it is still there afterwards, nothing
            ' is written.
            If File.Exists(strFile) Then
                File.Delete(strFile)
                If File.Exists(strFile) Then Return enumRetCode.Infail
            End If

            Dim sw As New StreamWriter(strFile)

            Try
                sw.WriteLine("-------------------")
                sw.Write("SERVER_COMPUTER_NAME:" & CmbServer.Text & vbCrLf)
                sw.Write("DATABASE_NAME:" & TxtDbName.Text & vbCrLf)
                sw.Write("DB_USER_NAME:" & TxtUser.Text & vbCrLf)
                sw.Write("DB_PASSWORD_PROTECTED:" & pProtectText(TxtPass.Text) & vbCrLf)
                sw.Write("LOG_HEADER:" & TxtLogHeader.Text & vbCrLf)
                sw.Write("LOG_SCHEMA:" & TxtLogSchema.Text & vbCrLf)

                sw.WriteLine("-------------------")

                sw.Close()

            Catch ex As MissingMethodException
                strError = ex.Message
                Return enumRetCode.Infail
            Catch e As Exception
                strError = e.Message
                Return enumRetCode.Infail
            End Try

        End If

    End Function
    ''' <summary>
    ''' Appends every LstLog line to a daily file in a log folder under the application path. A new
    ''' file starts with a four-line header. Write errors are caught and only kept in strError, so a
    ''' failed save does not stop the caller from clearing the list.
    ''' </summary>
    Public Sub PutlstLog2File()
        Dim strDir As String = ""
        Dim strFile As String = ""
        Dim strError As String = ""
        Dim bolFind As Boolean = False
        Dim lngCnt As Integer = 0

        If LstLog.Items.Count = 0 Then Exit Sub
        ' Field listings from PutTableName2FieldInfo are display only and are never written to the
        ' file.
        If InStr(LstLog.Items(0).ToString, mMSG_TABLEINFO) = 1 Then Exit Sub

        strDir = pAppPath() & "\log"
        pCreatePath(strDir)

        ' yyyyMMdd gives one file per calendar day, so every session on the same day appends to
        ' the same file.
        strFile = strDir & "\SQLServerTools_" & Format(Now, "yyyyMMdd") & ".log"

        If File.Exists(strFile) Then bolFind = True

        LstLog.BeginUpdate()

        If bolFind = False Then

            Dim sw As New StreamWriter(strFile)
            Try
                sw.WriteLine("-----------------------------------")
                sw.WriteLine(" SQL Server Tools ")
                sw.WriteLine(" File Create:" & Now.ToString)
                sw.WriteLine("-----------------------------------")
                For lngCnt = 0 To LstLog.Items.Count - 1
                    sw.WriteLine(LstLog.Items(lngCnt).ToString)
                Next
                sw.Close()

            Catch ex As MissingMethodException
                strError = ex.Message
            Catch e As Exception
                strError = e.Message
            End Try

        Else

            Dim sw As IO.StreamWriter = IO.File.AppendText(strFile)
            Try
                For lngCnt = 0 To LstLog.Items.Count - 1
                    sw.WriteLine(LstLog.Items(lngCnt).ToString)
                Next
                sw.Close()

            Catch ex As MissingMethodException
                strError = ex.Message
            Catch e As Exception
                strError = e.Message
            End Try

        End If
        LstLog.EndUpdate()

    End Sub
    ''' <summary>
    ''' The status text is written to the main form, and Application.DoEvents lets it paint during
    ''' long loops. It also lets pending clicks run at this point, which is why the long handlers
    ''' check mbolReadInfo.
    ''' </summary>
    Private Sub PutMDIStatusText(ByVal strMsg As String)
        MDIf.objStatusLabel.Text = strMsg
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Compares one log table with the source table it was made from and applies the differences.
    ''' Missing columns are added and the triggers rebuilt. Columns gone from the source are only
    ''' listed; the log table keeps them. Type or size changes are altered in place. The result is
    ''' Ok unless an ALTER or a trigger build failed, and rMsg returns a summary of what was found.
    ''' </summary>
    Private Function ReCheckLogTable(ByVal strLogOwner As String, ByVal strTableNameLog As String, ByVal objConn As SqlConnection,
                                     ByVal objCmd As SqlCommand, ByRef rMsg As String, ByRef bolRenTable As Boolean) As Integer
        Dim strSQL As String = ""
        Dim strView As String = ""
        Dim lngCnt1 As Integer = 0
        Dim lngCnt2 As Integer = 0
        Dim infFieldOrg As mstFdInfo()
        Dim infFieldObject As mstFdInfo()
        Dim strTableNameObject As String = ""
        Dim strObjectOwner As String = ""
        Dim strLogHeader As String = ""
        Dim bolRestore As Boolean = False
        Dim strLogTableTitle As String = ""
        Dim bolShow1 As Boolean = False
        Dim bolTypeName As Boolean = False
        Dim bolLen As Boolean = False
        Dim bolAddField As Boolean = False
        Dim bolDelField As Boolean = False

        ReDim infFieldOrg(0)
        ReDim infFieldObject(0)

        ReCheckLogTable = enumRetCode.Ok
        rMsg = ""
        bolRenTable = False
        PutMDIStatusText(strTableNameLog & " 調査中です...")
        Application.DoEvents()
        '-------------------
        '指定ログテーブルから情報取得
        '-------------------
        pRetVal = GetTableName2FieldInf(infFieldOrg, strLogOwner, strTableNameLog, objConn, objCmd, True)

        ' If the log table's columns cannot be read, nothing else is done and the message goes
        ' back through rMsg.
        If pRetVal = eRetCode.failed Then
            rMsg = strTableNameLog & "の情報収集に失敗しました."
        Else

            strLogHeader = TxtLogHeader.Text
            ' The source owner and table are recovered from the log table name, as in
            ' GetTableList. l_dbo_Orders with prefix "l_" gives owner dbo and table Orders.
            pGetLogOwnerTable2div(strTableNameLog, strLogHeader, strObjectOwner, strTableNameObject)
            ' Rebuilds the same prefix that CmdCreateLog_Click used (prefix, owner, underscore),
            ' so the rebuilt triggers insert into this same log table.
            strLogHeader = TxtLogHeader.Text & strObjectOwner & "_"
            strLogTableTitle = "[" & strObjectOwner & "].[" & strTableNameObject & "]"

            '-------------------
            '対象テーブルから情報取得
            '-------------------
            pRetVal = GetTableName2FieldInf(infFieldObject, strObjectOwner, strTableNameObject, objConn, objCmd, True)
            If pRetVal = eRetCode.failed Then
                rMsg = strTableNameObject & "の情報収集に失敗しました."
            Else

                bolLen = False
                bolTypeName = False

                ' First pass, driven by source columns. Each source column pairs with the first
                ' unpaired log column of the same name. Any source column left unpaired means the
                ' log table is missing it.
                For lngCnt1 = 0 To UBound(infFieldObject)
                    For lngCnt2 = 0 To UBound(infFieldOrg)
                        If infFieldOrg(lngCnt2).bolFind = False Then
                            If infFieldObject(lngCnt1).Name = infFieldOrg(lngCnt2).Name Then
                                infFieldObject(lngCnt1).bolFind = True
                                infFieldOrg(lngCnt2).bolFind = True
                                If infFieldObject(lngCnt1).TypeName <> infFieldOrg(lngCnt2).TypeName Then
                                    infFieldObject(lngCnt1).bolUnMachTypeName = True
                                    infFieldOrg(lngCnt2).bolUnMachTypeName = True
                                    bolTypeName = True
                                End If

                                ' A size difference counts only when the source precision or scale
                                ' is larger than the log's. A source nvarchar(100) against a log
                                ' nvarchar(50) is flagged; a log column wider than its source is
                                ' not.
                                If infFieldObject(lngCnt1).DataLen > infFieldOrg(lngCnt2).DataLen Or
                                    infFieldObject(lngCnt1).DataScale > infFieldOrg(lngCnt2).DataScale Then
                                    infFieldObject(lngCnt1).bolUnMachLen = True
                                    infFieldOrg(lngCnt2).bolUnMachLen = True
                                    bolLen = True
                                End If
                                Exit For
                            End If
                        End If
                    Next

                    If infFieldObject(lngCnt1).bolFind = False Then
                        bolAddField = True
                    End If
                Next

                ' Second pass, driven by log columns. Pairs made in the first pass are skipped.
                ' Any log column still unpaired, other than the four trigger columns, no longer
                ' exists in the source.
                For lngCnt2 = 0 To UBound(infFieldOrg)
                    For lngCnt1 = 0 To UBound(infFieldObject)
                        If infFieldOrg(lngCnt2).bolFind = False Then
                            If infFieldObject(lngCnt1).Name = infFieldOrg(lngCnt2).Name Then
                                infFieldObject(lngCnt1).bolFind = True
                                infFieldOrg(lngCnt2).bolFind = True
                                If infFieldObject(lngCnt1).TypeName <> infFieldOrg(lngCnt2).TypeName Then
                                    infFieldObject(lngCnt1).bolUnMachTypeName = True
                                    infFieldOrg(lngCnt2).bolUnMachTypeName = True
                                    bolTypeName = True
                                End If

                                If infFieldObject(lngCnt1).DataLen > infFieldOrg(lngCnt2).DataLen Or
                                    infFieldObject(lngCnt1).DataScale > infFieldOrg(lngCnt2).DataScale Then
                                    infFieldObject(lngCnt1).bolUnMachLen = True
                                    infFieldOrg(lngCnt2).bolUnMachLen = True
                                    bolLen = True
                                End If
                                Exit For
                            End If
                        End If
                    Next

                    Select Case infFieldOrg(lngCnt2).Name
                        Case mFIELD_TRIGGER_LOG_DATE
                        Case mFIELD_TRIGGER_HOST_NAME
                        Case mFIELD_TRIGGER_MODE
                        Case mFIELD_TRIGGER_NUMBER
                        Case Else
                            If infFieldOrg(lngCnt2).bolFind = False Then
                                bolDelField = True
                            End If
                    End Select
                Next

                bolShow1 = False
                ' bolShow1 makes sure the "[owner].[table]" heading is written only once, before
                ' whichever change is reported first.
                If bolAddField = True Then
                    If bolShow1 = False Then
                        pAddListBoxItem(strLogTableTitle, LstLog, False, False, True, False, False, False, True)
                        bolShow1 = True
                    End If
                    pAddListBoxItem("--項目の追加がありました.", LstLog, False, False, True, False, False, False, True)
                    bolRenTable = True
                    '項目の追加
                    '-----------------------
                    'フィールド文字列作成
                    '-----------------------
                    For lngCnt1 = 0 To UBound(infFieldObject)
                        ' Only the source columns found missing are added. The ALTER uses the same
                        ' bracketed type and size suffix as the CREATE TABLE, for example "ADD
                        ' [Note][nvarchar] (200) ".
                        If infFieldObject(lngCnt1).bolFind = False Then
                            lngCnt2 = InStr(UCase(infFieldObject(lngCnt1).TypeName), "IDENTITY")
                            If lngCnt2 > 1 Then
                                infFieldObject(lngCnt1).TypeName = Mid(infFieldObject(lngCnt1).TypeName, 1, lngCnt2 - 1)
                            End If

                            strSQL = "ALTER TABLE [" & strLogOwner & "].[" & strTableNameLog & "] ADD [" & infFieldObject(lngCnt1).Name & "]"
                            strSQL = strSQL & "[" & infFieldObject(lngCnt1).TypeName & "] "
                            strSQL = strSQL & CreateDataType2SQLfield(infFieldObject(lngCnt1))
                            pRetVal = ExecuteQuery(strSQL, rMsg, objConn, objCmd)
                            If pRetVal = eRetCode.failed Then
                                strView = "Alter Table " & strTableNameLog & " Column " & infFieldObject(lngCnt1).TypeName & " の追加に失敗しました."
                                pAddListBoxItem(strView, LstLog, False, False, True, False, False, False, True)
                                pAddListBoxItem("--" & rMsg, LstLog, False, False, True, False, False, False, True)
                                ReCheckLogTable = enumRetCode.Infail
                            End If
                        End If
                    Next
                    ' bolRestore records that the trigger columns have already been appended, so
                    ' the deletion step below does not append them a second time. Otherwise the
                    ' trigger would list them twice.
                    bolRestore = True
                    ' The returned text is not used. The call is made so that infFieldObject gains
                    ' the four trigger columns, with TRIGGER_NUMBER last, before the triggers are
                    ' rebuilt from it.
                    strSQL = AddLogTable2Field(infFieldObject)
                    ' Rebuilds both triggers from the source's current columns, so newly added
                    ' columns are copied too.
                    pRetVal = CreateTrigger(strObjectOwner, strTableNameObject, strLogOwner, strLogHeader, infFieldObject, rMsg, objConn, objCmd)
                    If pRetVal = eRetCode.failed Then
                        ReCheckLogTable = enumRetCode.Infail
                    End If

                    rMsg = "項目の追加"
                End If

                If bolDelField = True Then
                    If bolShow1 = False Then
                        pAddListBoxItem(strLogTableTitle, LstLog, False, False, True, False, False, False, True)
                        bolShow1 = True
                    End If
                    pAddListBoxItem("--項目の削除がありました.", LstLog, False, False, True, False, False, False, True)
                    bolRenTable = True
                    ' Removed columns are only listed under the heading; their data stays in the
                    ' log table.
                    For lngCnt1 = 0 To UBound(infFieldOrg)
                        Select Case infFieldOrg(lngCnt1).Name
                            Case mFIELD_TRIGGER_LOG_DATE
                            Case mFIELD_TRIGGER_HOST_NAME
                            Case mFIELD_TRIGGER_MODE
                            Case mFIELD_TRIGGER_NUMBER
                            Case Else
                                If infFieldOrg(lngCnt1).bolFind = False Then
                                    pAddListBoxItem("----" & infFieldOrg(lngCnt1).Name, LstLog, False, False, True, False, False, False, True)
                                End If
                        End Select
                    Next
                    If bolRestore = False Then strSQL = AddLogTable2Field(infFieldObject)
                    ' Rebuilding the triggers from the source list drops the removed columns from
                    ' the trigger's INSERT, while the log table keeps them.
                    pRetVal = CreateTrigger(strObjectOwner, strTableNameObject, strLogOwner, strLogHeader, infFieldObject, rMsg, objConn, objCmd)
                    If pRetVal = eRetCode.failed Then
                        ReCheckLogTable = enumRetCode.Infail
                    End If
                    If rMsg = "" Then
                        rMsg = "項目の削除"
                    Else
                        rMsg = rMsg & ",項目の削除"
                    End If
                End If

                ' The type and size step runs last, after any trigger rebuild. Only the log
                ' table's columns are altered, and no trigger is rebuilt in this step.
                If bolTypeName Or bolLen Then
                    If bolShow1 = False Then
                        pAddListBoxItem(strLogTableTitle, LstLog, False, False, True, False, False, False, True)
                        bolShow1 = True
                    End If
                    pAddListBoxItem("--型変更または長さの変更がありました.", LstLog, False, False, True, False, False, False, True)
                    bolRenTable = True

                    ' The appended trigger-column entries carry no mismatch flags, so only paired
                    ' source columns are altered here. Each one is altered to the source's type
                    ' and size.
                    For lngCnt1 = 0 To UBound(infFieldObject)
                        If infFieldObject(lngCnt1).bolUnMachLen Or infFieldObject(lngCnt1).bolUnMachTypeName Then
                            strSQL = "ALTER TABLE [" & strLogOwner & "].[" & strTableNameLog & "] ALTER COLUMN [" & infFieldObject(lngCnt1).Name & "]"
                            strSQL = strSQL & "[" & infFieldObject(lngCnt1).TypeName & "] "

                            strSQL = strSQL & CreateDataType2SQLfield(infFieldObject(lngCnt1))
                            pRetVal = ExecuteQuery(strSQL, rMsg, objConn, objCmd)
                            If pRetVal = eRetCode.failed Then
                                strView = "Alter Table " & strTableNameLog & " Column " & infFieldObject(lngCnt1).TypeName & " の変更に失敗しました."
                                pAddListBoxItem(strView, LstLog, False, False, True, False, False, False, True)
                                pAddListBoxItem("--" & rMsg, LstLog, False, False, True, False, False, False, True)
                                ReCheckLogTable = enumRetCode.Infail
                            End If
                        End If
                    Next

                    If rMsg = "" Then
                        rMsg = "型変更または長さの変更"
                    Else
                        rMsg = rMsg & ",型変更または長さの変更"
                    End If
                End If
            End If
        End If

        ' Only a successful check gets the "[owner].[table]-" prefix on its summary. After a
        ' failure, rMsg holds whatever was last written to it.
        If ReCheckLogTable = enumRetCode.Ok Then
            If rMsg <> "" Then rMsg = "[" & strObjectOwner & "].[" & strTableNameObject & "]-" & rMsg & "がありました."
        End If
        PutMDIStatusText("")
    End Function
    ''' <summary>
    ''' Fills CmbServer from the saved server entries. Each entry is tab-separated text, and only
    ''' entries with at least three fields add their first field. "SRV1", Sales and a user name
    ''' joined by tabs give UBound 2, so SRV1 is added.
    ''' </summary>
    Private Function SetServerList() As enumRetCode
        SetServerList = enumRetCode.Ok
        Dim intCnt As Integer = 0
        Dim strSaveInf(0) As String

        pRetVal = pGetSaveServerName(lstDummy, True, False)
        If pRetVal = eRetCode.failed Then Exit Function

        For intCnt = 0 To lstDummy.Items.Count - 1
            strSaveInf = Split(lstDummy.Items(intCnt).ToString, vbTab)
            If UBound(strSaveInf) > 1 Then
                pAddComboBoxItem(strSaveInf(0), CmbServer, True, False, False)
            End If
        Next
    End Function
    ''' <summary>
    ''' Checks the name against LstSchema without regard to case, so "LOG" matches "log". An empty
    ''' list, as after a failed PutSchemaList, always returns Infail.
    ''' </summary>
    Private Function ChkSchemaName(ByVal strSchema As String) As enumRetCode
        Dim intCnt As Integer = 0
        ChkSchemaName = enumRetCode.Infail

        strSchema = UCase(strSchema)

        If LstSchema.Items.Count = 0 Then
        Else
            For intCnt = 0 To LstSchema.Items.Count - 1
                If strSchema = UCase(LstSchema.Items(intCnt).ToString) Then
                    ChkSchemaName = enumRetCode.Ok
                    Exit For
                End If
            Next
        End If
    End Function
    ''' <summary>
    ''' Reloads LstSchema from the server. SQL Server 2000 has no sys.schemas, so there the user
    ''' names from sysusers serve as owners. Both queries expose a name column, which the loop
    ''' reads. A failure is logged to LstLog rather than shown in a message box.
    ''' </summary>
    Private Function PutSchemaList() As enumRetCode
        PutSchemaList = enumRetCode.Ok
        Dim objConn As SqlConnection = Nothing
        Dim objCmd As SqlCommand = Nothing
        Dim objReader As SqlDataReader = Nothing
        Dim strConn As String = ""
        Dim strSql As String = ""
        Dim bolOpen As Boolean = False
        Dim enmVer As enumSQLServerVer = enumSQLServerVer.vErr

        strConn = gConnectString(CmbServer.Text, TxtDbName.Text, TxtUser.Text, TxtPass.Text)

        LstSchema.Items.Clear()
        Try
            enmVer = pGetSQLServerVersion(CmbServer.Text, TxtDbName.Text, TxtUser.Text, TxtPass.Text)

            Select Case enmVer
                Case enumSQLServerVer.v2000
                    strSql = "select name from sysusers "
                Case enumSQLServerVer.v2005, enumSQLServerVer.v2008, enumSQLServerVer.v2012
                    strSql = "Select * from sys.schemas "
                Case enumSQLServerVer.vErr
                    strSql = "Select * from sys.schemas "
            End Select

            objConn = New SqlClient.SqlConnection(strConn)
            bolOpen = True

            objCmd = objConn.CreateCommand
            objCmd.CommandText = strSql

            objConn.Open()
            PutMDIStatusText("スキーマ情報取得中です...")
            objReader = objCmd.ExecuteReader

            Do While (objReader.Read())
                LstSchema.Items.Add(objReader("name").ToString)
            Loop
            objReader.Close()

        Catch ex As Exception
            PutSchemaList = enumRetCode.Infail
            pAddListBoxItem("×スキーマ情報取得に失敗しました.", LstLog, False, False, True, False, False, False, True)
            pAddListBoxItem("--" & ex.Message, LstLog, False, False, True, False, False, False, True)

        Finally
            objCmd.Dispose()
            If bolOpen Then objConn.Close()
        End Try

        PutMDIStatusText("")

    End Function

    ''' <summary>
    ''' Drops the log tables checked in LstLogTable and the two triggers on each one's source table.
    ''' Two confirmations are needed, and the table list is reloaded afterwards when at least one
    ''' table was dropped.
    ''' </summary>
    Private Sub CmdDelLogTables_Click(sender As Object, e As EventArgs) Handles CmdDelLogTables.Click
        If mbolReadInfo Then Exit Sub

        Dim strMsg As String = ""
        Dim lngCnt As Integer = 0
        Dim lngCnt2 As Integer = 0
        Dim strSQL As String = ""
        Dim lngOk As Integer = 0
        Dim objConn As SqlConnection = Nothing
        Dim objCmd As SqlCommand = Nothing
        Dim strConn As String = ""
        Dim bolOpen As Boolean = False
        Dim strLogHead As String = ""
        Dim strOrgHead As String = ""
        Dim strOrgTableName As String = ""
        Dim strLogOwner As String = ""
        Dim strLogTableName As String = ""

        ' With nothing checked, the log-table list is brought to the front so the user can see
        ' where to tick.
        If LstLogTable.CheckedItems.Count = 0 Then
            If Not LstLogTable.Visible Then
                LstLogTable.Visible = True
                LstTables.Visible = False
            End If
            strMsg = "削除対象のログテーブルを選択して下さい."
            MsgBox(strMsg, MsgBoxStyle.Critical, "確認")
            Exit Sub
        End If

        strMsg = "ログテーブルを削除します."
        mRetCode = MsgBox(strMsg, vbQuestion + vbYesNo, "確認")

        If mRetCode = vbYes Then
            strMsg = "本当にログテーブルを削除します."
            mRetCode = MsgBox(strMsg, vbQuestion + vbYesNo, "確認(2)")
            If mRetCode = vbYes Then
                pEnabledCommandBoutton(Me, False, False, True)
                AddLogTitle("■ログテーブルの削除開始")
                strConn = gConnectString(CmbServer.Text, TxtDbName.Text, TxtUser.Text, TxtPass.Text)
                Try
                    objConn = New SqlClient.SqlConnection(strConn)

                    objCmd = objConn.CreateCommand
                    bolOpen = True

                    strLogHead = TxtLogHeader.Text

                    For lngCnt = 0 To LstLogTable.CheckedItems.Count - 1

                        ' The checked text "[log].[l_dbo_Orders]" is split into owner and table.
                        ' The table part is then split again with the prefix to give owner dbo and
                        ' table Orders, whose triggers are dropped below.
                        pGetOwnerTable2div(LstLogTable.CheckedItems(lngCnt).ToString, strOrgHead, strOrgTableName)

                        pGetLogOwnerTable2div(strOrgTableName, strLogHead, strLogOwner, strLogTableName)

                        ' The drop uses the checked display text as it stands, including its
                        ' brackets.
                        strSQL = "DROP TABLE " & LstLogTable.CheckedItems(lngCnt).ToString

                        pRetVal = ExecuteQuery(strSQL, strMsg, objConn, objCmd)
                        If pRetVal = eRetCode.failed Then
                            pAddListBoxItem("Drop Table Error :" & LstLogTable.CheckedItems(lngCnt).ToString & ":" & strMsg, LstLog, False, False, True, False, False, False, True)
                        Else
                            pAddListBoxItem("Drop Table :" & LstLogTable.CheckedItems(lngCnt).ToString, LstLog, False, False, True, False, False, False, True)
                            LstLog.Items.Remove(LstLogTable.CheckedItems(lngCnt).ToString)
                            lngOk = lngOk + 1
                        End If

                        ' The table name goes through pReplaceNGKeyWord, just as
                        ' CreateFieldInfo2TriggerSQL did when it named the triggers, so the names
                        ' match.
                        strLogTableName = pReplaceNGKeyWord(strLogTableName)

                        ' The triggers are dropped whether or not the DROP TABLE succeeded.
                        For lngCnt2 = 0 To 1
                            strSQL = "DROP TRIGGER [" & strLogOwner & "].[trg_" & strLogTableName
                            'owner.trg_テーブル名_(UPD/DEL)
                            If lngCnt2 = 0 Then
                                strSQL = strSQL & mMSG_UPD & "]"
                            Else
                                strSQL = strSQL & mMSG_DEL & "]"
                            End If
                            pRetVal = ExecuteQuery(strSQL, strMsg, objConn, objCmd)
                            If pRetVal = eRetCode.failed Then
                                pAddListBoxItem("Drop Trigger Error :" & "[" & strLogOwner & "]." & "[" & strLogTableName & "]:" & strMsg, LstLog, False, False, True, False, False, False, True)
                            Else
                                pAddListBoxItem("Drop Trigger :" & "[" & strLogOwner & "]." & "[" & strLogTableName & "]", LstLog, False, False, True, False, False, False, True)
                            End If
                        Next
                    Next

                Catch ex As Exception
                    MsgBox("Connect Database" & vbCrLf & ex.Message)
                Finally
                    If bolOpen Then
                        objCmd.Dispose()
                        objConn.Close()
                    End If
                End Try

                If lngOk > 0 Then
                    LstLogTable.Visible = False
                    LstTables.Visible = True
                    ' The reload keeps LstLog, so the drop results stay visible. Sources whose log
                    ' table was dropped return to LstNotLog.
                    mRetCode = GetTableList(TxtLogHeader.Text, TxtLogSchema.Text, True, False)
                    'オリジナルに戻し、再度読み込み
                End If

                pEnabledCommandBoutton(Me, True, False, True)
            End If
        End If

        PutMDIStatusText("")
    End Sub

    ''' <summary>
    ''' The disable and enable buttons share EnableLogTrigger and differ only in the flag they pass.
    ''' </summary>
    Private Sub CmdDisableTrigger_Click(sender As Object, e As EventArgs) Handles CmdDisableTrigger.Click
        EnableLogTrigger(False)
    End Sub

    Private Sub CmdEnableTrigger_Click(sender As Object, e As EventArgs) Handles CmdEnableTrigger.Click
        EnableLogTrigger(True)
    End Sub

    Private Sub LstCreate_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LstCreate.SelectedIndexChanged
        If LstCreate.Items.Count <= 0 Then Exit Sub
        ' SelectedItem is Nothing when no item is selected. The exception that ToString then
        ' raises is caught and ignored.
        Try
            PutMDIStatusText(LstCreate.SelectedItem.ToString)

        Catch ex As Exception
        End Try
    End Sub

    Private Sub LstNotLog_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LstNotLog.SelectedIndexChanged
        If LstNotLog.Items.Count <= 0 Then Exit Sub
        Dim strView As String = ""

        Try
            If LstNotLog.SelectedIndex = -1 Then Exit Sub
            strView = pIn2String(LstNotLog.SelectedItem.ToString, False, "", False)
            If strView.Length = 0 Then Exit Sub
            PutMDIStatusText(strView)
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Runs ENABLE or DISABLE TRIGGER for the _UPD and _DEL triggers of every table in LstTables,
    ''' whether or not it has a log table. A table without these triggers only adds an error line to
    ''' LstLog, and the loop goes on. Example: DISABLE TRIGGER [dbo].[trg_Orders_UPD] ON
    ''' [dbo].[Orders].
    ''' </summary>
    Private Function EnableLogTrigger(ByVal bolOn As Boolean) As eRetCode
        '------------------
        '対象データベースの全てのログトリガーを有効化/無効化
        '------------------
        Dim lngCnt As Integer = 0
        Dim lngCnt2 As Integer = 0
        Dim strSQL As String = ""
        Dim strOrgHead As String = ""
        Dim strOrgTableName As String = ""
        Dim objConn As SqlConnection = Nothing
        Dim objCmd As SqlCommand = Nothing
        Dim strConn As String = ""
        Dim bolOpen As Boolean = False
        Dim strMsg As String = ""
        Dim strTBNameRear As String = ""
        Dim strTriggerRear As String = ""
        Dim strEnableRear As String = ""

        ' The busy flag is checked but never set here, so other handlers are not blocked while
        ' this loop runs.
        If mbolReadInfo Then Exit Function

        If LstTables.Items.Count = 0 Then Exit Function
        If bolOn Then
            AddLogTitle("■トリガーの有効化")
        Else
            AddLogTitle("■トリガーの無効化")
        End If

        strConn = gConnectString(CmbServer.Text, TxtDbName.Text, TxtUser.Text, TxtPass.Text)

        Try
            objConn = New SqlClient.SqlConnection(strConn)
            objCmd = objConn.CreateCommand()
            bolOpen = True

            For lngCnt = 0 To LstTables.Items.Count - 1
                pGetOwnerTable2div(LstTables.Items(lngCnt).ToString, strOrgHead, strOrgTableName)
                strTBNameRear = pReplaceNGKeyWord(strOrgTableName)
                For lngCnt2 = 0 To 1

                    If bolOn Then
                        strEnableRear = "ENABLE"
                    Else
                        strEnableRear = "DISABLE"
                    End If
                    strSQL = strEnableRear & " TRIGGER [" & strOrgHead & "].[trg_" & strTBNameRear
                    'owner.trg_テーブル名_(UPD/DEL)
                    If lngCnt2 = 0 Then
                        strTriggerRear = mMSG_UPD
                    Else
                        strTriggerRear = mMSG_DEL
                    End If
                    strSQL = strSQL & strTriggerRear & "] ON [" & strOrgHead & "].[" & strOrgTableName & "]"

                    pRetVal = ExecuteQuery(strSQL, strMsg, objConn, objCmd)
                    If pRetVal = eRetCode.failed Then
                        pAddListBoxItem(strEnableRear & " Trigger Error :" & "[" & strOrgHead & "].[trg_" & strTBNameRear & strTriggerRear & "]:" & strMsg, LstLog, False, False, True, False, False, False, True)
                    Else
                        pAddListBoxItem(strEnableRear & " Trigger :" & "[" & strOrgHead & "].[trg_" & strTBNameRear & strTriggerRear & "]", LstLog, False, False, True, False, False, False, True)
                    End If
                Next
            Next


        Catch ex As Exception
        Finally
            If bolOpen Then
                objCmd.Dispose()
                objConn.Close()
            End If
        End Try

    End Function


    Private Sub CmdDelTrigger_Click(sender As Object, e As EventArgs) Handles CmdDelTrigger.Click
        Dim strCmd As String = "トリガーを削除します."
        strCmd = strCmd & vbCrLf & "よろしいですか?"

        mRetCode = MsgBox(strCmd, vbQuestion + vbYesNo, "確認")
        If mRetCode = vbYes Then
            DelTrigger()
        End If
    End Sub
    ''' <summary>
    ''' Reads the name of every row in sys.triggers, which covers all triggers in the database, not
    ''' only the trg_ ones this form creates. It then drops each one by its bare name. Each failure
    ''' adds a line to LstLog.
    ''' </summary>
    Private Sub DelTrigger()
        Dim objConn As SqlConnection = Nothing
        Dim objCmd As SqlCommand = Nothing
        Dim strConn As String = ""
        Dim objReader As SqlDataReader = Nothing
        Dim sql As String = "Select * From sys.triggers"
        Dim strList(0) As String
        Dim lngCount As Integer = -1
        Dim lngCnt As Integer = 0
        Dim strMsg As String = ""

        strConn = gConnectString(CmbServer.Text, TxtDbName.Text, TxtUser.Text, TxtPass.Text)
        Try
            objConn = New SqlConnection(strConn)
            objConn.Open()
            objCmd = objConn.CreateCommand
            objCmd.CommandText = sql
            objReader = objCmd.ExecuteReader

            Do While objReader.Read
                lngCount = lngCount + 1
                ReDim Preserve strList(lngCount)
                strList(lngCount) = objReader("name").ToString

            Loop

            ' All names are collected and the reader and connection closed before any drop,
            ' because ExecuteQuery opens this same connection for each statement.
            objReader.Close()
            objConn.Close()

            If lngCount > -1 Then
                For lngCnt = 0 To lngCount

                    sql = "Drop trigger [" & strList(lngCnt) & "]"
                    pRetVal = ExecuteQuery(sql, strMsg, objConn, objCmd)
                    If pRetVal = eRetCode.failed Then
                        pAddListBoxItem("×Drop Trigger " & strList(lngCnt) & "に失敗しました." & strMsg, LstLog, False, False, True, False, False, False, True)
                    End If
                Next
            End If

        Catch e As Exception
            strMsg = e.Message
            pAddListBoxItem("×Drop Trigger に失敗しました." & strMsg, LstLog, False, False, True, False, False, False, True)
        Finally
            ' The connection is closed whenever its object exists, which covers a failure part-way
            ' through the read.
            If objConn IsNot Nothing Then objConn.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Ticks every log table, ready for CmdDelLogTables_Click. mnuClearAll_Click below unticks them
    ''' the same way.
    ''' </summary>
    Private Sub mnuSelectAll_Click(sender As Object, e As EventArgs) Handles mnuSelectAll.Click
        Dim lngCnt As Integer = 0

        If LstLogTable.Items.Count = 0 Then Exit Sub
        For lngCnt = 0 To LstLogTable.Items.Count - 1
            LstLogTable.SetItemChecked(lngCnt, True)
        Next

    End Sub

    Private Sub mnuClearAll_Click(sender As Object, e As EventArgs) Handles mnuClearAll.Click
        Dim lngCnt As Integer = 0

        If LstLogTable.Items.Count = 0 Then Exit Sub
        For lngCnt = 0 To LstLogTable.Items.Count - 1
            LstLogTable.SetItemChecked(lngCnt, False)
        Next

    End Sub

    ''' <summary>
    ''' The open and close buttons both toggle PanInfo, so either one reverses the current state.
    ''' </summary>
    Private Sub CmdServerInfo_Click(sender As Object, e As EventArgs) Handles CmdServerInfo.Click
        PanInfo.Visible = Not PanInfo.Visible
    End Sub

    Private Sub CmdCloseInfo_Click(sender As Object, e As EventArgs) Handles CmdCloseInfo.Click
        PanInfo.Visible = Not PanInfo.Visible
    End Sub

End Class
