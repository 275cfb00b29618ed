Imports System.Data.SQLite

Public Class SqliteDatabaseTests

    Private Shared Function Query(ByVal file As String, ByVal sql As String) As Object
        ' Each query opens its own connection straight to the named file, without SqliteDatabase's
        ' path handling, so the test sees exactly what that file holds.
        Using connection As New SQLiteConnection("Data Source=" & file), command As New SQLiteCommand(sql, connection)
            connection.Open()
            Return command.ExecuteScalar()
        End Using
    End Function

    <Fact>
    Public Sub ANewPathGetsTheTablesAndTheVersionAndAReopenedFileKeepsWhatItHeldAndWhatFollowsAFailure()
        ' The GUID-named folder does not exist yet, so the constructor must create both the folder
        ' and the file.
        Dim folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
        Dim file As String = Path.Combine(folder, "repository.db")
        Try
            Dim unused As New SqliteDatabase(file)
            ' 1 is the version that CreateTables stores. SQLite returns integers as Int64, hence
            ' 1L.
            Assert.Equal(1L, Query(file, "SELECT Version FROM SchemaInfo"))
            ' SQLite makes sqlite_sequence only for a table declared INTEGER PRIMARY KEY
            ' AUTOINCREMENT. A count of 3 therefore shows that both the INT UNSIGNED and the
            ' AUTO_INCREMENT rewrites were applied.
            Assert.Equal(3L, Query(file, "SELECT COUNT(*) FROM sqlite_master WHERE name IN ('Assemblies', 'SchemaInfo', 'sqlite_sequence')"))
            Query(file, "INSERT INTO Assemblies (Name) VALUES ('kept')")
            ' Reopening an existing file must neither recreate the tables nor add a second
            ' SchemaInfo row.
            unused = New SqliteDatabase(file)
            Assert.Equal("kept", Query(file, "SELECT Name FROM Assemblies"))
            Assert.Equal(1L, Query(file, "SELECT COUNT(*) FROM SchemaInfo"))
            Dim execute As Reflection.MethodInfo = GetType(SqliteDatabase).GetMethod("Execute", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            ' Execute is Protected, so it is reached by reflection, which wraps the NOT NULL
            ' failure on Name in a TargetInvocationException.
            Assert.Throws(Of Reflection.TargetInvocationException)(Function() execute.Invoke(unused, {"INSERT INTO Assemblies (Name) VALUES (NULL)", New String() {}}))
            ' Params alternate between name and value, as in CreateTables. This insert, run
            ' straight after the failure, must still succeed.
            execute.Invoke(unused, {"INSERT INTO Assemblies (Name) VALUES (@name)", New String() {"@name", "after a failure"}})
            ' The two rows are 'kept' and the new one. The failed insert added nothing.
            Assert.Equal(2L, Query(file, "SELECT COUNT(*) FROM Assemblies"))
        Finally
            Directory.Delete(folder, True)
        End Try
    End Sub

    <Fact>
    Public Sub AFileInTheSharedFolderIsOpenedFromItsCopyWhichIsNeverOverwritten()
        ' The original sits in the company folder's Shared subfolder, and its copy is expected
        ' under the same name in Local.
        Dim company As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), StringTable.GetString0())
        Dim name As String = Guid.NewGuid().ToString() & ".db"
        Dim original As String = Path.Combine(company, StringTable.GetString1(), name)
        Dim copy As String = Path.Combine(company, StringTable.GetString105(), name)
        Dim made As String = Path.GetTempFileName()
        ' GetTempFileName creates an empty file, so it is deleted to let the constructor build a
        ' new database there.
        File.Delete(made)
        Dim unused As New SqliteDatabase(made)
        Query(made, "INSERT INTO Assemblies (Name) VALUES ('original')")
        Directory.CreateDirectory(Path.GetDirectoryName(original))
        File.Move(made, original)
        Dim originalBytes As Byte() = File.ReadAllBytes(original)
        Try
            ' Opening the Shared path must copy the file to Local and use the copy.
            unused = New SqliteDatabase(original)
            Assert.Equal("original", Query(copy, "SELECT Name FROM Assemblies"))
            Query(copy, "UPDATE Assemblies SET Name = 'copy'")
            ' The copy is changed, and then the Shared path is opened again with a transaction
            ' begun and ended. The copy must keep its change and not be overwritten by the
            ' original.
            unused = New SqliteDatabase(original)
            unused.BeginTransaction()
            unused.EndTransaction()
            Assert.Equal("copy", Query(copy, "SELECT Name FROM Assemblies"))
            ' Identical bytes show nothing was ever written to the Shared file.
            Assert.Equal(originalBytes, File.ReadAllBytes(original))
        Finally
            File.Delete(original)
            File.Delete(copy)
        End Try
    End Sub
End Class
