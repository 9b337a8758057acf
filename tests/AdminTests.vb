Imports System.Net

''' <summary>
''' 005's frmNewdatabase through HTTP, as the admin link opens it (?Mode=...&amp;DataProviderType=SQL):
''' open an existing database, make a new one, the checks before either; and frmOtherSettings as 001's
''' billing defaults open it.
''' </summary>
Public Class AdminTests

    Private Shared ReadOnly SettingFile As String = Path.Combine(Stack.Root, "005_ArchiOfficeAdmin", "src", "Setting", "AO2016Setting.ini")

    ''' <summary>Opens the page in the mode and posts its form with the database and company name filled.</summary>
    Private Shared Function Submit(mode As String, database As String, Optional company As String = "", Optional password As String = "sa", Optional login As String = "sa") As WebUser
        Dim user As New WebUser()
        user.Get("/Admin/frmNewdatabase.aspx?Mode=" & mode & "&DataProviderType=SQL")
        Dim fields As New Dictionary(Of String, String) From {
            {"txtDatabaseName", database}, {"txtSQLServerName", Stack.TdsServer},
            {"txtSQLUserID", login}, {"txtSQLPassword", password}, {"chkAuthenticationMode", "0"}}
        If mode = "NEW" Then fields.Add("txtCompanyName", company)
        user.Post(fields, "cmdOK")
        Return user
    End Function

    <Fact>
    Public Sub OpenOfThisVersionGoesOnToFolderSettings()
        Dim kept = File.ReadAllText(SettingFile)
        Try
            Dim user = Submit("OPEN", "AO2016")

            Assert.EndsWith("frmOtherSettings.aspx?requestfrom=frmnewdatabase&mode=open", user.Url.PathAndQuery)
            Assert.Matches("value=""[^""]*Templates2016[^""]*"" name=""txtTemplateLocation""", user.Html)
            Assert.Contains("AO2016", ArchiOfficeAdmin.TimeLockRegLic.ff_GetSettings("APPSETTINGS", "InitialCatalog", SettingFile))
        Finally
            File.WriteAllText(SettingFile, kept)
        End Try
    End Sub

    <Fact>
    Public Sub OpenWithAWrongPasswordIsRefused()
        Dim kept = File.ReadAllText(SettingFile)
        Try
            Dim user = Submit("OPEN", "AO2016", password:="WRONG")

            Assert.Contains("frmNewdatabase.aspx", user.Url.PathAndQuery)
            Assert.Contains("Login failed for user 'sa'.", user.Html)
            Assert.Equal(kept, File.ReadAllText(SettingFile))
        Finally
            File.WriteAllText(SettingFile, kept)
        End Try
    End Sub

    ''' <summary>The login AONewDB makes with each new database (CREATE LOGIN [AOEOSQL], the default the Open page names) opens it; a wrong password is refused.</summary>
    <Fact>
    Public Sub OpenWithTheLoginANewDatabaseMadeGoesOnUnlessThePasswordIsWrong()
        Dim kept = File.ReadAllText(SettingFile)
        Try
            Assert.Contains("Login failed for user 'AOEOSQL'.", Submit("OPEN", "AO2016", "", "wrong", "AOEOSQL").Html)
            Assert.EndsWith("frmOtherSettings.aspx?requestfrom=frmnewdatabase&mode=open", Submit("OPEN", "AO2016", "", "admin", "AOEOSQL").Url.PathAndQuery)
        Finally
            File.WriteAllText(SettingFile, kept)
        End Try
    End Sub

    <Fact>
    Public Sub NewMakesTheTablesAndShowsTheMasterFileError()
        Dim name = "aotest_" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim kept = File.ReadAllText(SettingFile)
        Try
            Dim user = Submit("NEW", name, "Test Office")

            Assert.Contains("An error occurred while creating a new data base", user.Html)
            Assert.Contains("OleDb", user.Html)
            Assert.Equal(NewDatabaseTests.ScriptTables(), CInt(Stack.Scalar("SELECT COUNT(*) FROM sys.tables", name)))
            Assert.Equal(kept, File.ReadAllText(SettingFile))
        Finally
            File.WriteAllText(SettingFile, kept)
            NewDatabaseTests.DropDatabase(name)
        End Try
    End Sub

    <Fact>
    Public Sub OpenOfAnotherVersionIsRefused()
        Dim name = "aotest_" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim kept = File.ReadAllText(SettingFile)
        Stack.Scalar("CREATE DATABASE [" & name & "]", "master")
        Try
            Stack.Scalar("CREATE TABLE ol_client (id nvarchar(50), major_version nvarchar(10))", name)
            Using cn As New SqlConnection(Stack.ConnectionString(name))
                cn.Open()
                Dim cmd As New SqlCommand("INSERT INTO ol_client (id, major_version) VALUES (@id, @version)", cn)
                cmd.Parameters.AddWithValue("@id", Guid.NewGuid().ToString())
                cmd.Parameters.AddWithValue("@version", "2015")
                cmd.ExecuteNonQuery()
            End Using

            Dim user = Submit("OPEN", name)

            Assert.Contains("frmNewdatabase.aspx", user.Url.PathAndQuery)
            Assert.Contains("needs to be updated to the current version", user.Html)
            Assert.Equal(kept, File.ReadAllText(SettingFile))
        Finally
            File.WriteAllText(SettingFile, kept)
            NewDatabaseTests.DropDatabase(name)
        End Try
    End Sub

    <Fact>
    Public Sub TheInvoicePathButtonOfBillingDefaultsOpensTheFolderSettings()
        Dim before = Exec("SELECT invoices_path_pc FROM invoice_defaults WHERE ol_client_id = 1")
        Dim path = "\\office\invoices " & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim user As New WebUser()
        user.LogIn()
        user.Get("/Preference/Preference.aspx")
        user.Get("/Preference/BillingDefaults.aspx")
        Dim link = WebUtility.HtmlDecode(Regex.Match(user.Html, "OpenCustomizedPage\(&#39;([^']*?)&#39;,&#39;frmOtherSettings").Groups(1).Value)
        ' the admin pages keep a session of their own: here one that has not met them yet
        Dim settings As New WebUser()
        settings.Get(New Uri(link).PathAndQuery)
        Try
            settings.Post(New Dictionary(Of String, String) From {{"txtLegacyInvoicesLoc", path}}, "cmdSave")

            Assert.Equal(path, Exec("SELECT invoices_path_pc FROM invoice_defaults WHERE ol_client_id = 1"))
        Finally
            Exec("UPDATE invoice_defaults SET invoices_path_pc = @p0 WHERE ol_client_id = 1", before)
        End Try
    End Sub

    <Fact>
    Public Sub FolderSettingsKeepAContactsFolderWhoseNameEndsInStorage()
        Dim kept = File.ReadAllText(SettingFile)
        Dim before = {Exec("SELECT doc_storage_path_win FROM preferences"), Exec("SELECT doc_link_path_win FROM preferences"), Exec("SELECT invoices_path_pc FROM invoice_defaults WHERE ol_client_id = 1")}
        Dim name = Guid.NewGuid().ToString("N")
        Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), name, "FileStorage"))
        ' UNC-style folders: here \\tmp\x names //tmp/x, the same folder as /tmp/x
        Dim folder = "\\" & Path.GetTempPath().Trim("/"c).Replace("/", "\") & "\" & name
        Try
            Submit("OPEN", "AO2016").Post(Fields("txtTemplateLocation", folder, "txtProjContactLocation", folder & "\FileStorage"), "cmdSave")

            Assert.Equal(folder & "\FileStorage", Exec("SELECT doc_link_path_win FROM preferences"))
        Finally
            File.WriteAllText(SettingFile, kept)
            Exec("UPDATE preferences SET doc_storage_path_win = @p0, doc_link_path_win = @p1", before(0), before(1))
            Exec("UPDATE invoice_defaults SET invoices_path_pc = @p0 WHERE ol_client_id = 1", before(2))
            Directory.Delete(Path.Combine(Path.GetTempPath(), name), True)
        End Try
    End Sub

    <Fact>
    Public Sub NewWithoutACompanyNameAsksForIt()
        Dim name = "aotest_" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim user = Submit("NEW", name)

        Assert.Contains("Company Name is required to create the data file.", user.Html)
        Assert.Throws(Of SqlException)(Function() Stack.Scalar("SELECT 1", name))
    End Sub

End Class
