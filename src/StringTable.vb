''' <summary>
''' The library's own strings, each behind the member that its caller asks for.
''' </summary>
Friend Module StringTable
    ''' <summary>LicenseManager's trial folder under CommonApplicationData.</summary>
    Friend Function StringAt430() As String
        Return "TelsaRenObfusasmTrial"
    End Function

    ''' <summary>The company folder under CommonApplicationData.</summary>
    Friend Function GetString0() As String
        Return "TelsaRen"
    End Function

    ''' <summary>The shared folder whose database files SqliteDatabase redirects.</summary>
    Friend Function GetString1() As String
        Return "Shared"
    End Function

    ''' <summary>The sibling folder that the shared folder's database files are redirected to.</summary>
    Friend Function GetString105() As String
        Return "Local"
    End Function

    ''' <summary>The account that a new folder's access rule grants Modify.</summary>
    Friend Function GetString106() As String
        Return "BUILTIN\Users"
    End Function

    ''' <summary>The SQLite connection string, with the file's path as {0}.</summary>
    Friend Function GetString107() As String
        Return "Data Source={0};Version=3;"
    End Function

    ''' <summary>Statements that start with this have 109 and 111 rewritten.</summary>
    Friend Function GetString108() As String
        Return "CREATE TABLE"
    End Function

    Friend Function GetString109() As String
        Return "AUTO_INCREMENT"
    End Function

    Friend Function GetString110() As String
        Return "AUTOINCREMENT"
    End Function

    Friend Function GetString111() As String
        Return "INT UNSIGNED"
    End Function

    Friend Function GetString112() As String
        Return "INTEGER"
    End Function

    ''' <summary>Statements that start with this have it rewritten as 114.</summary>
    Friend Function GetString113() As String
        Return "INSERT IGNORE"
    End Function

    Friend Function GetString114() As String
        Return "INSERT OR IGNORE"
    End Function

    ''' <summary>The number of records that the last statement changed.</summary>
    Friend Function GetString115() As String
        Return "SELECT changes()"
    End Function

    ''' <summary>The schema version that AssemblyRepository.CreateTables stored.</summary>
    Friend Function GetString116() As String
        Return "SELECT Version FROM SchemaInfo"
    End Function

    Friend Function GetString156() As String
        Return "Thank you for your feedback."
    End Function

    Friend Function GetString157() As String
        Return "Feedback sent"
    End Function

    Friend Function GetString158() As String
        Return "Your feedback could not be sent. Please try again later."
    End Function

    Friend Function GetString159() As String
        Return "Feedback not sent"
    End Function
End Module
