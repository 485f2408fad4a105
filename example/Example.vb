Imports System.IO
Imports GSDControl

''' <summary>
''' Makes a site (make-site.sh with site.sql and site.sd370.sql) in the folder given, or a temporary
''' one, starts the library on it as the cash desk does and runs a few jobs: it stores a customer type,
''' a validity, a ticket and their links, decodes the keycard codes of that ticket, finds its control
''' data, checks two serial numbers and lists the cash desks of the SD370 central database.
''' </summary>
Module Example

    Function Main(args() As String) As Integer
        Dim here As String = AppDomain.CurrentDomain.BaseDirectory
        While Not File.Exists(Path.Combine(here, "make-site.sh"))
            here = Path.GetDirectoryName(here.TrimEnd("/"c))
        End While
        Dim site As String = If(args.Length > 0, Path.GetFullPath(args(0)), Path.Combine(Path.GetTempPath(), "gsd-example-" & Guid.NewGuid().ToString("N")))
        Using script As Process = Process.Start(New ProcessStartInfo("bash", String.Format("""{0}"" ""{1}"" ""{2}"" ""{3}""",
            Path.Combine(here, "make-site.sh"), site, Path.Combine(here, "site.sql"), Path.Combine(here, "site.sd370.sql"))) With {.UseShellExecute = False})
            script.WaitForExit()
            If script.ExitCode <> 0 Then Return 1
        End Using
        Environment.SetEnvironmentVariable("GSD_GPATH", Path.Combine(site, "G"))
        Environment.SetEnvironmentVariable("GSD_G7PATH", Path.Combine(site, "G7"))
        Environment.SetEnvironmentVariable("GSD_SD370PATH", Path.Combine(site, "SD370"))
        Environment.SetEnvironmentVariable("GSD_COMPANY", "SKI")
        Console.WriteLine("Site: " & site)

        Dim sd As New GSDGlobal
        If Not sd.GGSDC.Init() Then
            Console.WriteLine("Init failed: " & sd.GGSDC.Error.Message.Message)
            Return 1
        End If
        Console.WriteLine("Init: OK, driver " & GSDControl.GAccessControl.CurrentAccessControlType.ToString() & ", web server " & sd.GGSDC.WebServerName)

        ' An adult (right code 12) one-day (left code 30) pass of domain 1, sold as the cash desk's ticket SKI1.
        Dim adult As New GACSkiCustomerType With {.SDInternalRef = 101, .SDDomainCode = 1, .SDRightCode = 12}
        adult.SDCode.Value = "AD"
        adult.SDLabel.Value = "Adult"
        Dim oneDay As New GACSkiValidity With {.SDInternalRef = 201, .SDDomainCode = 1, .SDLeftCode = 30}
        oneDay.SDCode.Value = "1D"
        oneDay.SDLabel.Value = "One day"
        Dim pass As New GACSkiTicket With {.SDInternalRef = 301, .ACSkiCustomerType_SDInternalRef = 101, .ACSkiValidity_SDInternalRef = 201, .SDEmiterDomain = 1}
        Dim adultLink As New GACSkiCustomerTypeLink With {.ACSkiCustomerType_SDInternalRef = 101}
        adultLink.GCustomerType_Code.Value = "ADULT"
        adultLink.GCustomerType_CompanyCode.Value = "SKI"
        adultLink.GProductType_Code.Value = "SKIPASS"
        adultLink.GProductType_CompanyCode.Value = "SKI"
        Dim dayLink As New GACSkiValidityLink With {.ACSkiValidity_SDInternalRef = 201, .GUsage = 1}
        dayLink.GUnit_Code.Value = "DAY"
        dayLink.GUnit_CompanyCode.Value = "SKI"
        Dim stored As Boolean = adult.AddNew(True) And oneDay.AddNew(True) And pass.AddNew(True) And adultLink.AddNew(True) And dayLink.AddNew(True)
        Console.WriteLine("Master data stored: " & stored)

        Dim ticketCode As String = "", ticketLabel As String = "", companyLabel As String = "", domainLabel As String = ""
        If sd.GGSDC.DecodeTicket(10, 30, 12, ticketCode, ticketLabel, companyLabel, domainLabel) Then
            Console.WriteLine("Keycard codes 10/30/12: ticket " & ticketCode & ", " & ticketLabel & ", company " & companyLabel & ", domain " & domainLabel)
        Else
            Console.WriteLine("Keycard codes 10/30/12: not decoded")
        End If

        ' Ski370 control is on for this site: its company allows SCDCompany.
        Dim answer As GFindControlDataSki370Answer = Nothing
        If sd.GGSDC.FindControlDataFromG7(New GBasic.GBString("SKI"), New GBasic.GBString("SKI1"), Nothing, Nothing, Nothing, Nothing, answer) Then
            Console.WriteLine("Control data of SKI1: customer type " & answer.ACSkiCustomerType.SDRightCode & " (" & answer.ACSkiCustomerType.SDLabel.Value &
                              "), validity " & answer.ACSkiValidity.SDLeftCode & " (" & answer.ACSkiValidity.SDLabel.Value & "), emitter company " & answer.EmitCompanyId)
        Else
            Console.WriteLine("Control data of SKI1: none")
        End If

        Dim chipId As String = "", serial As String = "", key As Integer
        For Each text As String In {"5-123456-5", "5-123456-4"}
            Console.WriteLine("Serial number " & text & ": " & If(GGSDControl.CheckSerialNumber(text, chipId, serial, key),
                              "valid, chip " & chipId & ", serial " & serial & ", key " & key, "invalid"))
        Next

        ' The company's DAZ (SD370) shares domain 1 with the local data.
        If sd.GGSD370.InitSD370("SKI") Then
            Console.WriteLine("SD370 cash desks: " & String.Join(", ", sd.GGSD370.GetAllDAZAndCashDeskNames()))
        Else
            Console.WriteLine("SD370: " & sd.GGSDC.Error.Message.Message)
        End If
        Return 0
    End Function

End Module
