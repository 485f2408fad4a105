''' <summary>
''' Adds master data through the library's own entity classes, as the cash desk does.
''' </summary>
Friend Module Data

    ''' <summary>
    ''' Each helper asserts that AddNew succeeds, so a failed insert stops the test at the helper
    ''' rather than at a later lookup, and returns the saved entity.
    ''' </summary>
    Public Function CustomerType(ref As Integer, domain As Short, code As String, rightCode As Integer, label As String) As GACSkiCustomerType
        Dim ct As New GACSkiCustomerType With {.SDInternalRef = ref, .SDDomainCode = domain, .SDRightCode = rightCode}
        ct.SDCode.Value = code
        ct.SDLabel.Value = label
        Xunit.Assert.True(ct.AddNew(True))
        Return ct
    End Function

    Public Function Validity(ref As Integer, domain As Short, code As String, leftCode As Integer, label As String,
                             Optional lawControl As GDeclaration.ELawControl = GDeclaration.ELawControl.ELCTimeCredit) As GACSkiValidity
        ' The law control defaults to time credit unless a test passes another.
        Dim v As New GACSkiValidity With {.SDInternalRef = ref, .SDDomainCode = domain, .SDLeftCode = leftCode, .SDLawControl = lawControl}
        v.SDCode.Value = code
        v.SDLabel.Value = label
        Xunit.Assert.True(v.AddNew(True))
        Return v
    End Function

    Public Function Ticket(ref As Integer, customerType As Integer, validity As Integer, emitter As Short,
                           Optional codeType As GDeclaration.EGCodeType = GDeclaration.EGCodeType.EGCTNone) As GACSkiTicket
        ' The emitter domain is given separately from the customer type's domain, and the code
        ' type defaults to none.
        Dim t As New GACSkiTicket With {.SDInternalRef = ref, .ACSkiCustomerType_SDInternalRef = customerType,
            .ACSkiValidity_SDInternalRef = validity, .SDEmiterDomain = emitter, .GCodeType = codeType}
        Xunit.Assert.True(t.AddNew(True))
        Return t
    End Function

    ''' <summary>A customer-type link to a G7 customer type (and optionally a product type, contract customer, price group, more info).</summary>
    Public Function CustomerTypeLink(customerType As Integer, g7CustomerType As String, Optional productType As String = "",
                                     Optional contractCustomer As String = "", Optional priceGroup As String = "",
                                     Optional moreInfo As String = "", Optional moreInfoValue As String = "") As GACSkiCustomerTypeLink
        ' The G7 customer type is always taken from company SKI.
        Dim link As New GACSkiCustomerTypeLink With {.ACSkiCustomerType_SDInternalRef = customerType}
        link.GCustomerType_Code.Value = g7CustomerType
        link.GCustomerType_CompanyCode.Value = "SKI"
        ' The product type and its company are set only when a product type is given; otherwise
        ' they are left as the new link has them.
        If productType <> "" Then
            link.GProductType_Code.Value = productType
            link.GProductType_CompanyCode.Value = "SKI"
        End If
        ' Contract, price group and more info are always assigned, as empty strings when not
        ' given.
        link.GContractCustomer_Code.Value = contractCustomer
        link.GPriceGroup_Code.Value = priceGroup
        link.GMoreInfo_Code.Value = moreInfo
        link.GMoreInfo_Value.Value = moreInfoValue
        Xunit.Assert.True(link.AddNew(True))
        Return link
    End Function

    Public Function ValidityLink(validity As Integer, unit As String, usage As Short, Optional productType As String = "") As GACSkiValidityLink
        ' The unit is always taken from company SKI; the product type follows the same rule as in
        ' CustomerTypeLink.
        Dim link As New GACSkiValidityLink With {.ACSkiValidity_SDInternalRef = validity, .GUsage = usage}
        link.GUnit_Code.Value = unit
        link.GUnit_CompanyCode.Value = "SKI"
        If productType <> "" Then
            link.GProductType_Code.Value = productType
            link.GProductType_CompanyCode.Value = "SKI"
        End If
        Xunit.Assert.True(link.AddNew(True))
        Return link
    End Function

    ''' <summary>The company option (SCDCompany, SHS2Config, SDTAControl...) allowed to company SKI.</summary>
    Public Function CompanyOption(code As String) As String
        ' Only the SQL text is built here; the test class hands it to its base constructor to run.
        Return String.Format("INSERT INTO CompanyOption VALUES ('SKI', '{0}')", code)
    End Function

    ''' <summary>The G7 ticket Code+Usage sold as this customer type, unit and product type.</summary>
    Public Function G7Ticket(code As String, usage As Short, customerType As String, unit As String, productType As String) As String
        ' Company SKI follows each of the customer type, unit and product type codes, matching the
        ' company codes that the links set.
        Return String.Format("INSERT INTO Ticket VALUES ('SKI', '{0}', {1}, '{2}', 'SKI', '{3}', 'SKI', '{4}', 'SKI')", code, usage, customerType, unit, productType)
    End Function

End Module
