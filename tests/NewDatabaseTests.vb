''' <summary>
''' 006's AONewDB as 005 and 004 drive it: a new database on the SQL Server stand-in, its tables
''' from the create-tables script, then the master file, which goes through OLE DB.
''' </summary>
Public Class NewDatabaseTests

    Public Shared ReadOnly ScriptFolder As String = Path.Combine(Stack.Root, "005_ArchiOfficeAdmin", "src", "Database_SQLScripts")

    ''' <summary>The tables the script makes outside conversion mode (event_temp's batch is skipped).</summary>
    Public Shared Function ScriptTables() As Integer
        Return File.ReadAllText(Path.Combine(ScriptFolder, "AO2016_CreateTables.sql")).Split({"GO"}, StringSplitOptions.RemoveEmptyEntries) _
            .Count(Function(b) b.Contains("CREATE TABLE") AndAlso Not b.Contains("event_temp"))
    End Function

    Public Shared Sub DropDatabase(name As String)
        SqlConnection.ClearAllPools()
        Stack.Scalar("DROP DATABASE [" & name & "]", "master")
    End Sub

    <Fact>
    Public Sub CreateDatabaseMakesTheTablesAndStopsAtTheMasterFile()
        Dim name = "aotest_" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim db As New _MLibCommon.AONewDB With {
            .gs_ServerName = Stack.TdsServer, .gs_UserName = "sa", .gs_Password = "sa", .gs_DatabaseName = name,
            .gb_WindowsAuthentication = False,
            .gs_ScriptPath = Path.Combine(ScriptFolder, "AO2016_CreateTables.sql"),
            .gs_MasterDBPath = Path.Combine(ScriptFolder, "MasterDB.cdb")}
        Dim err = ""
        Try
            Assert.False(db.gf_CreateDatabase(err))

            Assert.Contains("OleDb", err)
            Assert.Equal(ScriptTables(), CInt(Stack.Scalar("SELECT COUNT(*) FROM sys.tables", name)))
            Assert.Equal(0, CInt(Stack.Scalar("SELECT COUNT(*) FROM ol_client", name)))
        Finally
            DropDatabase(name)
        End Try
    End Sub

    <Fact>
    Public Sub CreateDatabaseReportsTheServersRefusalAndAMissingScript()
        Dim name = "aotest_" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim db As New _MLibCommon.AONewDB With {
            .gs_ServerName = Stack.TdsServer, .gs_UserName = "sa", .gs_Password = "sa", .gs_DatabaseName = "AO2016",
            .gb_WindowsAuthentication = False,
            .gs_ScriptPath = Path.Combine(ScriptFolder, "AO2016_CreateTables.sql")}
        Dim err = ""
        ' a database of that name is there already: CREATE DATABASE fails and nothing else runs
        Assert.False(db.gf_CreateDatabase(err))
        Assert.NotEqual("", err)

        db.gs_DatabaseName = name
        db.gs_ScriptPath = Path.Combine(ScriptFolder, "missing.sql")
        err = ""
        Try
            Assert.False(db.gf_CreateDatabase(err))
            Assert.Contains("missing.sql", err)
            Assert.Equal(0, CInt(Stack.Scalar("SELECT COUNT(*) FROM sys.tables", name)))
        Finally
            DropDatabase(name)
        End Try
    End Sub

End Class
