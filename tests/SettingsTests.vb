''' <summary>
''' The settings file: the programs read and write Setting\AO2016Setting.ini through the
''' kernel32 INI calls that their modules declare.
''' </summary>
Public Class SettingsTests

    <Fact>
    Public Sub SettingWrittenByTheAdminPagesIsReadBack()
        Dim folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(folder, "Setting"))
        ' the path as the pages build it, with a Windows separator
        Dim ini = folder & "\Setting\AO2016Setting.ini"
        ArchiOfficeAdmin.TimeLockRegLic.ff_WriteSettings("APPSETTINGS", "ServerName", "127.0.0.1,14330", ini)
        ArchiOfficeAdmin.TimeLockRegLic.ff_WriteSettings("APPSETTINGS", "InitialCatalog", "AO2016", ini)
        ArchiOfficeAdmin.TimeLockRegLic.ff_WriteSettings("APPSETTINGS", "ServerName", "127.0.0.1,1433", ini)

        Assert.Equal("127.0.0.1,1433", ArchiOfficeAdmin.TimeLockRegLic.ff_GetSettings("APPSETTINGS", "ServerName", ini))
        Assert.Equal("AO2016", ArchiOfficeAdmin.TimeLockRegLic.ff_GetSettings("appsettings", "initialcatalog", ini))
        Assert.Equal("", ArchiOfficeAdmin.TimeLockRegLic.ff_GetSettings("APPSETTINGS", "UID", ini))
    End Sub

End Class
