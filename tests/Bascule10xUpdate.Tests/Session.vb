Imports System.Reflection

''' <summary>
''' Runs frmMain as the program's start does, on a thread of its own, and answers each message box
''' that it shows: OK to a message, the next of the given answers to a question.
''' </summary>
Friend Class Session
    Public ReadOnly Messages As New List(Of String)
    ''' <summary>Whether the program had closed its window when the action was done.</summary>
    Public Closed As Boolean
    Private ReadOnly Answers As Queue(Of DialogResult)

    Private Sub New(ByVal Answers() As DialogResult)
        Me.Answers = New Queue(Of DialogResult)(Answers)
    End Sub

    ''' <summary>Starts the program, does the action once the window is shown, then ends it.</summary>
    Public Shared Function Run(ByVal Answers() As DialogResult, ByVal Action As Action(Of frmMain)) As Session
        Dim Result As New Session(Answers)
        Dim Failure As Exception = Nothing
        Dim Ui As New Thread(
            Sub()
                Try
                    Using Answerer As New System.Windows.Forms.Timer With {.Interval = 50}
                        AddHandler Answerer.Tick, AddressOf Result.Answer
                        Answerer.Start()
                        Dim Form As New frmMain
                        AddHandler Form.Shown,
                            Sub()
                                Try
                                    Action(Form)
                                Catch ex As Exception
                                    Failure = ex
                                End Try
                                Result.Closed = Form.IsDisposed
                                If Not Form.IsDisposed Then Form.Close()
                            End Sub
                        Application.Run(Form)
                    End Using
                Catch ex As Exception
                    Failure = ex
                End Try
            End Sub)
        Ui.SetApartmentState(ApartmentState.STA)
        Ui.Start()
        Assert.True(Ui.Join(TimeSpan.FromMinutes(3)), "the program did not end")
        If Failure IsNot Nothing Then Throw New Exception("the program failed", Failure)
        Return Result
    End Function

    Private Sub Answer(ByVal Sender As Object, ByVal e As EventArgs)
        For Each Box As Form In New List(Of Form)(Application.OpenForms.Cast(Of Form))
            If Box.GetType.Name = "MessageBoxForm" AndAlso Box.Visible AndAlso Box.DialogResult = DialogResult.None Then
                Dim Fields As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
                Messages.Add(CStr(Box.GetType.GetField("msgbox_text", Fields).GetValue(Box)))
                Dim Question As Boolean = CType(Box.GetType.GetField("msgbox_buttons", Fields).GetValue(Box), MessageBoxButtons) = MessageBoxButtons.YesNo
                Box.DialogResult = If(Not Question, DialogResult.OK, If(Answers.Count > 0, Answers.Dequeue, DialogResult.No))
            End If
        Next
    End Sub
End Class
