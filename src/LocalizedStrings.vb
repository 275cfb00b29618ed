''' <summary>
''' The library's strings that are shown to the user, each behind the member that its caller asks for.
''' </summary>
Friend Module LocalizedStrings
    ''' <summary>The warning that this licence key is in use on another computer.</summary>
    Friend Function GetString03() As String
        Return "This licence key is already in use on another computer."
    End Function

    Friend Function GetString04() As String
        Return "Licence in use"
    End Function
End Module
