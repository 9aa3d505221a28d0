''' <summary>
''' Each test connects the first window to the sample database, drives the log-table buttons with
''' message boxes answered by Dialogs, and then checks the result straight in the database through
''' psql queries over the system catalogs. CreateLog is the shared setup step: it moves the named
''' tables into the create list and confirms creation, after which each table has a log copy named
''' l_&lt;schema&gt;_&lt;table&gt; and a pair of UPD and DEL triggers. Columns and Triggers reduce
''' catalog state to one comma-separated string, so that a whole table shape or trigger set is
''' compared in a single assertion.
''' </summary>
Public Class LogTableTests

    Public Sub New()
        Sample.Reset()
    End Sub

    ''' <summary>Chooses the tables and creates their log tables, answering Yes.</summary>
    Private Shared Sub CreateLog(conn As frmSQLServerToolsConnDb, ParamArray tables As String())
        ' Add moves only the selected item, so the tables are selected and added one at a time.
        For Each table In tables
            conn.LstNotLog.SelectedItem = table
            conn.CmdAdd.PerformClick()
        Next
        ' Only the first box is answered Yes; any box opened after it during creation gets No.
        Using New Dialogs(DialogResult.Yes)
            conn.CmdCreateLog.PerformClick()
        End Using
    End Sub

    ''' <summary>"name type(size)" of each column, e.g. Columns("log.""l_dbo_Orders""").</summary>
    Private Shared Function Columns(table As String) As String
        ' The argument is cast to regclass, so mixed-case names need inner double quotes, as in
        ' log."l_dbo_Orders"; attnum > 0 skips system columns, dropped columns are excluded, and
        ' the order is the column position.
        Return Sample.Psql("SELECT string_agg(attname || ' ' || format_type(atttypid, atttypmod), ', ' ORDER BY attnum)" &
                           $" FROM pg_attribute WHERE attrelid = '{table}'::regclass AND attnum > 0 AND NOT attisdropped")
    End Function

    Private Shared Function Triggers() As String
        ' Internal triggers are excluded, and with no triggers string_agg yields NULL, which psql
        ' in -A -t mode prints as an empty line, so the result is "".
        Return Sample.Psql("SELECT string_agg(tgrelid::regclass || '.' || tgname, ', ' ORDER BY tgname) FROM pg_trigger WHERE NOT tgisinternal")
    End Function

    <Fact>
    Public Sub CreateBuildsLogTableWhoseTriggersKeepOldRows()
        Program.Run(
            Sub(main)
                Dim conn = Program.Connect(main)
                CreateLog(conn, "[dbo].[Orders]")
                ' A successful creation logs a line, lists the new log table and empties the
                ' create list.
                Assert.Contains("Create Log Table :[dbo].[Orders]", Program.Items(conn.LstLog))
                Assert.Equal({"[log].[l_dbo_Orders]"}, Program.Items(conn.LstLogTable))
                Assert.Empty(conn.LstCreate.Items)
                ' After Refresh, Orders leaves the not-logged list because its log table is now
                ' matched to it.
                conn.CmdRefesh.PerformClick()
                Assert.Equal({"[dbo].[Customers]", "[dbo].[Products]"}, Program.Items(conn.LstNotLog))
                Assert.Equal({"[log].[l_dbo_Orders]"}, Program.Items(conn.LstLogTable))
            End Sub)
        ' The log table repeats the source columns in order, with the four TRIGGER_ columns
        ' appended; for example, datetime OrderDate becomes timestamp(3).
        Assert.Equal("OrderID integer, CustomerID integer, Amount numeric(10,2), Price money, Discount smallmoney, OrderDate timestamp(3) without time zone, " &
                     "Shipped boolean, TRIGGER_LOG_DATE timestamp(3) without time zone, TRIGGER_HOST_NAME character varying(100), " &
                     "TRIGGER_MODE character varying(10), TRIGGER_NUMBER integer", Columns("log.""l_dbo_Orders"""))
        ' Only TRIGGER_NUMBER is NOT NULL, so the copied columns accept NULL, even OrderID, which
        ' is not null in the source.
        Assert.Equal("TRIGGER_NUMBER", Sample.Psql("SELECT string_agg(column_name, ', ') FROM information_schema.columns" &
                                                   " WHERE table_name = 'l_dbo_Orders' AND is_nullable = 'NO'"))
        Assert.Equal("IDX_l_dbo_Orders_001, PK_l_dbo_Orders",
                     Sample.Psql("SELECT string_agg(indexname, ', ' ORDER BY indexname) FROM pg_indexes WHERE tablename = 'l_dbo_Orders'"))
        ' There are only update and delete triggers; inserts are not logged.
        Assert.Equal("dbo.""Orders"".trg_Orders_DEL, dbo.""Orders"".trg_Orders_UPD", Triggers())
        ' Each trigger stores the row as it was before the change. The update of order 1 logs
        ' Amount 12.50, not 99, and the delete of order 2 logs 3.00; TRIGGER_NUMBER gives their
        ' order.
        Sample.Psql("UPDATE dbo.""Orders"" SET ""Amount"" = 99 WHERE ""OrderID"" = 1; DELETE FROM dbo.""Orders"" WHERE ""OrderID"" = 2;")
        Assert.Equal("1|12.50|_UPD|psql|t" & vbLf & "2|3.00|_DEL|psql|t",
                     Sample.Psql("SELECT ""OrderID"", ""Amount"", ""TRIGGER_MODE"", ""TRIGGER_HOST_NAME"", ""TRIGGER_LOG_DATE"" IS NOT NULL" &
                                 " FROM log.""l_dbo_Orders"" ORDER BY ""TRIGGER_NUMBER"""))
    End Sub

    <Fact>
    Public Sub CreateRefusesAnEmptyChoiceOrAMissingLogSchema()
        Program.Run(
            Sub(main)
                Dim conn = Program.Connect(main)
                Using dialogs As New Dialogs()
                    ' The first click finds the create list empty; the second click has a choice
                    ' but names a schema that does not exist. Each click yields one message.
                    conn.CmdCreateLog.PerformClick()
                    conn.LstNotLog.SelectedItem = "[dbo].[Orders]"
                    conn.CmdAdd.PerformClick()
                    conn.TxtLogSchema.Text = "nosuch"
                    conn.CmdCreateLog.PerformClick()
                    Assert.Equal({"作成対象のテーブルが未設定です.", "ログテーブル所有スキーマが存在しません."}, dialogs.Texts)
                End Using
                ' A refused creation keeps the chosen tables in the create list.
                Assert.Equal({"[dbo].[Orders]"}, Program.Items(conn.LstCreate))
            End Sub)
        ' Neither refusal left a trigger or a log table behind.
        Assert.Equal("", Triggers())
        Assert.Equal("0", Sample.Psql("SELECT count(*) FROM pg_tables WHERE schemaname = 'log'"))
    End Sub

    <Fact>
    Public Sub CheckAddsAndWidensColumnsAndRebuildsTriggers()
        Program.Run(
            Sub(main)
                Dim conn = Program.Connect(main)
                CreateLog(conn, "[dbo].[Customers]")
                Using New Dialogs(DialogResult.Yes)
                    ' With nothing changed, the check ends its log with the no-change line.
                    conn.CmdMatch.PerformClick()
                End Using
                Assert.Equal("--変更はありませんでした.", conn.LstLog.Items(conn.LstLog.Items.Count - 1))
                ' One column is added and one is widened, so the next check must report both kinds
                ' of change.
                Sample.Psql("ALTER TABLE dbo.""Customers"" ADD ""Phone"" varchar(20); ALTER TABLE dbo.""Customers"" ALTER ""Kana"" TYPE varchar(200)")
                Using New Dialogs(DialogResult.Yes)
                    conn.CmdMatch.PerformClick()
                End Using
                Assert.Contains("--項目の追加がありました.", Program.Items(conn.LstLog))
                Assert.Contains("--型変更または長さの変更がありました.", Program.Items(conn.LstLog))
                Assert.DoesNotContain(Program.Items(conn.LstLog), Function(line) line.Contains("失敗"))
            End Sub)
        ' The widened Kana keeps its place, while the new Phone is added after the TRIGGER_
        ' columns rather than beside the source columns.
        Assert.Equal("CustomerID integer, CustomerName character varying(50), Kana character varying(200), Notes text, Photo bytea, " &
                     "CreatedAt timestamp(3) without time zone, TRIGGER_LOG_DATE timestamp(3) without time zone, " &
                     "TRIGGER_HOST_NAME character varying(100), TRIGGER_MODE character varying(10), TRIGGER_NUMBER integer, " &
                     "Phone character varying(20)", Columns("log.""l_dbo_Customers"""))
        ' The first update logs the old row with Phone NULL; the second logs Phone 03-1234.
        ' Filtering on a non-null Phone therefore shows that the rebuilt trigger copies the new
        ' column.
        Sample.Psql("UPDATE dbo.""Customers"" SET ""Phone"" = '03-1234' WHERE ""CustomerID"" = 1; UPDATE dbo.""Customers"" SET ""Phone"" = '06-5678' WHERE ""CustomerID"" = 1")
        ' The text and image columns Notes and Photo are left out of the trigger: their log columns stay empty.
        Assert.Equal("1|山田商店|||03-1234|_UPD", Sample.Psql("SELECT ""CustomerID"", ""CustomerName"", ""Notes"", ""Photo"", ""Phone"", ""TRIGGER_MODE""" &
                                                     " FROM log.""l_dbo_Customers"" WHERE ""Phone"" IS NOT NULL"))
    End Sub

    <Fact>
    Public Sub CheckRebuildsTriggersWithoutADroppedColumn()
        Program.Run(
            Sub(main)
                Dim conn = Program.Connect(main)
                CreateLog(conn, "[dbo].[Orders]")
                ' Dropping a source column means the old triggers would name a column that no
                ' longer exists, so the check has to rebuild them.
                Sample.Psql("ALTER TABLE dbo.""Orders"" DROP ""Price""")
                Using New Dialogs(DialogResult.Yes)
                    conn.CmdMatch.PerformClick()
                End Using
                Dim lines = Program.Items(conn.LstLog)
                Assert.Contains("--項目の削除がありました.", lines)
                ' Each deleted column gets one line with a four-dash prefix; here there is only
                ' Price.
                Assert.Equal({"----Price"}, lines.Where(Function(line) line.StartsWith("----")))
            End Sub)
        ' Both rebuilt triggers still fire after the drop: the update of order 1 and the delete of
        ' order 4 are each logged once.
        Sample.Psql("UPDATE dbo.""Orders"" SET ""Amount"" = 1 WHERE ""OrderID"" = 1; DELETE FROM dbo.""Orders"" WHERE ""OrderID"" = 4")
        Assert.Equal("1|_UPD" & vbLf & "4|_DEL", Sample.Psql("SELECT ""OrderID"", ""TRIGGER_MODE"" FROM log.""l_dbo_Orders"" ORDER BY 1"))
    End Sub

    <Fact>
    Public Sub LogTablesUnderAnotherSchemaAreMatchedToTheirSources()
        ' Reset drops this schema again before the next test.
        Sample.Psql("CREATE SCHEMA audit")
        Program.Run(
            Sub(main)
                Dim conn = DirectCast(main.MdiChildren(0), frmSQLServerToolsConnDb)
                ' The schema is set before connecting, so the connection and every later log-table
                ' action use audit instead of log.
                conn.TxtLogSchema.Text = "audit"
                Program.Connect(main)
                CreateLog(conn, "[dbo].[Orders]")
                conn.CmdRefesh.PerformClick()
                ' A log table under audit is still matched to dbo.Orders, so Orders stays out of
                ' the not-logged list.
                Assert.DoesNotContain("[dbo].[Orders]", Program.Items(conn.LstNotLog))
                Sample.Psql("ALTER TABLE dbo.""Orders"" ADD ""Memo"" varchar(30), ALTER ""Amount"" TYPE numeric(12,3)")
                Using New Dialogs(DialogResult.Yes)
                    conn.CmdMatch.PerformClick()
                End Using
            End Sub)
        ' The check widens and adds columns in audit, the schema in use, not in log.
        Assert.Contains("Amount numeric(12,3)", Columns("audit.""l_dbo_Orders"""))
        Assert.EndsWith("Memo character varying(30)", Columns("audit.""l_dbo_Orders"""))
    End Sub

    <Fact>
    Public Sub AddFieldGivesEveryTableTheRecordCreationColumnsOnce()
        Program.Run(
            Sub(main)
                Dim conn = Program.Connect(main)
                Using New Dialogs(DialogResult.Yes, DialogResult.Yes)
                    conn.CmdAddField.PerformClick()
                    ' Each table gets one OK line, in table order.
                    Assert.Equal({"項目追加 OK : Customers", "項目追加 OK : Orders", "項目追加 OK : Products"},
                                 Program.Items(conn.LstLog).Where(Function(line) line.StartsWith("項目追加")))
                    conn.CmdAddField.PerformClick()
                    ' A second run writes only its start line: the tables already have the
                    ' columns, so no table is altered or reported.
                    Assert.Equal({"■レコード追加時の項目追加の開始"}, Program.Items(conn.LstLog))
                End Using
            End Sub)
        ' The four columns are added at the end of each table.
        Assert.EndsWith("RECORD_CREATE_DATE timestamp(3) without time zone, RECORD_CREATE_HOST character varying(50), " &
                        "RECORD_CREATE_HOST_ID character varying(50), RECORD_CREATE_ID uuid", Columns("dbo.""Products"""))
        ' The INSERT names only two columns, yet the new row gets a date, the host psql and an id.
        Sample.Psql("INSERT INTO dbo.""Products"" (""ProductCode"", ""ProductName"") VALUES ('P0000003', 'Soy sauce')")
        Assert.Equal("t|psql|t", Sample.Psql("SELECT ""RECORD_CREATE_DATE"" IS NOT NULL, ""RECORD_CREATE_HOST"", ""RECORD_CREATE_ID"" IS NOT NULL" &
                                         " FROM dbo.""Products"" WHERE ""ProductCode"" = 'P0000003'"))
        ' As in SQL Server, the rows that were there before keep NULL.
        Assert.Equal("0", Sample.Psql("SELECT count(""RECORD_CREATE_DATE"") FROM dbo.""Products"" WHERE ""ProductCode"" <> 'P0000003'"))
    End Sub

    <Fact>
    Public Sub DropRemovesTickedLogTablesAndTheirTriggers()
        Program.Run(
            Sub(main)
                Dim conn = Program.Connect(main)
                CreateLog(conn, "[dbo].[Orders]", "[dbo].[Products]")
                ' Select all ticks both log tables; clear all leaves none ticked, so the first
                ' delete click finds nothing chosen.
                conn.mnuSelectAll.PerformClick()
                Assert.Equal(2, conn.LstLogTable.CheckedItems.Count)
                conn.mnuClearAll.PerformClick()
                ' OK dismisses the notice from the first click; the two Yes answers confirm the
                ' second click, made with Orders ticked.
                Using dialogs As New Dialogs(DialogResult.OK, DialogResult.Yes, DialogResult.Yes)
                    conn.CmdDelLogTables.PerformClick()
                    conn.LstLogTable.SetItemChecked(conn.LstLogTable.Items.IndexOf("[log].[l_dbo_Orders]"), True)
                    conn.CmdDelLogTables.PerformClick()
                    Assert.Equal("削除対象のログテーブルを選択して下さい.", dialogs.Texts(0))
                End Using
                Assert.Equal({"[log].[l_dbo_Products]"}, Program.Items(conn.LstLogTable))
                Assert.Contains("[dbo].[Orders]", Program.Items(conn.LstNotLog))
                ' Dropping the log table returns Orders to the not-logged list and logs the drop.
                Assert.Contains("Drop Table :[log].[l_dbo_Orders]", Program.Items(conn.LstLog))
            End Sub)
        ' The Products log table and its triggers are untouched.
        Assert.Equal("dbo.""Products"".trg_Products_DEL, dbo.""Products"".trg_Products_UPD", Triggers())
        Assert.Equal("l_dbo_Products", Sample.Psql("SELECT string_agg(tablename, ', ') FROM pg_tables WHERE schemaname = 'log'"))
    End Sub

    <Fact>
    Public Sub DisableStopsTheLogAndEnableBringsItBack()
        Program.Run(
            Sub(main)
                Dim conn = Program.Connect(main)
                CreateLog(conn, "[dbo].[Orders]")
                conn.CmdDisableTrigger.PerformClick()
                Assert.Contains("DISABLE Trigger :[dbo].[trg_Orders_UPD]", Program.Items(conn.LstLog))
                ' Disable also addresses trigger names of tables without a log table. Customers
                ' has none, so it gets an error line, while Orders is still disabled.
                Assert.Contains(Program.Items(conn.LstLog), Function(line) line.StartsWith("DISABLE Trigger Error :[dbo].[trg_Customers_UPD]"))
                ' This update runs while the triggers are off, so it is not logged.
                Sample.Psql("UPDATE dbo.""Orders"" SET ""Amount"" = 1 WHERE ""OrderID"" = 1")
                conn.CmdEnableTrigger.PerformClick()
                Assert.Contains("ENABLE Trigger :[dbo].[trg_Orders_DEL]", Program.Items(conn.LstLog))
                Sample.Psql("UPDATE dbo.""Orders"" SET ""Amount"" = 2 WHERE ""OrderID"" = 2")
            End Sub)
        ' Only the update made after Enable is logged: order 2 with its old Amount, 3.00.
        Assert.Equal("2|3.00", Sample.Psql("SELECT ""OrderID"", ""Amount"" FROM log.""l_dbo_Orders"""))
    End Sub

    <Fact>
    Public Sub TriggerNamesMeetForATableWithASpaceInItsName()
        Sample.Psql("CREATE TABLE dbo.""Order Lines"" (""LineID"" integer, ""Qty"" smallint)")
        Sample.Psql("INSERT INTO dbo.""Order Lines"" VALUES (1, 5)")
        Program.Run(
            Sub(main)
                Dim conn = Program.Connect(main)
                CreateLog(conn, "[dbo].[Order Lines]")
                conn.CmdDisableTrigger.PerformClick()
                ' Trigger names replace the space with an underscore, while the log table keeps
                ' it, as in l_dbo_Order Lines.
                Assert.Contains("DISABLE Trigger :[dbo].[trg_Order_Lines_DEL]", Program.Items(conn.LstLog))
                conn.CmdEnableTrigger.PerformClick()
                Sample.Psql("DELETE FROM dbo.""Order Lines""")
                Assert.Equal("1|5|_DEL", Sample.Psql("SELECT ""LineID"", ""Qty"", ""TRIGGER_MODE"" FROM log.""l_dbo_Order Lines"""))
                ' This is the only log table, so index 0 ticks it; both confirmations of the drop
                ' are answered Yes.
                conn.LstLogTable.SetItemChecked(0, True)
                Using New Dialogs(DialogResult.Yes, DialogResult.Yes)
                    conn.CmdDelLogTables.PerformClick()
                End Using
            End Sub)
        ' Dropping the log table also removed the table's triggers.
        Assert.Equal("", Triggers())
    End Sub

    <Fact>
    Public Sub InformationPanelShowsAndItsButtonDropsAllTriggers()
        Program.Run(
            Sub(main)
                Dim conn = Program.Connect(main)
                CreateLog(conn, "[dbo].[Orders]", "[dbo].[Customers]")
                conn.CmdServerInfo.PerformClick()
                Assert.True(conn.PanInfo.Visible)
                Using New Dialogs(DialogResult.Yes)
                    ' One confirmation drops the triggers of both logged tables at once.
                    conn.CmdDelTrigger.PerformClick()
                End Using
                conn.CmdCloseInfo.PerformClick()
                Assert.False(conn.PanInfo.Visible)
            End Sub)
        Assert.Equal("", Triggers())
    End Sub

End Class
