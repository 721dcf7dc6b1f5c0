<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs serially with the other test classes, as set by the assembly's CollectionBehavior.
''' ConnectionError is shared with UpdateTests, which expects it first whenever a computer name
''' reaches no server.
''' </summary>
Public Class StartTests
    Public Const ConnectionError As String = "اشكال در ارتباط با بانك اطلاعاتی"

    <Fact>
    Public Sub Start_without_a_database_fills_the_defaults_and_shows_the_connection_error()
        Dim Computer As String = Nothing, Folder As String = Nothing
        ' The fields are captured inside the callback, because Run returns only the Session, whose
        ' Messages then holds the single connection error.
        Dim Program As Session = Session.Run({}, Sub(Form)
                                                     Computer = Form.txtComputer.Text
                                                     Folder = Form.txtPath.Text
                                                 End Sub)
        Assert.Equal(Environment.MachineName, Computer)
        Assert.Equal("C:\Bascule10x", Folder)
        Assert.Equal({ConnectionError}, Program.Messages)
    End Sub

    <Fact>
    Public Sub Quit_closes_the_window()
        Dim Program As Session = Session.Run({}, Sub(Form) Form.btnQuit.PerformClick())
        Assert.True(Program.Closed)
    End Sub
End Class
