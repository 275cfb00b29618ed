' A host program's part: the trial, the repository database at the first argument, a licence for the
' code and computer name of the next two arguments, and the feedback dialog.
Module Program
    Sub Main(ByVal args() As String)
        Console.WriteLine("Trial days remaining: " & LicenseManager.GetTrialDaysRemaining())
        Console.WriteLine("Trial active: " & LicenseManager.IsTrialActive())
        Dim database As New SqliteDatabase(args(0))
        Console.WriteLine("Repository database: " & args(0))
        Try
            Console.WriteLine("Licence: " & New LicenceRequest().GeneratateLicence(args(1), args(2)))
        Catch ex As Exception
            Console.WriteLine("Licence server: " & ex.Message)
        End Try
        Using feedback As New FeedbackForm
            Console.WriteLine("Feedback: " & feedback.ShowDialog().ToString())
        End Using
    End Sub
End Module
