''' <summary>
''' Hands the library's callers the application that hosts it.
''' </summary>
Friend Module AppGlobals
    Friend Function GetApplication() As My.MyApplication
        Return My.Application
    End Function
End Module
