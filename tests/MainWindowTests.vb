Public Class MainWindowTests

    <Fact>
    Public Sub StartOpensFirstConnectionWindow()
        Program.Run(
            Sub(main)
                Assert.StartsWith("SQLServerTools ver:", main.Text)
                Dim child = Assert.Single(main.MdiChildren)
                Assert.Equal("DataBase Tools [ 001 ]", child.Text)
            End Sub)
    End Sub

End Class
