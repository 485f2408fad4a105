' Stand-in for the maker's GData assembly: the cash desk's data (companies with their options, the
' current company, the season, the tickets). It reads the small SQLite database G7.db under G7Path,
' whose schema is stubs/G7/G7.sql; the current company is the setting GSD_COMPANY.
Imports System.IO
Imports GBasic
Imports Mono.Data.Sqlite

Namespace GData

    Public Module GDeclaration
        Public Enum ETicketPermissionType
            No_permission = 0
            Duration_of_granted_tickets = 1
            Time_of_granted_tickets = 2
            Points_of_granted_tickets = 3
        End Enum
    End Module

    ''' <summary>
    ''' Holder of the one GD object of the process.
    ''' </summary>
    Public Class GDGlobal
        Friend Shared ReadOnly TheGD As New GGData

        Public ReadOnly Property GD As GGData
            Get
                Return TheGD
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Queries on G7.db; values are passed as parameters @p0, @p1, ….
    ''' </summary>
    Friend Module G7Database
        Public Const CompanyVariable As String = "GSD_COMPANY"

        Friend Function FileName() As String
            Return GBGlobal.TheGB.ConcatDirectoryFile(GBGlobal.TheGB.G7Path, "G7.db")
        End Function

        Friend Function Query(ByVal Sql As String, ByVal ParamArray Values() As Object) As List(Of Object())
            Dim rows As New List(Of Object())
            Using connection As New SqliteConnection("Data Source=" & FileName() & ";Version=3")
                connection.Open()
                Using command As SqliteCommand = connection.CreateCommand()
                    command.CommandText = Sql
                    For i As Integer = 0 To Values.Length - 1
                        command.Parameters.AddWithValue("@p" & i, Values(i))
                    Next
                    Using reader As SqliteDataReader = command.ExecuteReader()
                        While reader.Read()
                            Dim row(reader.FieldCount - 1) As Object
                            reader.GetValues(row)
                            rows.Add(row)
                        End While
                    End Using
                End Using
            End Using
            Return rows
        End Function

        Friend Function Text(ByVal Value As Object) As String
            Return If(IsDBNull(Value), "", CStr(Value))
        End Function
    End Module

    ''' <summary>
    ''' The season: its first and last day.
    ''' </summary>
    Public Class GDConfig
        Public ReadOnly StartDate As New GBDate
        Public ReadOnly EndDate As New GBDate
    End Class

    Public Class GGData
        Private ReadOnly MyCompanyCode As New GBString
        Private ReadOnly MyConfig As New GDConfig
        Private Companies As List(Of Object())
        Private NextCompany As Integer

        Public ReadOnly Property CompanyCode As GBString
            Get
                Return MyCompanyCode
            End Get
        End Property

        Public ReadOnly Property GDConfig As GDConfig
            Get
                Return MyConfig
            End Get
        End Property

        ''' <summary>
        ''' Opens the data of G7Path (GB.Init first) and loads the current company and the season.
        ''' </summary>
        Public Function Init() As Boolean
            If Not File.Exists(FileName()) Then Return False
            MyCompanyCode.Value = If(Environment.GetEnvironmentVariable(CompanyVariable), "")
            Dim season As List(Of Object()) = Query("SELECT StartDate, EndDate FROM Season")
            If season.Count <> 1 Then Return False
            MyConfig.StartDate.Value = CDate(season(0)(0))
            MyConfig.EndDate.Value = CDate(season(0)(1))
            Return GDataProxy.GetCompany(MyCompanyCode) IsNot Nothing
        End Function

        ''' <summary>
        ''' Starts a walk over every company and fills Company with the first.
        ''' </summary>
        Public Function FindFirstCompany(ByRef Company As GCompany) As Boolean
            Companies = Query("SELECT Code FROM Company ORDER BY Code")
            NextCompany = 0
            Return FindNextCompany(Company)
        End Function

        Public Function FindNextCompany(ByRef Company As GCompany) As Boolean
            If Companies Is Nothing OrElse NextCompany >= Companies.Count Then Return False
            NextCompany += 1
            Return Company.Load(CStr(Companies(NextCompany - 1)(0)))
        End Function

        ''' <summary>
        ''' The ticket of a company with this product code and usage.
        ''' </summary>
        Public Function FindTicketWithoutKey(ByVal CompanyCode As GBString, ByVal TicketCode As GBString, ByVal Usage As Short, ByRef Ticket As GTicket) As Boolean
            Ticket = GDataProxy.GetTicket(CompanyCode, TicketCode, Usage)
            Return Ticket IsNot Nothing
        End Function

        ''' <summary>
        ''' Whether a ticket is sold for this product type, customer type, unit and usage; CompanyCode
        ''' and Code get its key.
        ''' </summary>
        Public Function IsExistTicket(ByVal ProductTypeCompanyCode As String, ByVal ProductTypeCode As String, ByVal CustomerTypeCompanyCode As String,
                                      ByVal CustomerTypeCode As String, ByVal UnitCompanyCode As String, ByVal UnitCode As String, ByVal Usage As Short,
                                      ByRef CompanyCode As String, ByRef Code As String) As Boolean
            Dim rows As List(Of Object()) = Query("SELECT CompanyCode, Code FROM Ticket WHERE ProductType_CompanyCode=@p0 AND ProductType_Code=@p1" &
                " AND CustomerType_CompanyCode=@p2 AND CustomerType_Code=@p3 AND Unit_CompanyCode=@p4 AND Unit_Code=@p5 AND Usage=@p6 ORDER BY CompanyCode, Code",
                ProductTypeCompanyCode, ProductTypeCode, CustomerTypeCompanyCode, CustomerTypeCode, UnitCompanyCode, UnitCode, Usage)
            If rows.Count = 0 Then Return False
            CompanyCode = CStr(rows(0)(0))
            Code = CStr(rows(0)(1))
            Return True
        End Function
    End Class

    Public Class GDataProxy
        ''' <summary>The company, or Nothing when it is unknown.</summary>
        Public Shared Function GetCompany(ByVal CompanyCode As GBString) As GCompany
            Dim company As New GCompany
            If company.Load(CompanyCode.Value) Then Return company
            Return Nothing
        End Function

        ''' <summary>The ticket of this product code and usage, or Nothing.</summary>
        Public Shared Function GetTicket(ByVal CompanyCode As GBString, ByVal TicketCode As GBString, ByVal Usage As Short) As GTicket
            Dim rows As List(Of Object()) = Query("SELECT CompanyCode, Code, CustomerType_Code, CustomerType_CompanyCode, Unit_Code, Unit_CompanyCode," &
                " ProductType_Code, ProductType_CompanyCode FROM Ticket WHERE CompanyCode=@p0 AND Code=@p1 AND Usage=@p2",
                CompanyCode.Value, TicketCode.Value, Usage)
            If rows.Count = 0 Then Return Nothing
            Dim row() As Object = rows(0)
            Dim ticket As New GTicket
            ticket.CompanyCode.Value = Text(row(0))
            ticket.Code.Value = Text(row(1))
            ticket.CustomerType_Code.Value = Text(row(2))
            ticket.CustomerType_CompanyCode.Value = Text(row(3))
            ticket.Unit_Code.Value = Text(row(4))
            ticket.Unit_CompanyCode.Value = Text(row(5))
            ticket.ProductType_Code.Value = Text(row(6))
            ticket.ProductType_CompanyCode.Value = Text(row(7))
            Return ticket
        End Function
    End Class

    ''' <summary>
    ''' A company of the site with the options it is allowed.
    ''' </summary>
    Public Class GCompany
        Private Code As String = ""
        Private ConfigCode As String = ""
        Private ReadOnly Options As New List(Of String)

        Friend Function Load(ByVal CompanyCode As String) As Boolean
            Dim rows As List(Of Object()) = Query("SELECT Code, ConfigCode FROM Company WHERE Code=@p0", CompanyCode)
            If rows.Count = 0 Then Return False
            Code = CStr(rows(0)(0))
            ConfigCode = Text(rows(0)(1))
            Options.Clear()
            For Each row As Object() In Query("SELECT OptionCode FROM CompanyOption WHERE CompanyCode=@p0", Code)
                Options.Add(CStr(row(0)))
            Next
            Return True
        End Function

        Public Function Allow(ByVal OptionCode As String) As Boolean
            Return Options.Contains(OptionCode)
        End Function

        Public Shared Function GetCompanyByCode(ByVal CompanyCode As String) As GCompany
            Return GDataProxy.GetCompany(New GBString(CompanyCode))
        End Function

        ''' <summary>
        ''' The comparison with the company's code, operator included (" ='X' "). With
        ''' UseConfigCode the code of the configuration the company shares is compared instead,
        ''' when it has one.
        ''' </summary>
        Public Function ConfigCodeToSQLEgal(ByVal UseConfigCode As Boolean) As String
            Return GBString.VBtoSQLEgal(If(UseConfigCode AndAlso ConfigCode <> "", ConfigCode, Code))
        End Function
    End Class

    ''' <summary>
    ''' A ticket (product) of the cash desk.
    ''' </summary>
    Public Class GTicket
        Public ReadOnly Code As New GBString
        Public ReadOnly CompanyCode As New GBString
        Public ReadOnly CustomerType_Code As New GBString
        Public ReadOnly CustomerType_CompanyCode As New GBString
        Public ReadOnly Unit_Code As New GBString
        Public ReadOnly Unit_CompanyCode As New GBString
        Public ReadOnly ProductType_Code As New GBString
        Public ReadOnly ProductType_CompanyCode As New GBString
    End Class

    Public Class GPriceGroup
    End Class

    Public Class GContractCustomer
    End Class

End Namespace
