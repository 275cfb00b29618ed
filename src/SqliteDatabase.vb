Imports System.Data.SQLite

''' <summary>
''' Klasa lączaca się z bazą danych
''' </summary>
Public NotInheritable Class SqliteDatabase : Inherits AssemblyRepository

#Region "Fields"
    ''' <summary>
    ''' Path actually opened, which may be the remapped copy rather than the name given to the
    ''' constructor.
    ''' </summary>
    Private filePath As String
    ''' <summary>
    ''' Connection and transaction are set together by BeginTransaction and cleared together by
    ''' EndTransaction; Nothing means no work is open.
    ''' </summary>
    Private connection As SQLiteConnection = Nothing
    Private transaction As SQLiteTransaction = Nothing
#End Region 'Fields

#Region "Methods"
    Public Function IsOpen() As Boolean
        Return False
    End Function
#End Region 'Methods

#Region "Constructors"
    Public Sub New(ByVal filename As String)
        MyBase.New()
        ' A file under this shared folder is redirected to a sibling folder, so the original file
        ' is left untouched.
        If filename.StartsWith(IO.Path.Combine(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), StringTable.GetString0()), StringTable.GetString1())) Then
            filePath = filename.Replace(IO.Path.Combine(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), StringTable.GetString0()), StringTable.GetString1()), IO.Path.Combine(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), StringTable.GetString0()), StringTable.GetString105()))
            ' The copy happens only when the target does not exist yet, so an existing copy is
            ' never overwritten.
            If IO.File.Exists(filename) AndAlso Not IO.File.Exists(filePath) Then
                If Not IO.Directory.Exists(IO.Path.GetDirectoryName(filePath)) Then
                    Dim directorySecurity As New System.Security.AccessControl.DirectorySecurity
                    directorySecurity.AddAccessRule(New System.Security.AccessControl.FileSystemAccessRule(StringTable.GetString106(), System.Security.AccessControl.FileSystemRights.Modify, System.Security.AccessControl.InheritanceFlags.ContainerInherit Or System.Security.AccessControl.InheritanceFlags.ObjectInherit, System.Security.AccessControl.PropagationFlags.None, System.Security.AccessControl.AccessControlType.Allow))
                    ' The access rule applies only because the folder is newly created here.
                    IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(filePath), directorySecurity)
                End If
                IO.File.Copy(filename, filePath)
            End If
        Else
            filePath = filename
        End If
        ' This runs after the copy, so a copied database is not recreated; tables are built only
        ' when no file exists.
        If Not IO.File.Exists(filePath) Then CreateTables()
    End Sub
#End Region 'Constructors

#Region "Methods"
    ''' <summary>
    ''' Rozpoczecie transakcji
    ''' </summary>
    Public Overrides Sub BeginTransaction()
        ' Repeated calls reuse the open connection, so nested commands share one transaction.
        If connection Is Nothing Then
            connection = New SQLiteConnection(String.Format(StringTable.GetString107(), filePath))
            connection.Open()
            transaction = connection.BeginTransaction
        End If
    End Sub

    ''' <summary>
    ''' Zakończenie transakcji połączenie z bazą
    ''' </summary>
    Public Overrides Sub EndTransaction()
        ' Commit must come before Close, or the open transaction's work is not kept.
        If transaction IsNot Nothing Then transaction.Commit()
        If connection IsNot Nothing Then
            connection.Close()
            connection.Dispose()
        End If
        connection = Nothing
        If transaction IsNot Nothing Then transaction.Dispose()
        transaction = Nothing
    End Sub

    ''' <summary>
    ''' Parametryzowana funkcja wykonywania zapytań na bazie np bez wyniku
    ''' </summary>
    ''' <param name="query">Komenda</param>
    ''' <param name="params">Parametry rozdzielone przecinkiem, musi być ich parzysta ilość</param>
    Protected Overrides Sub Execute(ByVal query As String, ByVal ParamArray params() As String)
        If query.StartsWith(StringTable.GetString108()) Then
            query = query.Replace(StringTable.GetString109(), StringTable.GetString110()).Replace(StringTable.GetString111(), StringTable.GetString112())
        End If
        ' Replace rewrites every occurrence in the query, not only the leading one.
        If query.StartsWith(StringTable.GetString113()) Then query = query.Replace(StringTable.GetString113(), StringTable.GetString114())
        ' If no connection was open, this call opens and commits its own. Otherwise it joins the
        ' caller's transaction and leaves the commit to the caller.
        Dim ConnectionWasNothing As Boolean = connection Is Nothing
        Me.BeginTransaction()
        Dim CMDEXEC As SQLiteCommand = New SQLiteCommand(query, connection, transaction)
        If params IsNot Nothing Then
            ' Params are name and value pairs, for example "@id", "5". Every value is bound as a
            ' string.
            For i As Integer = 0 To params.Length - 1 Step 2
                CMDEXEC.Parameters.AddWithValue(params(i), params(i + 1))
            Next
        End If
        Try
            CMDEXEC.ExecuteNonQuery()
        Finally
            ' A failed statement still releases the connection that this call opened.
            If ConnectionWasNothing Then Me.EndTransaction()
        End Try
    End Sub

    ''' <summary>
    ''' Parametryzowana funkcja wykonywania zapytań na bazie ktore zwracaja ilość rekordow
    ''' </summary>
    ''' <param name="query">Komenda</param>
    ''' <param name="params">Parametry rozdzielone przecinkiem, musi być ich parzysta ilość</param>
    Protected Overrides Function ExecuteNonQuery(ByVal query As String, ByVal ParamArray params() As String) As Integer
        Dim CloseConnection As Boolean = connection Is Nothing
        Me.BeginTransaction()
        Dim CMD As SQLiteCommand = New SQLiteCommand(query, connection, transaction)
        If params IsNot Nothing Then
            For i As Integer = 0 To params.Length - 1 Step 2
                CMD.Parameters.AddWithValue(params(i), params(i + 1))
            Next
        End If
        Dim result As Object
        Try
            CMD.ExecuteNonQuery()
            ' This follow-up query runs on the same connection and transaction before any
            ' EndTransaction, so it sees the state left by the first statement.
            CMD = New SQLiteCommand(StringTable.GetString115(), connection, transaction)
            result = CMD.ExecuteScalar
        Finally
            If CloseConnection Then
                Me.EndTransaction()
            End If
        End Try
        ' Returns -1 when the follow-up query yields no row or NULL.
        If Not result Is Nothing And Not result Is DBNull.Value Then
            Return CInt(result)
        End If
        Return -1
    End Function

    ''' <summary>
    ''' Parametryzowana funkcja wykonywania zapytań na bazie ktore zwracaja Int.
    ''' </summary>
    ''' <param name="query">Komenda</param>
    ''' <param name="params">Parametry rozdzielone przecinkiem, musi być ich parzysta ilość</param>
    Protected Overrides Function QueryInt(ByVal query As String, ByVal ParamArray params() As String) As Integer
        Dim CloseConnection As Boolean = connection Is Nothing
        Me.BeginTransaction()
        Dim CMD As SQLiteCommand = New SQLiteCommand(query, connection, transaction)
        If params IsNot Nothing Then
            For i As Integer = 0 To params.Length - 1 Step 2
                CMD.Parameters.AddWithValue(params(i), params(i + 1))
            Next
        End If
        Dim result As Object = CMD.ExecuteScalar
        If CloseConnection Then
            Me.EndTransaction()
        End If
        ' No row and NULL both give -1. CInt throws for values outside the Int32 range.
        If result Is Nothing Then Return -1
        If result Is DBNull.Value Then Return -1
        Return CInt(result)
    End Function

    ''' <summary>
    ''' Parametryzowana funkcja wykonywania zapytań na bazie ktore zwracaja String
    ''' </summary>
    ''' <param name="query">Komenda</param>
    ''' <param name="params">Parametry rozdzielone przecinkiem, musi być ich parzysta ilość</param>
    Protected Overrides Function QueryString(ByVal query As String, ByVal ParamArray params() As String) As String
        Dim ConnectionWasNothing As Boolean = connection Is Nothing
        Me.BeginTransaction()
        Dim CMD As SQLiteCommand = New SQLiteCommand(query, connection, transaction)
        If Not params Is Nothing Then
            For i As Integer = 0 To params.Length - 1 Step 2
                CMD.Parameters.AddWithValue(params(i), params(i + 1))
            Next
        End If
        Dim Read = CMD.ExecuteScalar
        If ConnectionWasNothing Then Me.EndTransaction()
        ' No row and NULL both give "", the same as an empty text value.
        If Read Is Nothing Then Return ""
        If Read Is DBNull.Value Then Return ""
        Return CStr(Read)
    End Function

    ''' <summary>
    ''' Parametryzowana funkcja wykonywania zapytań na bazie ktore zwracaja Listę Int.
    ''' </summary>
    ''' <param name="query">Komenda</param>
    ''' <param name="params">Parametry rozdzielone przecinkiem, musi być ich parzysta ilość</param>
    Protected Overrides Function QueryIntList(ByVal query As String, ByVal ParamArray params() As String) As List(Of Integer)
        Dim CloseConnection As Boolean = connection Is Nothing
        Me.BeginTransaction()
        Dim CMD As SQLiteCommand = New SQLiteCommand(query, connection, transaction)
        If params IsNot Nothing Then
            For i As Integer = 0 To params.Length - 1 Step 2
                CMD.Parameters.AddWithValue(params(i), params(i + 1))
            Next
        End If
        Dim Answer As List(Of Integer)
        Dim reader As SQLiteDataReader
        Answer = New List(Of Integer)

        reader = CMD.ExecuteReader
        While reader.Read
            ' Only the first column is read. A NULL there makes CInt throw.
            Answer.Add(CInt(reader(0)))
        End While
        reader.Close()

        If CloseConnection Then Me.EndTransaction()

        Return Answer
    End Function
#End Region 'Methods

#Region "Regions - Procedury"
    ''' <summary>
    ''' Tworzenie bazy
    ''' </summary>
    Public Overrides Sub CreateTables()
        Dim dirr = IO.Path.GetDirectoryName(filePath)
        ' SQLite creates the file but not its folder, so the folder must exist before BeginTransaction.
        If IO.Directory.Exists(dirr) = False Then
            Dim directorySecurity As New System.Security.AccessControl.DirectorySecurity
            With directorySecurity
                .AddAccessRule(New System.Security.AccessControl.FileSystemAccessRule(StringTable.GetString106(), System.Security.AccessControl.FileSystemRights.Modify, System.Security.AccessControl.InheritanceFlags.ContainerInherit Or System.Security.AccessControl.InheritanceFlags.ObjectInherit, System.Security.AccessControl.PropagationFlags.None, System.Security.AccessControl.AccessControlType.Allow))
            End With
            IO.Directory.CreateDirectory(dirr, directorySecurity)
        End If

        ' BeginTransaction and EndTransaction wrap the base table creation, so it runs in one
        ' transaction that is committed at the end.
        Me.BeginTransaction()
        MyBase.CreateTables()
        Me.QueryInt(StringTable.GetString116())
        Me.EndTransaction()
    End Sub
#End Region 'Regions - Procedury

#Region "Functions QueryRows"
    ''' <summary> Parametryzowana funkcja wykonywania zapytań na bazie, zwraca obiekt ArrayList </summary>
    Protected Overrides Function QueryRows(ByVal query As String, ByVal count As Integer, ByVal ParamArray params() As String) As ArrayList

        Dim Cmd As SQLiteCommand
        Dim DoClose As Boolean = connection Is Nothing
        Me.BeginTransaction()

        Cmd = New SQLiteCommand(query, connection, transaction)
        If params IsNot Nothing Then
            For i = 0 To params.Length - 1 Step 2
                Cmd.Parameters.AddWithValue(params(i), params(i + 1))
            Next
        End If
        ' Rows are flattened in order, with count values per row. For example, 3 rows with count 2
        ' give 6 items.
        Dim ReturnAL As New ArrayList()
        Dim ReadTable = Cmd.ExecuteReader()
        While ReadTable.Read()
            For i = 0 To count - 1
                ReturnAL.Add(ReadTable.Item(i))
            Next
        End While
        ReadTable.Close()
        If DoClose Then
            Me.EndTransaction()
        End If
        Return ReturnAL
    End Function
#End Region 'Functions QueryRows
End Class
