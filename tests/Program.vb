Imports System.IO
Imports System.Runtime.ExceptionServices
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the program as its Sub Main does, on an STA thread of its own, and runs a test body on
''' that thread once the main window is up; closes the main window afterwards. Message boxes are
''' answered by a timer on the same thread.
''' </summary>
Friend Class Program

    Public Shared ReadOnly AppDir As String = Path.GetDirectoryName(GetType(frmSQLServerToolsMain).Assembly.Location)

    Public Shared Sub Run(body As Action(Of frmSQLServerToolsMain), Optional keepSettings As Boolean = False)
        If Not keepSettings Then
            For Each folder In {"setting", "log"}
                If Directory.Exists(Path.Combine(AppDir, folder)) Then Directory.Delete(Path.Combine(AppDir, folder), True)
            Next
        End If
        Dim failure As ExceptionDispatchInfo = Nothing
        Dim thread As New Thread(
            Sub()
                Dim started = False
                Dim onIdle As EventHandler =
                    Sub(sender, e)
                        If started Then Return
                        started = True
                        Dim main = Application.OpenForms.OfType(Of frmSQLServerToolsMain)().Single()
                        Try
                            body(main)
                        Catch ex As Exception
                            failure = ExceptionDispatchInfo.Capture(ex)
                        Finally
                            main.Close()
                        End Try
                    End Sub
                AddHandler Application.Idle, onIdle
                Try
                    Global.obdaTo.My.MyApplication.Main(New String() {})
                Finally
                    RemoveHandler Application.Idle, onIdle
                End Try
            End Sub)
        thread.SetApartmentState(ApartmentState.STA)
        thread.Start()
        Assert.True(thread.Join(TimeSpan.FromMinutes(3)), "the program did not end")
        failure?.Throw()
    End Sub

End Class
