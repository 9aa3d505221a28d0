<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmSQLServerToolsConnDb
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSQLServerToolsConnDb))
        Me.CmbServer = New System.Windows.Forms.ComboBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.TxtDbName = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TxtPass = New System.Windows.Forms.TextBox()
        Me.TxtUser = New System.Windows.Forms.TextBox()
        Me.PanDbInfo = New System.Windows.Forms.Panel()
        Me.ChkPassword = New System.Windows.Forms.CheckBox()
        Me.CmdDisConnect = New System.Windows.Forms.Button()
        Me.lstDummy = New System.Windows.Forms.ListBox()
        Me.CmdConnect = New System.Windows.Forms.Button()
        Me.LstTables = New System.Windows.Forms.ListBox()
        Me.LstNotLog = New System.Windows.Forms.ListBox()
        Me.LstCreate = New System.Windows.Forms.ListBox()
        Me.CmdDelAll = New System.Windows.Forms.Button()
        Me.CmdDel = New System.Windows.Forms.Button()
        Me.CmdAddAll = New System.Windows.Forms.Button()
        Me.CmdAdd = New System.Windows.Forms.Button()
        Me.lblNotLog = New System.Windows.Forms.Label()
        Me.lblCreate = New System.Windows.Forms.Label()
        Me.PanDetail = New System.Windows.Forms.Panel()
        Me.CmdServerInfo = New System.Windows.Forms.Button()
        Me.CmdEnableTrigger = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TxtLogSchema = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TxtLogHeader = New System.Windows.Forms.TextBox()
        Me.CmdAddField = New System.Windows.Forms.Button()
        Me.CmdCreateLog = New System.Windows.Forms.Button()
        Me.CmdDisableTrigger = New System.Windows.Forms.Button()
        Me.CmdMatch = New System.Windows.Forms.Button()
        Me.CmdDelLogTables = New System.Windows.Forms.Button()
        Me.CmdDelTrigger = New System.Windows.Forms.Button()
        Me.LstLog = New System.Windows.Forms.ListBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.TxtLogDetail = New System.Windows.Forms.TextBox()
        Me.lblNum = New System.Windows.Forms.Label()
        Me.CmdRefesh = New System.Windows.Forms.Button()
        Me.CmdOpenLogTable = New System.Windows.Forms.Button()
        Me.LstSchema = New System.Windows.Forms.ListBox()
        Me.CmdCloseDetail = New System.Windows.Forms.Button()
        Me.LstLogTable = New System.Windows.Forms.CheckedListBox()
        Me.objPopUpMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuSelectAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuClearAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.PanInfo = New System.Windows.Forms.Panel()
        Me.CmdCloseInfo = New System.Windows.Forms.Button()
        Me.CmdNowInfo = New System.Windows.Forms.Button()
        Me.lblTableRows = New System.Windows.Forms.Label()
        Me.PanDbInfo.SuspendLayout()
        Me.PanDetail.SuspendLayout()
        Me.objPopUpMenu.SuspendLayout()
        Me.PanInfo.SuspendLayout()
        Me.SuspendLayout()
        '
        'CmbServer
        '
        Me.CmbServer.FormattingEnabled = True
        Me.CmbServer.Location = New System.Drawing.Point(81, 20)
        Me.CmbServer.Name = "CmbServer"
        Me.CmbServer.Size = New System.Drawing.Size(135, 21)
        Me.CmbServer.Sorted = True
        Me.CmbServer.TabIndex = 43
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label11.Location = New System.Drawing.Point(3, 4)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(135, 13)
        Me.Label11.TabIndex = 51
        Me.Label11.Text = "■データベース接続情報"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label8.ForeColor = System.Drawing.Color.Green
        Me.Label8.Location = New System.Drawing.Point(10, 20)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(51, 13)
        Me.Label8.TabIndex = 50
        Me.Label8.Text = "サーバー"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label7.ForeColor = System.Drawing.Color.Green
        Me.Label7.Location = New System.Drawing.Point(10, 44)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(70, 13)
        Me.Label7.TabIndex = 49
        Me.Label7.Text = "データベース"
        '
        'TxtDbName
        '
        Me.TxtDbName.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.TxtDbName.Location = New System.Drawing.Point(81, 44)
        Me.TxtDbName.Name = "TxtDbName"
        Me.TxtDbName.Size = New System.Drawing.Size(134, 20)
        Me.TxtDbName.TabIndex = 44
        Me.TxtDbName.WordWrap = False
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label5.ForeColor = System.Drawing.Color.Green
        Me.Label5.Location = New System.Drawing.Point(10, 90)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(58, 13)
        Me.Label5.TabIndex = 48
        Me.Label5.Text = "パスワード"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label4.ForeColor = System.Drawing.Color.Green
        Me.Label4.Location = New System.Drawing.Point(10, 67)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(64, 13)
        Me.Label4.TabIndex = 47
        Me.Label4.Text = "ユーザー名"
        '
        'TxtPass
        '
        Me.TxtPass.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.TxtPass.Location = New System.Drawing.Point(81, 90)
        Me.TxtPass.Name = "TxtPass"
        Me.TxtPass.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TxtPass.Size = New System.Drawing.Size(134, 20)
        Me.TxtPass.TabIndex = 46
        Me.TxtPass.WordWrap = False
        '
        'TxtUser
        '
        Me.TxtUser.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.TxtUser.Location = New System.Drawing.Point(81, 67)
        Me.TxtUser.Name = "TxtUser"
        Me.TxtUser.Size = New System.Drawing.Size(134, 20)
        Me.TxtUser.TabIndex = 45
        Me.TxtUser.WordWrap = False
        '
        'PanDbInfo
        '
        Me.PanDbInfo.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PanDbInfo.Controls.Add(Me.ChkPassword)
        Me.PanDbInfo.Controls.Add(Me.CmdDisConnect)
        Me.PanDbInfo.Controls.Add(Me.lstDummy)
        Me.PanDbInfo.Controls.Add(Me.CmdConnect)
        Me.PanDbInfo.Controls.Add(Me.TxtUser)
        Me.PanDbInfo.Controls.Add(Me.CmbServer)
        Me.PanDbInfo.Controls.Add(Me.TxtPass)
        Me.PanDbInfo.Controls.Add(Me.Label4)
        Me.PanDbInfo.Controls.Add(Me.Label8)
        Me.PanDbInfo.Controls.Add(Me.Label5)
        Me.PanDbInfo.Controls.Add(Me.Label7)
        Me.PanDbInfo.Controls.Add(Me.Label11)
        Me.PanDbInfo.Controls.Add(Me.TxtDbName)
        Me.PanDbInfo.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.PanDbInfo.Location = New System.Drawing.Point(12, 9)
        Me.PanDbInfo.Name = "PanDbInfo"
        Me.PanDbInfo.Size = New System.Drawing.Size(227, 162)
        Me.PanDbInfo.TabIndex = 53
        '
        'ChkPassword
        '
        Me.ChkPassword.AutoSize = True
        Me.ChkPassword.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.ChkPassword.Location = New System.Drawing.Point(82, 141)
        Me.ChkPassword.Name = "ChkPassword"
        Me.ChkPassword.Size = New System.Drawing.Size(103, 17)
        Me.ChkPassword.TabIndex = 58
        Me.ChkPassword.Text = "パスワード省略"
        Me.ChkPassword.UseVisualStyleBackColor = True
        '
        'CmdDisConnect
        '
        Me.CmdDisConnect.Location = New System.Drawing.Point(6, 116)
        Me.CmdDisConnect.Name = "CmdDisConnect"
        Me.CmdDisConnect.Size = New System.Drawing.Size(62, 22)
        Me.CmdDisConnect.TabIndex = 57
        Me.CmdDisConnect.Text = "切断"
        Me.CmdDisConnect.UseVisualStyleBackColor = True
        '
        'lstDummy
        '
        Me.lstDummy.BackColor = System.Drawing.Color.Red
        Me.lstDummy.ForeColor = System.Drawing.Color.White
        Me.lstDummy.FormattingEnabled = True
        Me.lstDummy.Location = New System.Drawing.Point(154, 3)
        Me.lstDummy.Name = "lstDummy"
        Me.lstDummy.Size = New System.Drawing.Size(66, 17)
        Me.lstDummy.TabIndex = 56
        Me.lstDummy.Visible = False
        '
        'CmdConnect
        '
        Me.CmdConnect.Location = New System.Drawing.Point(81, 116)
        Me.CmdConnect.Name = "CmdConnect"
        Me.CmdConnect.Size = New System.Drawing.Size(134, 21)
        Me.CmdConnect.TabIndex = 53
        Me.CmdConnect.Tag = "NOTCONTROL"
        Me.CmdConnect.Text = "接続"
        Me.CmdConnect.UseVisualStyleBackColor = True
        '
        'LstTables
        '
        Me.LstTables.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.LstTables.FormattingEnabled = True
        Me.LstTables.Location = New System.Drawing.Point(12, 197)
        Me.LstTables.Name = "LstTables"
        Me.LstTables.Size = New System.Drawing.Size(227, 316)
        Me.LstTables.TabIndex = 54
        Me.LstTables.TabStop = False
        Me.LstTables.UseTabStops = False
        '
        'LstNotLog
        '
        Me.LstNotLog.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.LstNotLog.FormattingEnabled = True
        Me.LstNotLog.Location = New System.Drawing.Point(258, 197)
        Me.LstNotLog.Name = "LstNotLog"
        Me.LstNotLog.Size = New System.Drawing.Size(185, 160)
        Me.LstNotLog.Sorted = True
        Me.LstNotLog.TabIndex = 56
        Me.LstNotLog.TabStop = False
        '
        'LstCreate
        '
        Me.LstCreate.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.LstCreate.FormattingEnabled = True
        Me.LstCreate.Location = New System.Drawing.Point(497, 197)
        Me.LstCreate.Name = "LstCreate"
        Me.LstCreate.Size = New System.Drawing.Size(185, 160)
        Me.LstCreate.Sorted = True
        Me.LstCreate.TabIndex = 57
        Me.LstCreate.TabStop = False
        '
        'CmdDelAll
        '
        Me.CmdDelAll.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CmdDelAll.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.CmdDelAll.Location = New System.Drawing.Point(449, 308)
        Me.CmdDelAll.Name = "CmdDelAll"
        Me.CmdDelAll.Size = New System.Drawing.Size(42, 23)
        Me.CmdDelAll.TabIndex = 61
        Me.CmdDelAll.TabStop = False
        Me.CmdDelAll.Text = "<<"
        Me.CmdDelAll.UseVisualStyleBackColor = True
        '
        'CmdDel
        '
        Me.CmdDel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CmdDel.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.CmdDel.Location = New System.Drawing.Point(449, 281)
        Me.CmdDel.Name = "CmdDel"
        Me.CmdDel.Size = New System.Drawing.Size(42, 23)
        Me.CmdDel.TabIndex = 60
        Me.CmdDel.TabStop = False
        Me.CmdDel.Text = "<"
        Me.CmdDel.UseVisualStyleBackColor = True
        '
        'CmdAddAll
        '
        Me.CmdAddAll.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CmdAddAll.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.CmdAddAll.Location = New System.Drawing.Point(449, 239)
        Me.CmdAddAll.Name = "CmdAddAll"
        Me.CmdAddAll.Size = New System.Drawing.Size(42, 23)
        Me.CmdAddAll.TabIndex = 59
        Me.CmdAddAll.TabStop = False
        Me.CmdAddAll.Text = ">>"
        Me.CmdAddAll.UseVisualStyleBackColor = True
        '
        'CmdAdd
        '
        Me.CmdAdd.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CmdAdd.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.CmdAdd.Location = New System.Drawing.Point(449, 212)
        Me.CmdAdd.Name = "CmdAdd"
        Me.CmdAdd.Size = New System.Drawing.Size(42, 23)
        Me.CmdAdd.TabIndex = 58
        Me.CmdAdd.TabStop = False
        Me.CmdAdd.Text = ">"
        Me.CmdAdd.UseVisualStyleBackColor = True
        '
        'lblNotLog
        '
        Me.lblNotLog.AutoSize = True
        Me.lblNotLog.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblNotLog.ForeColor = System.Drawing.Color.Black
        Me.lblNotLog.Location = New System.Drawing.Point(255, 181)
        Me.lblNotLog.Name = "lblNotLog"
        Me.lblNotLog.Size = New System.Drawing.Size(120, 13)
        Me.lblNotLog.TabIndex = 62
        Me.lblNotLog.Text = "■ログテーブル未作成"
        '
        'lblCreate
        '
        Me.lblCreate.AutoSize = True
        Me.lblCreate.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblCreate.Location = New System.Drawing.Point(494, 181)
        Me.lblCreate.Name = "lblCreate"
        Me.lblCreate.Size = New System.Drawing.Size(133, 13)
        Me.lblCreate.TabIndex = 63
        Me.lblCreate.Text = "■ログテーブル作成対象"
        '
        'PanDetail
        '
        Me.PanDetail.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PanDetail.Controls.Add(Me.CmdServerInfo)
        Me.PanDetail.Controls.Add(Me.CmdEnableTrigger)
        Me.PanDetail.Controls.Add(Me.Label1)
        Me.PanDetail.Controls.Add(Me.TxtLogSchema)
        Me.PanDetail.Controls.Add(Me.Label10)
        Me.PanDetail.Controls.Add(Me.Label6)
        Me.PanDetail.Controls.Add(Me.TxtLogHeader)
        Me.PanDetail.Controls.Add(Me.CmdAddField)
        Me.PanDetail.Controls.Add(Me.CmdCreateLog)
        Me.PanDetail.Controls.Add(Me.CmdDisableTrigger)
        Me.PanDetail.Controls.Add(Me.CmdMatch)
        Me.PanDetail.Controls.Add(Me.CmdDelLogTables)
        Me.PanDetail.Location = New System.Drawing.Point(258, 9)
        Me.PanDetail.Name = "PanDetail"
        Me.PanDetail.Size = New System.Drawing.Size(424, 162)
        Me.PanDetail.TabIndex = 66
        '
        'CmdServerInfo
        '
        Me.CmdServerInfo.Location = New System.Drawing.Point(6, 127)
        Me.CmdServerInfo.Name = "CmdServerInfo"
        Me.CmdServerInfo.Size = New System.Drawing.Size(72, 24)
        Me.CmdServerInfo.TabIndex = 79
        Me.CmdServerInfo.Text = "▽情報▽"
        Me.CmdServerInfo.UseVisualStyleBackColor = True
        '
        'CmdEnableTrigger
        '
        Me.CmdEnableTrigger.Location = New System.Drawing.Point(284, 131)
        Me.CmdEnableTrigger.Name = "CmdEnableTrigger"
        Me.CmdEnableTrigger.Size = New System.Drawing.Size(123, 24)
        Me.CmdEnableTrigger.TabIndex = 77
        Me.CmdEnableTrigger.Text = "ログトリガーの有効化"
        Me.CmdEnableTrigger.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.Green
        Me.Label1.Location = New System.Drawing.Point(3, 69)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(75, 13)
        Me.Label1.TabIndex = 76
        Me.Label1.Text = "スキーマ一覧"
        '
        'TxtLogSchema
        '
        Me.TxtLogSchema.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.TxtLogSchema.Location = New System.Drawing.Point(142, 43)
        Me.TxtLogSchema.Name = "TxtLogSchema"
        Me.TxtLogSchema.Size = New System.Drawing.Size(49, 20)
        Me.TxtLogSchema.TabIndex = 75
        Me.TxtLogSchema.WordWrap = False
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label10.ForeColor = System.Drawing.Color.Green
        Me.Label10.Location = New System.Drawing.Point(3, 46)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(136, 13)
        Me.Label10.TabIndex = 74
        Me.Label10.Text = "ログテーブル所有スキーマ"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label6.ForeColor = System.Drawing.Color.Green
        Me.Label6.Location = New System.Drawing.Point(3, 20)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(133, 13)
        Me.Label6.TabIndex = 73
        Me.Label6.Text = "ログテーブル接頭文字列"
        '
        'TxtLogHeader
        '
        Me.TxtLogHeader.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.TxtLogHeader.Location = New System.Drawing.Point(142, 17)
        Me.TxtLogHeader.Name = "TxtLogHeader"
        Me.TxtLogHeader.Size = New System.Drawing.Size(39, 20)
        Me.TxtLogHeader.TabIndex = 72
        Me.TxtLogHeader.WordWrap = False
        '
        'CmdAddField
        '
        Me.CmdAddField.Location = New System.Drawing.Point(284, 3)
        Me.CmdAddField.Name = "CmdAddField"
        Me.CmdAddField.Size = New System.Drawing.Size(123, 24)
        Me.CmdAddField.TabIndex = 69
        Me.CmdAddField.Text = "テーブルの項目追加"
        Me.CmdAddField.UseVisualStyleBackColor = True
        '
        'CmdCreateLog
        '
        Me.CmdCreateLog.Location = New System.Drawing.Point(284, 30)
        Me.CmdCreateLog.Name = "CmdCreateLog"
        Me.CmdCreateLog.Size = New System.Drawing.Size(123, 24)
        Me.CmdCreateLog.TabIndex = 67
        Me.CmdCreateLog.Text = "ログテーブルの作成"
        Me.CmdCreateLog.UseVisualStyleBackColor = True
        '
        'CmdDisableTrigger
        '
        Me.CmdDisableTrigger.Location = New System.Drawing.Point(284, 108)
        Me.CmdDisableTrigger.Name = "CmdDisableTrigger"
        Me.CmdDisableTrigger.Size = New System.Drawing.Size(123, 24)
        Me.CmdDisableTrigger.TabIndex = 71
        Me.CmdDisableTrigger.Text = "ログトリガーの無効化"
        Me.CmdDisableTrigger.UseVisualStyleBackColor = True
        '
        'CmdMatch
        '
        Me.CmdMatch.Location = New System.Drawing.Point(284, 57)
        Me.CmdMatch.Name = "CmdMatch"
        Me.CmdMatch.Size = New System.Drawing.Size(123, 24)
        Me.CmdMatch.TabIndex = 68
        Me.CmdMatch.Text = "テーブル整合性確認"
        Me.CmdMatch.UseVisualStyleBackColor = True
        '
        'CmdDelLogTables
        '
        Me.CmdDelLogTables.Location = New System.Drawing.Point(284, 85)
        Me.CmdDelLogTables.Name = "CmdDelLogTables"
        Me.CmdDelLogTables.Size = New System.Drawing.Size(123, 24)
        Me.CmdDelLogTables.TabIndex = 70
        Me.CmdDelLogTables.Text = "ログテーブル削除"
        Me.CmdDelLogTables.UseVisualStyleBackColor = True
        '
        'CmdDelTrigger
        '
        Me.CmdDelTrigger.Location = New System.Drawing.Point(226, 3)
        Me.CmdDelTrigger.Name = "CmdDelTrigger"
        Me.CmdDelTrigger.Size = New System.Drawing.Size(103, 24)
        Me.CmdDelTrigger.TabIndex = 78
        Me.CmdDelTrigger.Text = "トリガーの削除"
        Me.CmdDelTrigger.UseVisualStyleBackColor = True
        '
        'LstLog
        '
        Me.LstLog.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.LstLog.FormattingEnabled = True
        Me.LstLog.Location = New System.Drawing.Point(258, 379)
        Me.LstLog.Name = "LstLog"
        Me.LstLog.Size = New System.Drawing.Size(424, 134)
        Me.LstLog.TabIndex = 72
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label9.Location = New System.Drawing.Point(255, 363)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(98, 13)
        Me.Label9.TabIndex = 73
        Me.Label9.Text = "■処理ログ/詳細"
        '
        'TxtLogDetail
        '
        Me.TxtLogDetail.BackColor = System.Drawing.Color.FromArgb(224, 224, 224)
        Me.TxtLogDetail.ForeColor = System.Drawing.Color.FromArgb(0, 0, 192)
        Me.TxtLogDetail.Location = New System.Drawing.Point(266, 257)
        Me.TxtLogDetail.Multiline = True
        Me.TxtLogDetail.Name = "TxtLogDetail"
        Me.TxtLogDetail.Size = New System.Drawing.Size(416, 100)
        Me.TxtLogDetail.TabIndex = 74
        Me.TxtLogDetail.Text = "test"
        '
        'lblNum
        '
        Me.lblNum.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblNum.Location = New System.Drawing.Point(200, 179)
        Me.lblNum.Name = "lblNum"
        Me.lblNum.Size = New System.Drawing.Size(39, 18)
        Me.lblNum.TabIndex = 75
        Me.lblNum.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CmdRefesh
        '
        Me.CmdRefesh.Location = New System.Drawing.Point(12, 176)
        Me.CmdRefesh.Name = "CmdRefesh"
        Me.CmdRefesh.Size = New System.Drawing.Size(95, 21)
        Me.CmdRefesh.TabIndex = 76
        Me.CmdRefesh.Text = "■テーブル一覧"
        Me.CmdRefesh.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.CmdRefesh.UseVisualStyleBackColor = True
        '
        'CmdOpenLogTable
        '
        Me.CmdOpenLogTable.ForeColor = System.Drawing.Color.Blue
        Me.CmdOpenLogTable.Location = New System.Drawing.Point(108, 176)
        Me.CmdOpenLogTable.Name = "CmdOpenLogTable"
        Me.CmdOpenLogTable.Size = New System.Drawing.Size(86, 21)
        Me.CmdOpenLogTable.TabIndex = 77
        Me.CmdOpenLogTable.Text = "■ログテーブル"
        Me.CmdOpenLogTable.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.CmdOpenLogTable.UseVisualStyleBackColor = True
        '
        'LstSchema
        '
        Me.LstSchema.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.LstSchema.FormattingEnabled = True
        Me.LstSchema.Location = New System.Drawing.Point(344, 80)
        Me.LstSchema.Name = "LstSchema"
        Me.LstSchema.Size = New System.Drawing.Size(194, 82)
        Me.LstSchema.Sorted = True
        Me.LstSchema.TabIndex = 76
        Me.LstSchema.TabStop = False
        '
        'CmdCloseDetail
        '
        Me.CmdCloseDetail.Font = New System.Drawing.Font("MS UI Gothic", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.CmdCloseDetail.Location = New System.Drawing.Point(573, 358)
        Me.CmdCloseDetail.Name = "CmdCloseDetail"
        Me.CmdCloseDetail.Size = New System.Drawing.Size(108, 18)
        Me.CmdCloseDetail.TabIndex = 78
        Me.CmdCloseDetail.Text = "処理ログ詳細閉じる"
        Me.CmdCloseDetail.UseVisualStyleBackColor = True
        '
        'LstLogTable
        '
        Me.LstLogTable.BackColor = System.Drawing.Color.FromArgb(224, 224, 224)
        Me.LstLogTable.ContextMenuStrip = Me.objPopUpMenu
        Me.LstLogTable.Font = New System.Drawing.Font("ＭＳ ゴシック", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.LstLogTable.ForeColor = System.Drawing.Color.Blue
        Me.LstLogTable.FormattingEnabled = True
        Me.LstLogTable.Location = New System.Drawing.Point(82, 197)
        Me.LstLogTable.Name = "LstLogTable"
        Me.LstLogTable.Size = New System.Drawing.Size(120, 79)
        Me.LstLogTable.TabIndex = 79
        '
        'objPopUpMenu
        '
        Me.objPopUpMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuSelectAll, Me.mnuClearAll})
        Me.objPopUpMenu.Name = "objPopUpMenu"
        Me.objPopUpMenu.Size = New System.Drawing.Size(144, 48)
        Me.objPopUpMenu.Text = "メニュー"
        '
        'mnuSelectAll
        '
        Me.mnuSelectAll.Name = "mnuSelectAll"
        Me.mnuSelectAll.Size = New System.Drawing.Size(143, 22)
        Me.mnuSelectAll.Text = "全て選択"
        '
        'mnuClearAll
        '
        Me.mnuClearAll.Name = "mnuClearAll"
        Me.mnuClearAll.Size = New System.Drawing.Size(143, 22)
        Me.mnuClearAll.Text = "全て選択解除"
        '
        'PanInfo
        '
        Me.PanInfo.BackColor = System.Drawing.Color.FromArgb(224, 224, 224)
        Me.PanInfo.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PanInfo.Controls.Add(Me.CmdCloseInfo)
        Me.PanInfo.Controls.Add(Me.CmdDelTrigger)
        Me.PanInfo.Controls.Add(Me.CmdNowInfo)
        Me.PanInfo.Location = New System.Drawing.Point(660, 257)
        Me.PanInfo.Name = "PanInfo"
        Me.PanInfo.Size = New System.Drawing.Size(424, 334)
        Me.PanInfo.TabIndex = 80
        '
        'CmdCloseInfo
        '
        Me.CmdCloseInfo.Location = New System.Drawing.Point(335, 3)
        Me.CmdCloseInfo.Name = "CmdCloseInfo"
        Me.CmdCloseInfo.Size = New System.Drawing.Size(72, 24)
        Me.CmdCloseInfo.TabIndex = 81
        Me.CmdCloseInfo.Text = "閉じる"
        Me.CmdCloseInfo.UseVisualStyleBackColor = True
        '
        'CmdNowInfo
        '
        Me.CmdNowInfo.Location = New System.Drawing.Point(6, 3)
        Me.CmdNowInfo.Name = "CmdNowInfo"
        Me.CmdNowInfo.Size = New System.Drawing.Size(72, 24)
        Me.CmdNowInfo.TabIndex = 80
        Me.CmdNowInfo.Text = "最新情報"
        Me.CmdNowInfo.UseVisualStyleBackColor = True
        '
        'lblTableRows
        '
        Me.lblTableRows.BackColor = System.Drawing.Color.FromArgb(0, 0, 64)
        Me.lblTableRows.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblTableRows.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.lblTableRows.ForeColor = System.Drawing.Color.White
        Me.lblTableRows.Location = New System.Drawing.Point(449, 360)
        Me.lblTableRows.Name = "lblTableRows"
        Me.lblTableRows.Size = New System.Drawing.Size(72, 16)
        Me.lblTableRows.TabIndex = 81
        Me.lblTableRows.Text = "0,000"
        Me.lblTableRows.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'frmSQLServerToolsConnDb
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(688, 521)
        Me.Controls.Add(Me.lblTableRows)
        Me.Controls.Add(Me.LstLogTable)
        Me.Controls.Add(Me.TxtLogDetail)
        Me.Controls.Add(Me.CmdCloseDetail)
        Me.Controls.Add(Me.PanInfo)
        Me.Controls.Add(Me.LstSchema)
        Me.Controls.Add(Me.CmdOpenLogTable)
        Me.Controls.Add(Me.CmdRefesh)
        Me.Controls.Add(Me.lblNum)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.LstLog)
        Me.Controls.Add(Me.PanDetail)
        Me.Controls.Add(Me.lblCreate)
        Me.Controls.Add(Me.lblNotLog)
        Me.Controls.Add(Me.CmdDelAll)
        Me.Controls.Add(Me.CmdDel)
        Me.Controls.Add(Me.CmdAddAll)
        Me.Controls.Add(Me.CmdAdd)
        Me.Controls.Add(Me.LstCreate)
        Me.Controls.Add(Me.LstNotLog)
        Me.Controls.Add(Me.PanDbInfo)
        Me.Controls.Add(Me.LstTables)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmSQLServerToolsConnDb"
        Me.Text = "DataBase Tools"
        Me.PanDbInfo.ResumeLayout(False)
        Me.PanDbInfo.PerformLayout()
        Me.PanDetail.ResumeLayout(False)
        Me.PanDetail.PerformLayout()
        Me.objPopUpMenu.ResumeLayout(False)
        Me.PanInfo.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents CmbServer As System.Windows.Forms.ComboBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents TxtDbName As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TxtPass As System.Windows.Forms.TextBox
    Friend WithEvents TxtUser As System.Windows.Forms.TextBox
    Friend WithEvents PanDbInfo As System.Windows.Forms.Panel
    Friend WithEvents CmdConnect As System.Windows.Forms.Button
    Friend WithEvents LstTables As System.Windows.Forms.ListBox
    Friend WithEvents lstDummy As System.Windows.Forms.ListBox
    Friend WithEvents LstNotLog As System.Windows.Forms.ListBox
    Friend WithEvents LstCreate As System.Windows.Forms.ListBox
    Friend WithEvents CmdDelAll As System.Windows.Forms.Button
    Friend WithEvents CmdDel As System.Windows.Forms.Button
    Friend WithEvents CmdAddAll As System.Windows.Forms.Button
    Friend WithEvents CmdAdd As System.Windows.Forms.Button
    Friend WithEvents lblNotLog As System.Windows.Forms.Label
    Friend WithEvents lblCreate As System.Windows.Forms.Label
    Friend WithEvents CmdDisConnect As System.Windows.Forms.Button
    Friend WithEvents PanDetail As System.Windows.Forms.Panel
    Friend WithEvents CmdCreateLog As System.Windows.Forms.Button
    Friend WithEvents CmdMatch As System.Windows.Forms.Button
    Friend WithEvents CmdAddField As System.Windows.Forms.Button
    Friend WithEvents CmdDelLogTables As System.Windows.Forms.Button
    Friend WithEvents CmdDisableTrigger As System.Windows.Forms.Button
    Friend WithEvents LstLog As System.Windows.Forms.ListBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents TxtLogDetail As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents TxtLogHeader As System.Windows.Forms.TextBox
    Friend WithEvents TxtLogSchema As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents lblNum As System.Windows.Forms.Label
    Friend WithEvents CmdRefesh As System.Windows.Forms.Button
    Friend WithEvents CmdOpenLogTable As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents LstSchema As System.Windows.Forms.ListBox
    Friend WithEvents CmdCloseDetail As System.Windows.Forms.Button
    Friend WithEvents CmdEnableTrigger As System.Windows.Forms.Button
    Friend WithEvents CmdDelTrigger As System.Windows.Forms.Button
    Friend WithEvents LstLogTable As System.Windows.Forms.CheckedListBox
    Friend WithEvents objPopUpMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents mnuSelectAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuClearAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PanInfo As System.Windows.Forms.Panel
    Friend WithEvents CmdServerInfo As System.Windows.Forms.Button
    Friend WithEvents CmdNowInfo As System.Windows.Forms.Button
    Friend WithEvents CmdCloseInfo As System.Windows.Forms.Button
    Friend WithEvents ChkPassword As System.Windows.Forms.CheckBox
    Friend WithEvents lblTableRows As System.Windows.Forms.Label
End Class
