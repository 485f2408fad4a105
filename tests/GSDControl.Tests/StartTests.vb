Imports System.IO
Imports Xunit

''' <summary>
''' The start (GSDGlobal, GGSDC.Init), the common config and the jobs on the whole database.
''' </summary>
Public Class StartTests

    ''' <summary>
    ''' Init is expected to write DSN.ini pointing at GSDControl.MDB and to fill GGSDC from the
    ''' ACSkiCompany row inserted before the start, with both control flags left False.
    ''' </summary>
    <Fact>
    Public Sub InitOpensTheDatabaseAndLoadsTheCurrentCompany()
        Dim site As New Site()
        site.Local("INSERT INTO ACSkiCompany (SDCompanyCode, GCompanyCode, MoreInfoPhotoControl_Code, WebServerName) VALUES (10, 'SKI', 'PHOTO', 'web.example')")
        Dim sd As GSDGlobal = site.Started()
        Assert.Contains("GSDControl.MDB", File.ReadAllText(Path.Combine(site.Folder, "G", "DSN.ini")))
        Assert.Equal("web.example", sd.GGSDC.WebServerName)
        Assert.Equal("PHOTO", sd.GGSDC.MoreInfoPhotoControl)
        Assert.False(sd.GGSDC.bSDControl)
        Assert.False(sd.GGSDC.bHS2Control)
        ' A second call returns at once, even with the database gone.
        sd.GGSDC.DisconnectDB()
        Assert.True(sd.GGSDC.Init())
    End Sub

    ''' <summary>
    ''' A failed Init leaves GGSDC reusable: once the missing row exists, a later Init on the same
    ''' object succeeds.
    ''' </summary>
    <Fact>
    Public Sub InitFailsWithoutConfigRowAndRetries()
        Dim site As New Site()
        site.Local("DELETE FROM Config")
        Dim sd As GSDGlobal = Nothing
        ' Start hands sd back ByRef even when it fails, which is why sd.GGSDC can be read on the
        ' next line.
        Assert.False(site.Start(sd))
        ' The message is read from Error.Message.Message, one level below Error.Message.
        Assert.Equal("Table Config not found in GSDControl", sd.GGSDC.Error.Message.Message)
        ' DEFAULT VALUES is enough here: Init only needs a Config row to exist, with every column
        ' at its default.
        site.Local("INSERT INTO Config DEFAULT VALUES")
        Assert.True(sd.GGSDC.Init())
    End Sub

    <Fact>
    Public Sub InitFailsWithoutTheSiteFolders()
        Dim site As New Site()
        ' Environment variables belong to the whole process, so this path is seen by any code
        ' running in the same test host, not just this test.
        Environment.SetEnvironmentVariable("GSD_G7PATH", Path.Combine(site.Folder, "missing"))
        Dim sd As GSDGlobal = Nothing
        Assert.False(site.Start(sd))
    End Sub

    <Fact>
    Public Sub SaveConfigWritesTheConfigRowAndTheIni()
        Dim site As New Site()
        Dim sd As GSDGlobal = site.Started()
        With sd.GGSDC.CommonConfig
            .UseBarCode = True
            .RegionId = 5
            .BlockingDAZ = 3
            .SecureMode = GDeclaration.SecureModeEnum.ShowWarning
            .HandshakeFlags = GDeclaration.HandshakeFlagEnum.GenericCdf
            .OccSeasonAuto = False
            .OccSeasonUnique = 9
        End With
        ' QRCodePF4 is Shared on GCConfig rather than part of CommonConfig; SaveConfig writes it
        ' to GSDControl.ini as 1, and it is set back to False right after so later tests start
        ' from False.
        GCConfig.QRCodePF4 = True
        Assert.True(sd.GGSDC.SaveConfig())
        GCConfig.QRCodePF4 = False

        ' A fresh GCConfig read with Find shows the values reached the Config row, not just the
        ' cached CommonConfig.
        Dim loaded As New GCConfig
        Assert.True(loaded.Find())
        Assert.True(loaded.UseBarCode)
        Assert.Equal(5, loaded.RegionId)
        Assert.Equal(3, loaded.BlockingDAZ)
        Assert.Equal(GDeclaration.SecureModeEnum.ShowWarning, loaded.SecureMode)
        Assert.Equal(GDeclaration.HandshakeFlagEnum.GenericCdf, loaded.HandshakeFlags)
        ' OccSeasonAuto is False, so GetSeasonUniqueNumber returns the stored OccSeasonUnique, 9.
        Assert.Equal(9, loaded.GetSeasonUniqueNumber())
        Assert.Contains("QRCodePF4=1", File.ReadAllText(Path.Combine(site.Folder, "G", "ini", "GSDControl.ini")))
    End Sub

    <Fact>
    Public Sub SqlPasswordIsStoredCiphered()
        Dim site As New Site()
        Dim sd As GSDGlobal = site.Started()
        Dim config As GCConfig = sd.GGSDC.CommonConfig
        config.SqlPassword = "s3cret"
        Assert.True(config.Update())
        ' The column holds a ciphered form, never the clear text; Find turns it back into the
        ' clear password.
        Dim stored As String = CStr(site.LocalValue("SELECT SqlPassword FROM Config"))
        Assert.NotEqual("s3cret", stored)
        Dim loaded As New GCConfig
        Assert.True(loaded.Find())
        Assert.Equal("s3cret", loaded.SqlPassword)

        ' Writing this value stores NULL in the column instead of a ciphered string.
        config.SqlPassword = "<default-sql-password>"
        Assert.True(config.Update())
        Assert.IsType(Of DBNull)(site.LocalValue("SELECT SqlPassword FROM Config"))
    End Sub

    <Fact>
    Public Sub SeasonUniqueNumberFollowsTheSeasonStart()
        Dim site As New Site()
        Dim sd As GSDGlobal = site.Started()
        ' With OccSeasonAuto True the number comes from the season start rather than
        ' OccSeasonUnique; the seeded season gives 14.
        sd.GGSDC.CommonConfig.OccSeasonAuto = True
        Assert.Equal(14, sd.GGSDC.CommonConfig.GetSeasonUniqueNumber())
        site.G7("UPDATE Season SET StartDate = '2040-12-01'")
        ' GD.Init reloads the global data so GetDefaultSeasonUniqueNumber sees the moved season
        ' start and yields 9.
        Assert.True(UpgradeSupport.GDataGDGlobal_definst.GD.Init())
        Assert.Equal(9, GCConfig.GetDefaultSeasonUniqueNumber())
    End Sub

    <Fact>
    Public Sub DeleteAllDatabaseRestoresTheModelAndReconnects()
        Dim site As New Site()
        Dim sd As GSDGlobal = site.Started()
        Dim company As New GACSkiCompany With {.SDCompanyCode = 10}
        company.GCompanyCode.Value = "SKI"
        Assert.True(company.AddNew(True))
        ' After DeleteAllDatabase the company row is gone, yet the same object can be added again,
        ' which shows the model was restored and the connection reopened.
        Assert.True(sd.GGSDC.DeleteAllDatabase())
        Assert.False(New GACSkiCompany().Find(New GBasic.GBString("SKI")))
        Assert.True(company.AddNew(True))
    End Sub

    <Fact>
    Public Sub DisconnectAndReconnectAll()
        Dim site As New Site()
        Dim sd As GSDGlobal = site.Started()
        sd.GGSDC.DisconnectDBAll()
        ' DisconnectDBAll clears the shared GGlobal.MDB handle; ConnectDBAll must reopen it before
        ' any Find can run.
        Assert.Null(GGlobal.MDB)
        Assert.True(sd.GGSDC.ConnectDBAll())
        Assert.True(New GCConfig().Find())
    End Sub

End Class
