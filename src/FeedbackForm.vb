' Sends the user's feedback through a WCF FeedbackClient on submit, tagged with the application's
' product name and version, then hides the form and shows a message; any failure aborts the
' client, shows another message and keeps the dialog open.
#Region "Imports"

Imports TelsaRen.Obfusasm.WCFServices

#End Region

Partial Public NotInheritable Class FeedbackForm
    Inherits Form

#Region "Methods"

    Private Sub ButtonSubmitDoClick(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonSubmit.Click

        Dim feedbackClient As New FeedbackClient
        Try
            ' An empty message skips the send, but the client still closes and the success message
            ' still shows.
            If Not String.IsNullOrEmpty(TextBoxMessage.Text) Then
                feedbackClient.SendFeedback(AppGlobals.GetApplication().Info.ProductName, AppGlobals.GetApplication().Info.Version.ToString(3), TextBoxEmail.Text, TextBoxName.Text, TextBoxMessage.Text)
            End If
            feedbackClient.Close()
            Visible = False
            MessageBox.Show(StringTable.GetString156(), StringTable.GetString157(), MessageBoxButtons.OK)
        Catch ex As Exception
            ' Abort tears the channel down without the graceful close that a faulted WCF channel
            ' would reject.
            feedbackClient.Abort()
            MessageBox.Show(StringTable.GetString158(), StringTable.GetString159(), MessageBoxButtons.OK)
            ' ButtonSubmit has DialogResult OK, so clearing it here keeps the dialog open after a
            ' failed send.
            DialogResult = Windows.Forms.DialogResult.None
        End Try
    End Sub

#End Region

End Class
