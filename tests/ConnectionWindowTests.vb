Imports System.IO

Public Class ConnectionWindowTests

    Public Sub New()
        ' xUnit builds a new instance for every Fact, so each test starts from the rebuilt sample
        ' and sees only its three tables, with no log tables or triggers.
        Sample.Reset()
    End Sub

    <Fact>
    Public Sub ConnectListsTablesAndSchemas()
        Program.Run(
            Sub(main)
                Dim conn = Program.Connect(main)
                ' Tables are shown as [schema].[name] in name order; with no log tables yet, the
                ' not-logged list mirrors this list exactly.
                Assert.Equal({"[dbo].[Customers]", "[dbo].[Orders]", "[dbo].[Products]"}, Program.Items(conn.LstTables))
                Assert.Equal(Program.Items(conn.LstTables), Program.Items(conn.LstNotLog))
                Assert.Empty(conn.LstLogTable.Items)
                Assert.Equal({"dbo", "log", "public"}, Program.Items(conn.LstSchema))
                ' The count label matches the three listed tables.
                Assert.Equal("3", conn.lblNum.Text)
                ' The title becomes the server, the database between dashes, and the window
                ' number.
                Assert.Equal(conn.CmbServer.Text & "-sample- [ 001 ]", conn.Text)
                Assert.True(conn.CmbServer.Items.Contains(conn.CmbServer.Text))
                ' The main window gets one line per connection, with the server, database and user
                ' separated by tabs.
                Assert.StartsWith(conn.CmbServer.Text & vbTab & "sample" & vbTab & "obdato", Assert.Single(Program.Items(main.lstDbInfo)))
                Assert.Contains("○接続成功しました.", Program.Items(conn.LstLog))
                Assert.True(conn.CmdDisConnect.Enabled)
                Assert.False(conn.CmdConnect.Enabled)
                Assert.False(conn.TxtDbName.Enabled)
            End Sub)
    End Sub

    <Fact>
    Public Sub WrongPasswordShowsFailureLines()
        Program.Run(
            Sub(main)
                Using dialogs As New Dialogs()
                    Dim conn = Program.Connect(main, password:="wrong")
                    ' The wrong password raises a single message box, answered with its default;
                    ' its text starts with GetTableInfo.
                    Assert.StartsWith("GetTableInfo", Assert.Single(dialogs.Texts))
                    Assert.Equal("×接続失敗しました.", conn.LstLog.Items(0))
                    Assert.Equal(vbTab & "データベース:sample", conn.LstLog.Items(2))
                    Assert.Empty(conn.LstTables.Items)
                    ' After a failure, the fields stay editable so the login can be corrected.
                    Assert.True(conn.CmdConnect.Enabled AndAlso conn.TxtDbName.Enabled)
                    Assert.Empty(main.lstDbInfo.Items)
                End Using
            End Sub)
    End Sub

    <Fact>
    Public Sub RequiredFieldsAreCheckedFirstEmptyFirst()
        Program.Run(
            Sub(main)
                Dim conn = DirectCast(main.MdiChildren(0), frmSQLServerToolsConnDb)
                Using dialogs As New Dialogs()
                    ' Each click stops at the first unset field, so filling the fields one by one
                    ' yields each message once, in this order.
                    conn.CmdConnect.PerformClick()
                    conn.CmbServer.Text = "127.0.0.1"
                    conn.CmdConnect.PerformClick()
                    conn.TxtDbName.Text = "sample"
                    conn.CmdConnect.PerformClick()
                    conn.TxtUser.Text = "obdato"
                    conn.CmdConnect.PerformClick()
                    ' The password requirement is met by ticking ChkPassword, not by typing one,
                    ' so the next click moves on to the log header.
                    conn.ChkPassword.Checked = True
                    ' A header of only a space still counts as unset.
                    conn.TxtLogHeader.Text = " "
                    conn.CmdConnect.PerformClick()
                    conn.TxtLogHeader.Text = "l_"
                    conn.TxtLogSchema.Text = ""
                    conn.CmdConnect.PerformClick()
                    Assert.Equal({"サーバー名が未設定です.", "データベース名が未設定です.", "ユーザーが未設定です.", "パスワードが未設定です.",
                                  "ログテーブル接頭文字が未設定です.", "ログテーブル所有スキーマが未設定です."}, dialogs.Texts)
                End Using
                ' None of the refused clicks reached the server, so nothing was logged or listed.
                Assert.Empty(conn.LstLog.Items)
                Assert.Empty(main.lstDbInfo.Items)
            End Sub)
    End Sub

    <Fact>
    Public Sub DisconnectClearsListsAndUnlocksFields()
        Program.Run(
            Sub(main)
                Dim conn = Program.Connect(main)
                conn.CmdDisConnect.PerformClick()
                Assert.Empty(conn.LstTables.Items)
                Assert.Empty(conn.LstNotLog.Items)
                Assert.Empty(conn.LstSchema.Items)
                Assert.True(conn.CmdConnect.Enabled AndAlso conn.CmbServer.Enabled AndAlso conn.TxtPass.Enabled)
                Assert.False(conn.CmdDisConnect.Enabled OrElse conn.PanDetail.Enabled)
                ' Disconnecting restores the default title but keeps the window number.
                Assert.Equal("DataBase Tools [ 001 ]", conn.Text)
            End Sub)
    End Sub

    <Fact>
    Public Sub RefreshReloadsTheTableList()
        Program.Run(
            Sub(main)
                Dim conn = Program.Connect(main)
                ' The table is created outside the program, so it appears only after Refresh; the
                ' count goes from 3 to 4.
                Sample.Psql("CREATE TABLE dbo.""Staff"" (""StaffID"" integer)")
                conn.CmdRefesh.PerformClick()
                Assert.Contains("[dbo].[Staff]", Program.Items(conn.LstTables))
                Assert.Contains("[dbo].[Staff]", Program.Items(conn.LstNotLog))
                Assert.Equal("4", conn.lblNum.Text)
            End Sub)
    End Sub

    <Fact>
    Public Sub LogTableButtonSwitchesTheLists()
        Program.Run(
            Sub(main)
                Dim conn = Program.Connect(main)
                conn.CmdOpenLogTable.PerformClick()
                Assert.True(conn.LstLogTable.Visible)
                Assert.False(conn.LstTables.Visible)
                conn.CmdOpenLogTable.PerformClick()
                Assert.False(conn.LstLogTable.Visible)
                Assert.True(conn.LstTables.Visible)
            End Sub)
    End Sub

    <Fact>
    Public Sub ClickingATableListsItsFieldsAndRowCount()
        ' The sample already has 4 orders, so 1230 more give 1234 rows, shown with a thousands
        ' separator as "1,234".
        Sample.Psql("INSERT INTO dbo.""Orders"" (""CustomerID"") SELECT 1 FROM generate_series(1, 1230)")
        Program.Run(
            Sub(main)
                Dim conn = Program.Connect(main)
                conn.LstTables.SelectedItem = "[dbo].[Orders]"
                ' The expected line pads the name to 20 characters and the type to 15, with a tab
                ' between them, followed by the nullability with a leading space.
                Dim line = Function(name As String, type As String, nullable As String) name.PadRight(20) & vbTab & type.PadRight(15) & nullable
                ' Selecting a table replaces the log with a header and one line per column, in SQL
                ' Server type names such as int identity and smallmoney.
                Assert.Equal({"■フィールド情報:[dbo].[Orders]", line("OrderID", "int identity", " not null"),
                              line("CustomerID", "int", " not null"), line("Amount", "decimal(10,2)", " null"),
                              line("Price", "money", " null"), line("Discount", "smallmoney", " null"), line("OrderDate", "datetime", " null"),
                              line("Shipped", "bit", " not null")}, Program.Items(conn.LstLog))
                Assert.Equal("1,234", conn.lblTableRows.Text)
                conn.LstTables.SelectedItem = "[dbo].[Customers]"
                ' Selecting another table lists that table's columns in the same form.
                Assert.Contains(line("Kana", "varchar(100)", " null"), Program.Items(conn.LstLog))
            End Sub)
    End Sub

    <Fact>
    Public Sub TablesMoveBetweenNotLoggedAndToCreateWithoutDuplicates()
        Program.Run(
            Sub(main)
                Dim conn = Program.Connect(main)
                conn.LstNotLog.SelectedItem = "[dbo].[Orders]"
                ' Add moves the selected table out of the not-logged list; each later step keeps
                ' the two lists disjoint and sorted.
                conn.CmdAdd.PerformClick()
                Assert.Equal({"[dbo].[Orders]"}, Program.Items(conn.LstCreate))
                Assert.Equal({"[dbo].[Customers]", "[dbo].[Products]"}, Program.Items(conn.LstNotLog))
                conn.LstNotLog.SelectedItem = "[dbo].[Products]"
                ' Double-clicking does what Add does, so AddAll then moves only Customers, and no
                ' table appears twice.
                Program.Raise(conn.LstNotLog, "DoubleClick")
                conn.CmdAddAll.PerformClick()
                Assert.Empty(conn.LstNotLog.Items)
                Assert.Equal({"[dbo].[Customers]", "[dbo].[Orders]", "[dbo].[Products]"}, Program.Items(conn.LstCreate))
                conn.LstCreate.SelectedItem = "[dbo].[Customers]"
                ' Double-clicking in the create list moves Customers back, and Del moves Orders
                ' back, so Products alone is left to create.
                Program.Raise(conn.LstCreate, "DoubleClick")
                conn.LstCreate.SelectedItem = "[dbo].[Orders]"
                conn.CmdDel.PerformClick()
                Assert.Equal({"[dbo].[Customers]", "[dbo].[Orders]"}, Program.Items(conn.LstNotLog))
                ' DelAll returns the rest, and the not-logged list is sorted again, not appended.
                conn.CmdDelAll.PerformClick()
                Assert.Empty(conn.LstCreate.Items)
                Assert.Equal({"[dbo].[Customers]", "[dbo].[Orders]", "[dbo].[Products]"}, Program.Items(conn.LstNotLog))
            End Sub)
    End Sub

    <Fact>
    Public Sub LogLinesShowInDetailAndGoToTheDailyFileWithoutFieldListings()
        Program.Run(
            Sub(main)
                Dim conn = Program.Connect(main)
                conn.LstLog.SelectedIndex = 0
                ' Setting SelectedIndex does not raise Click, so the handler is invoked directly.
                Program.Raise(conn.LstLog, "Click")
                Assert.True(conn.TxtLogDetail.Visible)
                Assert.Equal("○接続成功しました.", conn.TxtLogDetail.Text)
                ' A click that leaves no line selected (Ctrl+click) changes nothing.
                conn.LstLog.ClearSelected()
                Program.Raise(conn.LstLog, "Click")
                Assert.Equal("○接続成功しました.", conn.TxtLogDetail.Text)
                conn.CmdCloseDetail.PerformClick()
                Assert.False(conn.TxtLogDetail.Visible OrElse conn.CmdCloseDetail.Visible)
                ' The field listing goes to the log box; the check below shows it never reaches
                ' the daily file.
                conn.LstTables.SelectedItem = "[dbo].[Orders]"
            End Sub)
        ' Run has returned and the window is closed by now; Run deleted the log folder first, so
        ' the file holds only this test's lines.
        Dim lines = File.ReadAllLines(Path.Combine(Program.AppDir, "log", "SQLServerTools_" & Date.Now.ToString("yyyyMMdd") & ".log"))
        Assert.Contains("○接続成功しました.", lines)
        Assert.DoesNotContain(lines, Function(line) line.StartsWith("■フィールド情報") OrElse line.StartsWith("OrderID"))
    End Sub

End Class
