Imports System.IO

''' <summary>
''' Besides the main window, these tests check the numbering of child windows and the settings files
''' that are written on close.
''' </summary>
Public Class MainWindowTests

    <Fact>
    Public Sub StartOpensFirstConnectionWindow()
        Program.Run(
            Sub(main)
                ' The title starts with the version.
                Assert.StartsWith("SQLServerTools ver:", main.Text)
                Dim child = Assert.Single(main.MdiChildren)
                Assert.Equal("DataBase Tools [ 001 ]", child.Text)
            End Sub)
    End Sub

    <Fact>
    Public Sub NewWindowButtonOpensNumberedConnectionWindows()
        Program.Run(
            Sub(main)
                main.objToolNew.PerformClick()
                main.objToolNew.PerformClick()
                ' Each click adds the next number after the window opened at start; the titles are
                ' sorted because the order of MdiChildren is not checked.
                Assert.Equal({"DataBase Tools [ 001 ]", "DataBase Tools [ 002 ]", "DataBase Tools [ 003 ]"},
                             main.MdiChildren.Select(Function(child) child.Text).OrderBy(Function(text) text))
            End Sub)
    End Sub

    <Fact>
    Public Sub HelpButtonOpensInformationWindow()
        Program.Run(
            Sub(main)
                main.HelpToolStripButton.PerformClick()
                Assert.True(Application.OpenForms.OfType(Of frmSQLServerToolsInfo)().Single().Visible)
            End Sub)
    End Sub

    <Fact>
    Public Sub SettingsAreSavedOnCloseAndReadOnStart()
        ' This class has no constructor that resets, so only this test rebuilds the sample it
        ' connects to.
        Sample.Reset()
        Program.Run(
            Sub(main)
                ' These values are changed before Run closes the main window, and closing is what
                ' writes the setting files.
                main.Width = 900
                Dim conn = Program.Connect(main)
                conn.TxtLogHeader.Text = "x_"
            End Sub)
        Dim saved = File.ReadAllLines(Path.Combine(Program.AppDir, "setting", "SQLServerToolsConnDb.ini"))
        For Each key In {"SERVER_COMPUTER_NAME:127.0.0.1", "DATABASE_NAME:sample", "DB_USER_NAME:obdato",
                         "DB_PASSWORD_PROTECTED:", "LOG_HEADER:x_", "LOG_SCHEMA:log"}
            Assert.Contains(saved, Function(line) line.StartsWith(key))
        Next
        ' The password is not kept in plain text, neither there nor in the server list.
        Assert.DoesNotContain(saved, Function(line) line.StartsWith("DB_PASSWORD") AndAlso line.Contains("obdato"))
        Assert.DoesNotContain("obdato", File.ReadAllText(Path.Combine(Program.AppDir, "setting", "SQLServerToolsServer.ini")))
        Assert.Contains("FORM_WIDTH:900", File.ReadAllLines(Path.Combine(Program.AppDir, "setting", "SQLServerToolsMain.ini")))

        ' keepSettings keeps the setting folder, so this second start reads what the first one
        ' saved.
        Program.Run(
            Sub(main)
                Assert.Equal(900, main.Width)
                Assert.StartsWith("127.0.0.1", Assert.Single(Program.Items(main.lstDbInfo)))
                main.objToolNew.PerformClick()
                For Each conn In main.MdiChildren.Cast(Of frmSQLServerToolsConnDb)()
                    ' Both the restored first window and the new one load the saved login, with
                    ' the password read back in readable form.
                    Assert.StartsWith("127.0.0.1", conn.CmbServer.Items(0).ToString())
                    Assert.Equal({"sample", "obdato", "obdato", "x_", "log"},
                                 {conn.TxtDbName.Text, conn.TxtUser.Text, conn.TxtPass.Text, conn.TxtLogHeader.Text, conn.TxtLogSchema.Text})
                Next
            End Sub, keepSettings:=True)
    End Sub

End Class
