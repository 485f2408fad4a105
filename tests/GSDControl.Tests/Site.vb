Imports System.IO
Imports Mono.Data.Sqlite
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A throw-away site made by example/make-site.sh, with the settings pointing at it. Start runs the
''' library on it as the cash desk does: New GSDGlobal, then GGSDC.Init.
''' </summary>
Friend Class Site
    Public ReadOnly Folder As String
    Public ReadOnly Root As String

    ''' <summary>
    ''' A site whose G7 data holds company SKI (the current one) and the season 2025-12-01 to
    ''' 2026-04-30, plus the given statements.
    ''' </summary>
    Public Sub New(ParamArray g7Statements() As String)
        Root = AppDomain.CurrentDomain.BaseDirectory
        While Not File.Exists(Path.Combine(Root, "example", "make-site.sh"))
            Root = Path.GetDirectoryName(Root.TrimEnd("/"c))
        End While
        Folder = Path.Combine(Path.GetTempPath(), "gsd-" & Guid.NewGuid().ToString("N"))
        Using script As Process = Process.Start(New ProcessStartInfo("bash", """" & Path.Combine(Root, "example", "make-site.sh") & """ """ & Folder & """") With {.UseShellExecute = False})
            script.WaitForExit()
            Assert.Equal(0, script.ExitCode)
        End Using
        Environment.SetEnvironmentVariable("GSD_GPATH", Path.Combine(Folder, "G"))
        Environment.SetEnvironmentVariable("GSD_G7PATH", Path.Combine(Folder, "G7"))
        Environment.SetEnvironmentVariable("GSD_SD370PATH", Path.Combine(Folder, "SD370"))
        Environment.SetEnvironmentVariable("GSD_COMPANY", "SKI")
        G7("INSERT INTO Company VALUES ('SKI', NULL)", "INSERT INTO Season VALUES ('2025-12-01', '2026-04-30')")
        G7(g7Statements)
        ' The library caches domains and their links for the whole process: every site has the same.
        Local("INSERT INTO ACSkiDomain VALUES (1, 10, 'Alpha', 7, NULL)", "INSERT INTO ACSkiDomain VALUES (2, 20, 'Beta', NULL, 1)",
              "INSERT INTO ACSkiDomain VALUES (3, 0, 'Pool', NULL, NULL)", "INSERT INTO ACSkiDomainLinks VALUES (1, 2)")
        GACSkiPool.ResetAllSkiPool()
        GSupportedChipType.Proxy.ResetProxy()
        GGSDHS2.ResetHandshakeConfig()
        GGlobal.GSDControlI = Nothing
        GGlobal.GSD370I = Nothing
        GGlobal.GSDHS2I = Nothing
        GGlobal.InitOk = False
        ' So is the loaded driver: a site starts with none, and its Init loads its own.
        GetType(GAccessControl).GetField("m_CurrentAccessControl", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).SetValue(Nothing, Nothing)
    End Sub

    ''' <summary>Starts the library on the site; the result of Init.</summary>
    Public Function Start(ByRef sd As GSDGlobal) As Boolean
        sd = New GSDGlobal
        Return sd.GGSDC.Init()
    End Function

    ''' <summary>Starts the library, which must succeed.</summary>
    Public Function Started() As GSDGlobal
        Dim sd As GSDGlobal = Nothing
        Assert.True(Start(sd), If(GGlobal.GSDControlI.Error?.Message.Message, ""))
        Return sd
    End Function

    ''' <summary>
    ''' Statements on the site's SD370 stand-ins, which make-sd370.sh makes first for the companies
    ''' with a DAZ server and database.
    ''' </summary>
    Public Sub SD370(ParamArray statements() As String)
        Using script As Process = Process.Start(New ProcessStartInfo("bash", """" & Path.Combine(Root, "example", "make-sd370.sh") & """ """ & Folder & """") With {.UseShellExecute = False})
            script.WaitForExit()
            Assert.Equal(0, script.ExitCode)
        End Using
        For Each file As String In Directory.GetFiles(Path.Combine(Folder, "SD370"), "*.db")
            Execute(file, statements)
        Next
    End Sub

    Public Sub G7(ParamArray statements() As String)
        Execute(Path.Combine(Folder, "G7", "G7.db"), statements)
    End Sub

    ''' <summary>Statements on the library's working database.</summary>
    Public Sub Local(ParamArray statements() As String)
        Execute(Path.Combine(Folder, "G", "DB", "GSDControl.MDB"), statements)
    End Sub

    ''' <summary>The first column of the first row of a query on the working database.</summary>
    Public Function LocalValue(query As String) As Object
        Return Value(Path.Combine(Folder, "G", "DB", "GSDControl.MDB"), query)
    End Function

    ''' <summary>The first column of the first row of a query on a database file.</summary>
    Public Shared Function Value(fileName As String, query As String) As Object
        Using connection As New SqliteConnection("Data Source=" & fileName & ";Version=3")
            connection.Open()
            Using command As SqliteCommand = connection.CreateCommand()
                command.CommandText = query
                Return command.ExecuteScalar()
            End Using
        End Using
    End Function

    Public Shared Sub Execute(fileName As String, statements() As String)
        Using connection As New SqliteConnection("Data Source=" & fileName & ";Version=3")
            connection.Open()
            For Each statement As String In statements
                Using command As SqliteCommand = connection.CreateCommand()
                    command.CommandText = statement
                    command.ExecuteNonQuery()
                End Using
            Next
        End Using
    End Sub
End Class

''' <summary>
''' Tests that each run on a started site of their own.
''' </summary>
Public MustInherit Class SiteTests
    Friend ReadOnly Site As Site
    Friend ReadOnly SD As GSDGlobal

    ''' <summary>A site with these G7 statements, and statements on the working database made before the start.</summary>
    Friend Sub New(g7Statements() As String, ParamArray localStatements() As String)
        Site = New Site(g7Statements)
        Site.Local(localStatements)
        SD = Site.Started()
    End Sub

    Protected ReadOnly Property LastError As String
        Get
            Return SD.GGSDC.Error.Message.Message
        End Get
    End Property
End Class
