''' <summary>
''' The repository's tables and the queries that a database behind them must run.
''' </summary>
Public MustInherit Class AssemblyRepository

    ''' <summary>The version of the tables that CreateTables makes.</summary>
    Private Const SchemaVersion As Integer = 1

    Public Sub New()
    End Sub

    Public MustOverride Sub BeginTransaction()
    Public MustOverride Sub EndTransaction()
    Protected MustOverride Sub Execute(ByVal query As String, ByVal ParamArray params() As String)
    Protected MustOverride Function ExecuteNonQuery(ByVal query As String, ByVal ParamArray params() As String) As Integer
    Protected MustOverride Function QueryInt(ByVal query As String, ByVal ParamArray params() As String) As Integer
    Protected MustOverride Function QueryString(ByVal query As String, ByVal ParamArray params() As String) As String
    Protected MustOverride Function QueryIntList(ByVal query As String, ByVal ParamArray params() As String) As List(Of Integer)
    Protected MustOverride Function QueryRows(ByVal query As String, ByVal count As Integer, ByVal ParamArray params() As String) As ArrayList

    ''' <summary>
    ''' Creates the repository's tables and stores their version.
    ''' </summary>
    Public Overridable Sub CreateTables()
        Execute("CREATE TABLE Assemblies (Id INT UNSIGNED PRIMARY KEY AUTO_INCREMENT, Name TEXT NOT NULL, Version TEXT)")
        Execute("CREATE TABLE SchemaInfo (Version INT UNSIGNED NOT NULL)")
        Execute("INSERT IGNORE INTO SchemaInfo (Version) VALUES (@version)", "@version", SchemaVersion.ToString())
    End Sub
End Class
