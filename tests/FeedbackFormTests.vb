<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' xUnit builds a new instance for each test, so each test has its own empty record file and its
''' own running listener, which Dispose closes. Tests run one at a time because every listener binds
''' the same fixed prefix.
''' </summary>
Public Class FeedbackFormTests
    Implements IDisposable

    ''' <summary>
    ''' GetTempFileName creates an empty file, so ReadAllLines returns no lines until a SendFeedback
    ''' call appends one.
    ''' </summary>
    Private ReadOnly record As String = Path.GetTempFileName()
    ''' <summary>
    ''' Listening starts before any form exists, so a Submit in these tests reaches the StandIns
    ''' listener, which appends its fields to the record file.
    ''' </summary>
    Private ReadOnly standIns As Net.HttpListener = Global.StandIns.StandIns.Start(record)

    ''' <summary>
    ''' Shows the form as a dialog whose Submit a timer clicks; from then on a second timer closes the
    ''' topmost visible form each tick, records its caption, and clicks Cancel when that form is the dialog.
    ''' </summary>
    Private Shared Function Submit(ByVal form As FeedbackForm, ByVal captions As List(Of String), ByVal openAfterSubmit As List(Of Boolean)) As DialogResult
        ' Both timers tick on the UI thread that ShowDialog pumps. The clicker fires once, 200 ms
        ' in. The closer then runs every 300 ms until the dialog returns.
        Using clicker As New Timer With {.Interval = 200}, closer As New Timer With {.Interval = 300}
            AddHandler clicker.Tick, Sub()
                                         clicker.Stop()
                                         ' The closer is started before the click because
                                         ' PerformClick runs the Submit handler synchronously, and
                                         ' any modal form that handler shows blocks this tick
                                         ' until the closer closes it.
                                         closer.Start()
                                         form.ButtonSubmit.PerformClick()
                                         ' This runs only after that modal form is gone. False
                                         ' means Submit closed the dialog or set its result; True
                                         ' means the dialog stayed open.
                                         openAfterSubmit.Add(form.Visible AndAlso form.DialogResult = DialogResult.None)
                                     End Sub
            AddHandler closer.Tick, Sub()
                                        ' The last visible form in OpenForms is treated as the
                                        ' topmost one.
                                        Dim topmost As Form = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(open) open.Visible)
                                        If topmost Is form Then
                                            ' Cancel is clicked only when the dialog is the only
                                            ' visible form left. A dialog that stays open after
                                            ' Submit therefore returns Cancel here.
                                            form.ButtonCancel.PerformClick()
                                        ElseIf topmost IsNot Nothing Then
                                            captions.Add(topmost.Text)
                                            topmost.Close()
                                        End If
                                    End Sub
            clicker.Start()
            Return form.ShowDialog()
        End Using
    End Function

    Private Shared Function Filled(ByVal message As String) As FeedbackForm
        Dim form As New FeedbackForm
        form.TextBoxEmail.Text = "user@example.org"
        form.TextBoxName.Text = "A User"
        form.TextBoxMessage.Text = message
        Return form
    End Function

    <Fact>
    Public Sub SubmitSendsTheFieldsThanksAndClosesWithOk()
        Dim captions As New List(Of String), openAfterSubmit As New List(Of Boolean)
        Using form As FeedbackForm = Filled("It works.")
            Assert.Equal(DialogResult.OK, Submit(form, captions, openAfterSubmit))
        End Using
        Dim info As New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(If(Reflection.Assembly.GetEntryAssembly(), GetType(FeedbackForm).Assembly))
        Assert.Equal({String.Join(vbTab, info.ProductName, info.Version.ToString(3), "user@example.org", "A User", "It works.")}, File.ReadAllLines(record))
        Assert.Equal({StringTable.GetString157()}, captions)
        Assert.Equal({False}, openAfterSubmit)
    End Sub

    <Fact>
    Public Sub AnEmptyCommentSendsNothingAndStillThanks()
        Dim captions As New List(Of String), openAfterSubmit As New List(Of Boolean)
        Using form As FeedbackForm = Filled("")
            Assert.Equal(DialogResult.OK, Submit(form, captions, openAfterSubmit))
        End Using
        ' An empty message must leave the record file untouched, even though the caption still
        ' thanks the user.
        Assert.Empty(File.ReadAllLines(record))
        Assert.Equal({StringTable.GetString157()}, captions)
    End Sub

    <Fact>
    Public Sub AFailedSendShowsTheFailureAndKeepsTheDialogOpenUntilCancel()
        ' Closing the listener first makes the send fail to connect. Dispose then closes it a
        ' second time.
        standIns.Close()
        Dim captions As New List(Of String), openAfterSubmit As New List(Of Boolean)
        Using form As FeedbackForm = Filled("It works.")
            Assert.Equal(DialogResult.Cancel, Submit(form, captions, openAfterSubmit))
        End Using
        Assert.Equal({StringTable.GetString159()}, captions)
        ' True shows the dialog was still open after Submit, so only the closer's Cancel ended it.
        Assert.Equal({True}, openAfterSubmit)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        standIns.Close()
        File.Delete(record)
    End Sub
End Class
