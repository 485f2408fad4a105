Imports GSDControl.GDeclaration

Partial Class GMACSki
	
	'UPGRADE_WARNING: La restricción de tipos del parámetro 'ACSkiCustomerTypeLink' puede cambiar dentro del tiempo de ejecución. Haga clic aquí para obtener más información: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6BA9B8D2-2A32-4B6E-8D36-44949974A5B4"'
	Public Function AddNewCustomerTypeLink(ByRef ACSkiCustomerTypeLink As GACSkiCustomerTypeLink, Byref GCommit As Boolean) As Boolean
		Dim LSQL As String
		Dim InternalRef As Double
        Dim succeed As Boolean = True
        ' The key is the one ValidateAddNew drew from GB.InternalRef, so the object finds, updates
        ' and deletes the row it added.
        InternalRef = ACSkiCustomerTypeLink.InternalRef
        LSQL = " INSERT INTO ACSkiCustomerTypeLink (InternalRef,ACSkiCustomerType_SDInternalRef,"
        LSQL = LSQL & "GContractCustomer_Code,GContractCustomer_CompanyCode,GPriceGroup_Code,GPriceGroup_CompanyCode,"
        LSQL = LSQL & "GProductType_Code,GProductType_CompanyCode,GCustomerType_Code,GCustomerType_CompanyCode,"
        LSQL = LSQL & "GMoreInfo_Code,GMoreInfo_CompanyCode,GMoreInfo_Value)"

		' Values must stay in the same order as the column list above.
		LSQL = LSQL & " VALUES (" & InternalRef
		LSQL = LSQL & "," & ACSkiCustomerTypeLink.ACSkiCustomerType_SDInternalRef
		LSQL = LSQL & "," & ACSkiCustomerTypeLink.GContractCustomer_Code.VBtoSQL
		LSQL = LSQL & "," & ACSkiCustomerTypeLink.GContractCustomer_CompanyCode.VBtoSQL
		LSQL = LSQL & "," & ACSkiCustomerTypeLink.GPriceGroup_Code.VBtoSQL
		LSQL = LSQL & "," & ACSkiCustomerTypeLink.GPriceGroup_CompanyCode.VBtoSQL
		LSQL = LSQL & "," & ACSkiCustomerTypeLink.GProductType_Code.VBtoSQL
		LSQL = LSQL & "," & ACSkiCustomerTypeLink.GProductType_CompanyCode.VBtoSQL
		LSQL = LSQL & "," & ACSkiCustomerTypeLink.GCustomerType_Code.VBtoSQL
		LSQL = LSQL & "," & ACSkiCustomerTypeLink.GCustomerType_CompanyCode.VBtoSQL
		LSQL = LSQL & "," & ACSkiCustomerTypeLink.GMoreInfo_Code.VBtoSQL
		LSQL = LSQL & "," & ACSkiCustomerTypeLink.GMoreInfo_CompanyCode.VBtoSQL
		LSQL = LSQL & "," & ACSkiCustomerTypeLink.GMoreInfo_Value.VBtoSQL
		LSQL = LSQL & ")"

        ' With GCommit set, this call owns its transaction. The insert runs only if the
        ' transaction opened, and the outcome is passed to EndTransactionGGSDC. With GCommit
        ' clear, the statement joins any transaction the caller already holds, and the caller must
        ' end it.
        If GCommit Then succeed = BeginTransactionGGSDC()
		If succeed Then succeed = MDB.ExecuteQuery(LSQL)

        If GCommit Then Call EndTransactionGGSDC(succeed)

		' Failures here reach the caller only through this return value. No error is recorded.
		AddNewCustomerTypeLink = succeed
	End Function
	
	'UPGRADE_WARNING: La restricción de tipos del parámetro 'ACSkiCustomerTypeLink' puede cambiar dentro del tiempo de ejecución. Haga clic aquí para obtener más información: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6BA9B8D2-2A32-4B6E-8D36-44949974A5B4"'
	Public Function UpdateCustomerTypeLink(ByRef ACSkiCustomerTypeLink As GACSkiCustomerTypeLink, Byref GCommit As Boolean) As Boolean
		Dim LSQL As String
        Dim succeed As Boolean = True
		' Every column except InternalRef is rewritten, so the object must carry all its fields. A
		' field left at its initial value overwrites what the row held. To change only part of a
		' link, read it with FindCustomerTypeLink first.
		LSQL = " UPDATE ACSkiCustomerTypeLink SET " 
		LSQL = LSQL & " ACSkiCustomerType_SDInternalRef = " & ACSkiCustomerTypeLink.ACSkiCustomerType_SDInternalRef
		LSQL = LSQL & ", GContractCustomer_Code = " & ACSkiCustomerTypeLink.GContractCustomer_Code.VBtoSQL
		LSQL = LSQL & ", GContractCustomer_CompanyCode = " & ACSkiCustomerTypeLink.GContractCustomer_CompanyCode.VBtoSQL
		LSQL = LSQL & ", GPriceGroup_Code = " & ACSkiCustomerTypeLink.GPriceGroup_Code.VBtoSQL
		LSQL = LSQL & ", GPriceGroup_CompanyCode = " & ACSkiCustomerTypeLink.GPriceGroup_CompanyCode.VBtoSQL
		LSQL = LSQL & ", GProductType_Code = " & ACSkiCustomerTypeLink.GProductType_Code.VBtoSQL
		LSQL = LSQL & ", GProductType_CompanyCode = " & ACSkiCustomerTypeLink.GProductType_CompanyCode.VBtoSQL
		LSQL = LSQL & ", GCustomerType_Code = " & ACSkiCustomerTypeLink.GCustomerType_Code.VBtoSQL
		LSQL = LSQL & ", GCustomerType_CompanyCode = " & ACSkiCustomerTypeLink.GCustomerType_CompanyCode.VBtoSQL
		LSQL = LSQL & ", GMoreInfo_Code = " & ACSkiCustomerTypeLink.GMoreInfo_Code.VBtoSQL
		LSQL = LSQL & ", GMoreInfo_CompanyCode = " & ACSkiCustomerTypeLink.GMoreInfo_CompanyCode.VBtoSQL
		LSQL = LSQL & ", GMoreInfo_Value = " & ACSkiCustomerTypeLink.GMoreInfo_Value.VBtoSQL
		' InternalRef selects the row and is never changed by an update.
		LSQL = LSQL & " WHERE InternalRef = " & ACSkiCustomerTypeLink.InternalRef
		
        If GCommit Then succeed = BeginTransactionGGSDC()
		If succeed Then succeed = MDB.ExecuteQuery(LSQL)

        If GCommit Then Call EndTransactionGGSDC(succeed)

		UpdateCustomerTypeLink = succeed
	End Function

    '    /// <summary>
    '    ///  Delete a link to a Ski customer type
    '    /// </summary>
    '    /// <param name="ACSkiCustomerTypeLink">The customer type link object</param>
    '    /// <history>
    '    /// </history>
    '    /// 11-05-12 : Version Money
    '    /// 
    'UPGRADE_WARNING: La restricción de tipos del parámetro 'ACSkiCustomerTypeLink' puede cambiar dentro del tiempo de ejecución. Haga clic aquí para obtener más información: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6BA9B8D2-2A32-4B6E-8D36-44949974A5B4"'
    Public Function DeleteCustomerTypeLink(ByRef ACSkiCustomerTypeLink As GACSkiCustomerTypeLink, ByRef GCommit As Boolean) As Boolean
        Dim LSQL As String
        Dim succeed As Boolean = True
        ' Only InternalRef of the passed object is used. The other fields are ignored.
        LSQL = " DELETE FROM ACSkiCustomerTypeLink"
        LSQL = LSQL & " WHERE InternalRef=" & ACSkiCustomerTypeLink.InternalRef

        ' Same transaction rule as the add: the delete runs only if an owned transaction opened.
        If GCommit Then succeed = BeginTransactionGGSDC()
        If succeed Then succeed = MDB.ExecuteQuery(LSQL)

        If GCommit Then Call EndTransactionGGSDC(succeed)

        ' No error is recorded for a failed delete. Only the return value reports it.
        DeleteCustomerTypeLink = succeed
    End Function

    '    /// <summary>
    '    /// Gets a customer type link.
    '    /// </summary>
    '    /// <param name="InternalRef">The reference of the link to read</param>
    '    /// <param name="ACSkiCustomerTypeLink">The customer type link object to fill</param>
    '    /// <returns>True if the link was found</returns>
    '    /// <history>
    '    /// </history>
    '    /// 11-05-12 : Version Money
    '    /// 
    Public Function FindCustomerTypeLink(ByRef InternalRef As Double, ByRef ACSkiCustomerTypeLink As GACSkiCustomerTypeLink) As Boolean
        Dim LSQL As String
        Dim LResult As GBasic.GMDBResultSet = Nothing
        Dim LNumRows As Integer
        Dim succeed As Boolean = True

        LSQL = "SELECT *"
        LSQL = LSQL & " FROM ACSkiCustomerTypeLink"
        LSQL = LSQL & " WHERE InternalRef=" & InternalRef
        ' Only the row count decides whether the link was found. Any nonzero LNumRows counts as
        ' found, and only the row the result set is on is copied.
        succeed = MDB.ExecuteQueryWithResult(LSQL, LResult, LNumRows)
        If LNumRows Then
            Call InitACSkiCustomerTypeLink(ACSkiCustomerTypeLink, LResult)
        Else
            succeed = False
        End If


        ' A failed query and a missing row both record the same not-found code. The caller cannot
        ' tell them apart from the return value.
        If Not succeed Then Call GSDControlI.Error.Init(MMessage, MyDomain, Error_Renamed.EFindCustomerTypeLink, GBasic.GDeclaration.EErrorLevel.ElError, "GMACSki", "FindCustomerTypeLink", "", "", 0, "")

        ' The result set is closed on both paths whenever the query produced one. This happens
        ' after any error is recorded.
        If Not LResult Is Nothing Then LResult.Close()

        FindCustomerTypeLink = succeed
    End Function

    '    /// <summary>
    '    /// Fill the passed customer type link object with the values comming from the result set
    '    /// </summary>
    '    /// <param name="ACSkiCustomerTypeLink">The customer type link object to fill</param>
    '    /// <param name="result">The result set </param>
    '    /// <history>
    '    /// </history>
    '    /// 11-05-12 : Version Money
    '    /// 
    'UPGRADE_WARNING: La restricción de tipos del parámetro 'ACSkiCustomerTypeLink' puede cambiar dentro del tiempo de ejecución. Haga clic aquí para obtener más información: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6BA9B8D2-2A32-4B6E-8D36-44949974A5B4"'
    Private Sub InitACSkiCustomerTypeLink(ByVal ACSkiCustomerTypeLink As GACSkiCustomerTypeLink, ByVal result As GBasic.GMDBResultSet)
        ' Init puts the object back to its defaults before the columns are copied in.
        Call ACSkiCustomerTypeLink.Init()
        ' The two reference columns are copied as plain values. The G-typed fields convert
        ' themselves from the column object through SQLToVB.
        ACSkiCustomerTypeLink.InternalRef = result.rdoColumns("InternalRef").Value
        ACSkiCustomerTypeLink.ACSkiCustomerType_SDInternalRef = result.rdoColumns("ACSkiCustomerType_SDInternalRef").Value
		Call ACSkiCustomerTypeLink.GContractCustomer_Code.SQLToVB(result.rdoColumns("GContractCustomer_Code"))
        Call ACSkiCustomerTypeLink.GContractCustomer_CompanyCode.SQLToVB(result.rdoColumns("GContractCustomer_CompanyCode"))
		Call ACSkiCustomerTypeLink.GPriceGroup_Code.SQLToVB(result.rdoColumns("GPriceGroup_Code"))
        Call ACSkiCustomerTypeLink.GPriceGroup_CompanyCode.SQLToVB(result.rdoColumns("GPriceGroup_CompanyCode"))
		Call ACSkiCustomerTypeLink.GProductType_Code.SQLToVB(result.rdoColumns("GProductType_Code"))
        Call ACSkiCustomerTypeLink.GProductType_CompanyCode.SQLToVB(result.rdoColumns("GProductType_CompanyCode"))
		Call ACSkiCustomerTypeLink.GCustomerType_Code.SQLToVB(result.rdoColumns("GCustomerType_Code"))
        Call ACSkiCustomerTypeLink.GCustomerType_CompanyCode.SQLToVB(result.rdoColumns("GCustomerType_CompanyCode"))
		Call ACSkiCustomerTypeLink.GMoreInfo_Code.SQLToVB(result.rdoColumns("GMoreInfo_Code"))
        Call ACSkiCustomerTypeLink.GMoreInfo_CompanyCode.SQLToVB(result.rdoColumns("GMoreInfo_CompanyCode"))
		Call ACSkiCustomerTypeLink.GMoreInfo_Value.SQLToVB(result.rdoColumns("GMoreInfo_Value"))
    End Sub

    '    /// <summary>
    '    /// Add a new command validity link
    '    /// </summary>
    '    /// <param name="ACSkiValidityLink">The validity link object</param>
    '    /// <param name="GCommit">Commit or not</param>
    '    /// <returns>True on success</returns>
    '    /// <history> 
    '    /// </history>
    '    /// 10-26-12: Version Money
    Public Function AddNewValidityLink(ByRef ACSkiValidityLink As GACSkiValidityLink, ByRef GCommit As Boolean) As Boolean
        Dim LSQL As String
        Dim InternalRef As Double
        Dim succeed As Boolean = True
        ' Same key rule as AddNewCustomerTypeLink: the key ValidateAddNew gave the object.
        InternalRef = ACSkiValidityLink.InternalRef
        LSQL = " INSERT INTO ACSkiValidityLink (InternalRef,ACSkiValidity_SDInternalRef,"
        LSQL = LSQL & "GUnit_Code,GUnit_CompanyCode, GUsage,GProductType_Code,GProductType_CompanyCode)"
        LSQL = LSQL & " VALUES (" & InternalRef
        LSQL = LSQL & "," & ACSkiValidityLink.ACSkiValidity_SDInternalRef
        LSQL = LSQL & "," & ACSkiValidityLink.GUnit_Code.VBtoSQL
        LSQL = LSQL & "," & ACSkiValidityLink.GUnit_CompanyCode.VBtoSQL
        ' GUsage is appended as a plain value, not through VBtoSQL, unlike the code fields around
        ' it.
        LSQL = LSQL & "," & ACSkiValidityLink.GUsage
        LSQL = LSQL & "," & ACSkiValidityLink.GProductType_Code.VBtoSQL
        LSQL = LSQL & "," & ACSkiValidityLink.GProductType_CompanyCode.VBtoSQL
        LSQL = LSQL & ")"

        If GCommit Then succeed = BeginTransactionGGSDC()
        If succeed Then succeed = MDB.ExecuteQuery(LSQL)

        If GCommit Then Call EndTransactionGGSDC(succeed)

        AddNewValidityLink = succeed
    End Function

    '    /// <summary>
    '    ///  Update a Ski Command validity link
    '    /// </summary>
    '    /// <param name="ACSkiValidityLink">The validity link object</param>
    '    /// <history> 
    '    /// </history>
    '    /// 10-26-12: Version Money
    '    /// 
    'UPGRADE_WARNING: La restricción de tipos del parámetro 'ACSkiValidityLink' puede cambiar dentro del tiempo de ejecución. Haga clic aquí para obtener más información: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6BA9B8D2-2A32-4B6E-8D36-44949974A5B4"'
    Public Function UpdateValidityLink(ByRef ACSkiValidityLink As GACSkiValidityLink, ByRef GCommit As Boolean) As Boolean
        Dim LSQL As String
        Dim succeed As Boolean = True
        ' All columns except InternalRef are rewritten, so a partly filled object overwrites the
        ' stored fields with its defaults.
        LSQL = " UPDATE ACSkiValidityLink" _
                 & " SET ACSkiValidity_SDInternalRef = " & ACSkiValidityLink.ACSkiValidity_SDInternalRef
        LSQL = LSQL & ", GUnit_Code = " & ACSkiValidityLink.GUnit_Code.VBtoSQL
        LSQL = LSQL & ", GUnit_CompanyCode = " & ACSkiValidityLink.GUnit_CompanyCode.VBtoSQL
        LSQL = LSQL & ", GUsage = " & ACSkiValidityLink.GUsage
        LSQL = LSQL & ", GProductType_Code = " & ACSkiValidityLink.GProductType_Code.VBtoSQL
        LSQL = LSQL & ", GProductType_CompanyCode = " & ACSkiValidityLink.GProductType_CompanyCode.VBtoSQL
        ' The row is selected by InternalRef, which this update never changes.
        LSQL = LSQL & " WHERE InternalRef = " & ACSkiValidityLink.InternalRef

        If GCommit Then succeed = BeginTransactionGGSDC()
        If succeed Then succeed = MDB.ExecuteQuery(LSQL)

        If GCommit Then Call EndTransactionGGSDC(succeed)

        UpdateValidityLink = succeed
    End Function

    '    /// <summary>
    '    ///  Delete a validity link
    '    /// </summary>
    '    /// <param name="ACSkiValidityLink">The validity link object</param>
    '    /// <returns>True on success</returns>
    '    /// <history> 
    '    /// </history>
    '    /// 10-26-12: Version Money
    '    /// 
    'UPGRADE_WARNING: La restricción de tipos del parámetro 'ACSkiValidityLink' puede cambiar dentro del tiempo de ejecución. Haga clic aquí para obtener más información: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6BA9B8D2-2A32-4B6E-8D36-44949974A5B4"'
    Public Function DeleteValidityLink(ByRef ACSkiValidityLink As GACSkiValidityLink, ByRef GCommit As Boolean) As Boolean
        Dim LSQL As String
        Dim succeed As Boolean = True
        LSQL = " DELETE FROM ACSkiValidityLink"
        ' Only InternalRef of the passed object is used. No error is recorded on failure.
        LSQL = LSQL & " WHERE InternalRef=" & ACSkiValidityLink.InternalRef

        If GCommit Then succeed = BeginTransactionGGSDC()
        If succeed Then succeed = MDB.ExecuteQuery(LSQL)

        If GCommit Then Call EndTransactionGGSDC(succeed)
        DeleteValidityLink = succeed
    End Function

    '    /// <summary>
    '    ///  Find (read) a command validity link
    '    /// </summary>
    '    /// <param name="InternalRef">The reference of the validity link to read</param>
    '    /// <param name="ACSkiValidityLink">The validity link object to fill</param>
    '    /// <returns>True if the link was found</returns>
    '    /// <history> 
    '    /// </history>
    '    /// 10-26-12: Version Money
    '    /// 
    'UPGRADE_WARNING: La restricción de tipos del parámetro 'ACSkiValidityLink' puede cambiar dentro del tiempo de ejecución. Haga clic aquí para obtener más información: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6BA9B8D2-2A32-4B6E-8D36-44949974A5B4"'
    Public Function FindValidityLink(ByRef InternalRef As Double, ByRef ACSkiValidityLink As GACSkiValidityLink) As Boolean
        Dim LSQL As String
        Dim LResult As GBasic.GMDBResultSet = Nothing
        Dim LNumRows As Integer
        Dim succeed As Boolean = True

        LSQL = "SELECT *"
        LSQL = LSQL & " FROM ACSkiValidityLink"
        LSQL = LSQL & " WHERE InternalRef=" & InternalRef
        ' Same rule as FindCustomerTypeLink: any nonzero row count counts as found, and only the
        ' current row is copied.
        succeed = MDB.ExecuteQueryWithResult(LSQL, LResult, LNumRows)
        If LNumRows Then
            Call InitACSkiValidityLink(ACSkiValidityLink, LResult)
        Else
            succeed = False
        End If


        ' A failed query and a missing row both record the validity-link not-found code.
        If Not succeed Then Call GSDControlI.Error.Init(MMessage, MyDomain, Error_Renamed.EFindValidityLink, GBasic.GDeclaration.EErrorLevel.ElError, "GMACSki", "FindValidityLink", "", "", 0, "")

        If Not LResult Is Nothing Then LResult.Close()

        FindValidityLink = succeed
    End Function

    '    /// <summary>
    '    /// Fill the passed command validity link object with the values comming from the result set
    '    /// </summary>
    '    /// <param name="ACSkiValidityLink">The validity link object to fill</param>
    '    /// <param name="result">The result set </param>
    '    /// <history>
    '    /// </history>
    '    /// 10-26-12 : Version Money
    '    /// 
    'UPGRADE_WARNING: La restricción de tipos del parámetro 'ACSkiValidityLink' puede cambiar dentro del tiempo de ejecución. Haga clic aquí para obtener más información: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6BA9B8D2-2A32-4B6E-8D36-44949974A5B4"'
    Private Sub InitACSkiValidityLink(ByVal ACSkiValidityLink As GACSkiValidityLink, ByVal result As GBasic.GMDBResultSet)
        ' The object is reset by Init before the columns are copied in. GUsage is copied as a
        ' plain value, and the code fields go through SQLToVB.
        Call ACSkiValidityLink.Init()
        ACSkiValidityLink.InternalRef = result.rdoColumns("InternalRef").Value
        ACSkiValidityLink.ACSkiValidity_SDInternalRef = result.rdoColumns("ACSkiValidity_SDInternalRef").Value
        Call ACSkiValidityLink.GUnit_Code.SQLToVB(result.rdoColumns("GUnit_Code"))
        Call ACSkiValidityLink.GUnit_CompanyCode.SQLToVB(result.rdoColumns("GUnit_CompanyCode"))
        ACSkiValidityLink.GUsage = result.rdoColumns("GUsage").Value
        Call ACSkiValidityLink.GProductType_Code.SQLToVB(result.rdoColumns("GProductType_Code"))
        Call ACSkiValidityLink.GProductType_CompanyCode.SQLToVB(result.rdoColumns("GProductType_CompanyCode"))
    End Sub

    '    /// <summary>
    '    /// Add a new time credit to the DB
    '    /// </summary>
    '    /// <param name="ACSkiTimeCredit">The Time credit object</param>
    '    /// <param name="GCommit">Commit or not</param>
    '    /// <returns>True on success</returns>
    '    /// <history> 
    '    /// </history>
    '    /// 11-02-12: Version Money
    '    /// 
    'UPGRADE_WARNING: La restricción de tipos del parámetro 'ACSkiTimeCredit' puede cambiar dentro del tiempo de ejecución. Haga clic aquí para obtener más información: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6BA9B8D2-2A32-4B6E-8D36-44949974A5B4"'
    Public Function AddNewTimeCredit(ByRef ACSkiTimeCredit As GACSkiTimeCredit, ByRef GCommit As Boolean) As Boolean
        Dim LSQL As String
        Dim succeed As Boolean = True

        ' Credit tables have no InternalRef column. A credit is identified only by
        ' ACSkiValidity_SDInternalRef, which the caller must set before adding.
        LSQL = " INSERT INTO ACSkiTimeCredit (ACSkiValidity_SDInternalRef,"
        LSQL = LSQL & "SDRefUnit,SDNumberOfUnit,GDailyInvoicingRate)"
        ' The validity reference, unit reference and number of units are appended as plain values.
        ' Only the rate goes through VBtoSQL.
        LSQL = LSQL & " VALUES (" & ACSkiTimeCredit.ACSkiValidity_SDInternalRef
        LSQL = LSQL & "," & ACSkiTimeCredit.SDRefUnit
        LSQL = LSQL & "," & ACSkiTimeCredit.SDNumberOfUnit
        LSQL = LSQL & "," & ACSkiTimeCredit.GDailyInvoicingRate.VBtoSQL
        LSQL = LSQL & ")"

        If GCommit Then succeed = BeginTransactionGGSDC()
        If succeed Then succeed = MDB.ExecuteQuery(LSQL)

        If GCommit Then Call EndTransactionGGSDC(succeed)

        ' The credit methods record an error on failure, including a failure to open the
        ' transaction. The link add, update and delete methods only return False.
        If Not succeed Then Call GSDControlI.Error.Init(MMessage, MyDomain, Error_Renamed.EAddNewTimeCredit, GBasic.GDeclaration.EErrorLevel.ElError, "GMACSki", "AddNewTimeCredit", "", "", 0, "")

        AddNewTimeCredit = succeed
    End Function

    '    /// <summary>
    '    /// Update a time credit in the DB
    '    /// </summary>
    '    /// <param name="ACSkiTimeCredit">The Time credit object</param>
    '    /// <param name="GCommit">Commit or not</param>
    '    /// <returns>True on success</returns>
    '    /// <history> 
    '    /// </history>
    '    /// 11-02-12: Version Money
    '    /// 
    'UPGRADE_WARNING: La restricción de tipos del parámetro 'ACSkiTimeCredit' puede cambiar dentro del tiempo de ejecución. Haga clic aquí para obtener más información: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6BA9B8D2-2A32-4B6E-8D36-44949974A5B4"'
    Public Function UpdateTimeCredit(ByRef ACSkiTimeCredit As GACSkiTimeCredit, ByRef GCommit As Boolean) As Boolean
        Dim LSQL As String
        Dim succeed As Boolean = True

        ' SDRefUnit, SDNumberOfUnit and GDailyInvoicingRate are the only fields this update
        ' changes.
        LSQL = " UPDATE ACSkiTimeCredit SET " _
                & " SDRefUnit = " & ACSkiTimeCredit.SDRefUnit
        LSQL = LSQL & ", SDNumberOfUnit = " & ACSkiTimeCredit.SDNumberOfUnit
        LSQL = LSQL & ", GDailyInvoicingRate = " & ACSkiTimeCredit.GDailyInvoicingRate.VBtoSQL
        ' The update matches on ACSkiValidity_SDInternalRef, so every time-credit row of that
        ' validity gets the same values. The key itself cannot be changed here.
        LSQL = LSQL & " WHERE ACSkiValidity_SDInternalRef = " & ACSkiTimeCredit.ACSkiValidity_SDInternalRef

        If GCommit Then succeed = BeginTransactionGGSDC()
        If succeed Then succeed = MDB.ExecuteQuery(LSQL)

        If GCommit Then Call EndTransactionGGSDC(succeed)

        If Not succeed Then Call GSDControlI.Error.Init(MMessage, MyDomain, Error_Renamed.EUpdateTimeCredit, GBasic.GDeclaration.EErrorLevel.ElError, "GMACSki", "UpdateTimeCredit", "", "", 0, "")
        UpdateTimeCredit = succeed
    End Function

    '    /// <summary>
    '    ///  Read a ACSkiTimeCredit from DB
    '    /// </summary>
    '    /// <param name="ACSkiValidity_SDInternalRef">the Ski command validity internal ref</param>
    '    /// <param name="ACSkiTimeCredit">The time credit to read</param>
    '    /// <returns>True if the time credit was found</returns>
    '    /// <history> 
    '    /// </history>
    '    /// 11-05-12,Versin Money
    Public Function FindTimeCredit(ByRef ACSkiValidity_SDInternalRef As Integer, ByRef ACSkiTimeCredit As GACSkiTimeCredit) As Boolean
        Dim LSQL As String
        Dim LResult As GBasic.GMDBResultSet = Nothing
        Dim LNumRows As Integer
        Dim succeed As Boolean = True

        ' Only the four credit columns are read, and they are named explicitly.
        LSQL = "SELECT ACSkiValidity_SDInternalRef,SDRefUnit,SDNumberOfUnit,GDailyInvoicingRate"
        LSQL = LSQL & " FROM ACSkiTimeCredit"
        LSQL = LSQL & " WHERE ACSkiValidity_SDInternalRef=" & ACSkiValidity_SDInternalRef
        succeed = MDB.ExecuteQueryWithResult(LSQL, LResult, LNumRows)
        ' Rows are read only when the query itself succeeded. A failed query and an empty result
        ' both record the find-fail code.
        If succeed Then
            If LNumRows Then
                ' Unlike the link reads, the object is not reset by Init first. Each field is
                ' overwritten one by one.
                ACSkiTimeCredit.ACSkiValidity_SDInternalRef = LResult.rdoColumns("ACSkiValidity_SDInternalRef").Value
                ACSkiTimeCredit.SDRefUnit = LResult.rdoColumns("SDRefUnit").Value
                ACSkiTimeCredit.SDNumberOfUnit = LResult.rdoColumns("SDNumberOfUnit").Value
                ' Here SQLToVB receives the column's Value. The link reads pass the column itself.
                Call ACSkiTimeCredit.GDailyInvoicingRate.SQLToVB(LResult.rdoColumns("GDailyInvoicingRate").Value)
            Else
                succeed = False
            End If
        End If

        ' The error is recorded before the result set is closed. The return value still carries
        ' the outcome to the caller.
        If Not succeed Then Call GSDControlI.Error.Init(MMessage, MyDomain, Error_Renamed.EFindTimeCredit, GBasic.GDeclaration.EErrorLevel.ElError, "GMACSki", "FindTimeCredit", "", "", 0, "")

        If Not LResult Is Nothing Then LResult.Close()

        FindTimeCredit = succeed
    End Function

    '    /// <summary>
    '    /// Add a new time credit with no consecutive unit to the DB
    '    /// </summary>
    '    /// <param name="ACSkiNoConsTimeCredit">The No consecutive time credit object</param>
    '    /// <param name="GCommit">Commit or not</param>
    '    /// <returns>True on success</returns>
    '    /// <history> 
    '    /// </history>
    '    /// 11-02-12: Version Money
    '    /// 
    'UPGRADE_WARNING: La restricción de tipos del parámetro 'ACSkiNoConsTimeCredit' puede cambiar dentro del tiempo de ejecución. Haga clic aquí para obtener más información: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6BA9B8D2-2A32-4B6E-8D36-44949974A5B4"'
    Public Function AddNewNoConsTimeCredit(ByRef ACSkiNoConsTimeCredit As GACSkiNoConsTimeCredit, ByRef GCommit As Boolean) As Boolean
        Dim LSQL As String
        Dim succeed As Boolean = True

        ' A credit with no consecutive units is stored in its own table,
        ' ACSkiNoConsecutiveTimeCredit. It is keyed by the validity reference, like the plain time
        ' credit.
        LSQL = " INSERT INTO ACSkiNoConsecutiveTimeCredit" _
                & " (ACSkiValidity_SDInternalRef,SDRefUnit,SDNumberOfUnit,SDTotalNumberOfUnit,"
        LSQL = LSQL & "SDHourByDay,SDEndValidity,GDailyInvoicingRate)"
        LSQL = LSQL & " VALUES (" & ACSkiNoConsTimeCredit.ACSkiValidity_SDInternalRef
        LSQL = LSQL & "," & ACSkiNoConsTimeCredit.SDRefUnit
        LSQL = LSQL & "," & ACSkiNoConsTimeCredit.SDNumberOfUnit
        LSQL = LSQL & "," & ACSkiNoConsTimeCredit.SDTotalNumberOfUnit
        ' SDHourByDay is appended as it stands. The read side accepts NULL for this column.
        LSQL = LSQL & "," & ACSkiNoConsTimeCredit.SDHourByDay
        LSQL = LSQL & "," & ACSkiNoConsTimeCredit.SDEndValidity
        LSQL = LSQL & "," & ACSkiNoConsTimeCredit.GDailyInvoicingRate.VBtoSQL
        LSQL = LSQL & ")"

        If GCommit Then succeed = BeginTransactionGGSDC()
        If succeed Then succeed = MDB.ExecuteQuery(LSQL)

        If GCommit Then Call EndTransactionGGSDC(succeed)

        If Not succeed Then Call GSDControlI.Error.Init(MMessage, MyDomain, Error_Renamed.EAddNewNoConsTimeCredit, GBasic.GDeclaration.EErrorLevel.ElError, "GMACSki", "AddNewNoConsTimeCredit", "", "", 0, "")

        AddNewNoConsTimeCredit = succeed
    End Function

    '    /// <summary>
    '    /// Update a time credit with no consecutive unit to the DB
    '    /// </summary>
    '    /// <param name="ACSkiNoConsTimeCredit">The No consecutive time credit object</param>
    '    /// <param name="GCommit">Commit or not</param>
    '    /// <returns>True on success</returns>
    '    /// <history> 
    '    /// </history>
    '    /// 11-02-12: Version Money
    '    /// 
    'UPGRADE_WARNING: La restricción de tipos del parámetro 'ACSkiNoConsTimeCredit' puede cambiar dentro del tiempo de ejecución. Haga clic aquí para obtener más información: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6BA9B8D2-2A32-4B6E-8D36-44949974A5B4"'
    Public Function UpdateNoConsTimeCredit(ByRef ACSkiNoConsTimeCredit As GACSkiNoConsTimeCredit, ByRef GCommit As Boolean) As Boolean
        Dim LSQL As String
        Dim succeed As Boolean = True

        LSQL = " UPDATE ACSkiNoConsecutiveTimeCredit SET " _
                & " SDRefUnit = " & ACSkiNoConsTimeCredit.SDRefUnit
        LSQL = LSQL & ", SDNumberOfUnit = " & ACSkiNoConsTimeCredit.SDNumberOfUnit
        LSQL = LSQL & ", SDTotalNumberOfUnit = " & ACSkiNoConsTimeCredit.SDTotalNumberOfUnit
        LSQL = LSQL & ", SDHourByDay = " & ACSkiNoConsTimeCredit.SDHourByDay
        LSQL = LSQL & ", SDEndValidity = " & ACSkiNoConsTimeCredit.SDEndValidity
        LSQL = LSQL & ", GDailyInvoicingRate = " & ACSkiNoConsTimeCredit.GDailyInvoicingRate.VBtoSQL
        ' Every no-consecutive time-credit row of this validity receives the same values. The
        ' validity reference is the key and stays unchanged.
        LSQL = LSQL & " WHERE ACSkiValidity_SDInternalRef = " & ACSkiNoConsTimeCredit.ACSkiValidity_SDInternalRef

        If GCommit Then succeed = BeginTransactionGGSDC()
        If succeed Then succeed = MDB.ExecuteQuery(LSQL)

        If GCommit Then Call EndTransactionGGSDC(succeed)

        If Not succeed Then Call GSDControlI.Error.Init(MMessage, MyDomain, Error_Renamed.EUpdateNoConsTimeCredit, GBasic.GDeclaration.EErrorLevel.ElError, "GMACSki", "UpdateNoConsTimeCredit", "", "", 0, "")
        UpdateNoConsTimeCredit = succeed
    End Function


    '    /// <summary>
    '    ///  Read a ACSkiNoConsTimeCredit 
    '    /// </summary>
    '    /// <param name="ACSkiValidity_SDInternalRef"> the Ski command Validity sd code</param>
    '    /// <param name="ACSkiNoConsTimeCredit">The time credit with no consecutive unit to read</param>
    '    /// <returns>True if the time credit was found</returns>
    '    /// <history> 
    '    /// </history>
    '    /// 11-02-12: Version Money
    Public Function FindNoConsTimeCredit(ByRef ACSkiValidity_SDInternalRef As Integer, ByRef ACSkiNoConsTimeCredit As GACSkiNoConsTimeCredit) As Boolean
        Dim LSQL As String
        Dim LResult As GBasic.GMDBResultSet = Nothing
        Dim LNumRows As Integer
        Dim succeed As Boolean = True

        LSQL = "SELECT ACSkiValidity_SDInternalRef,SDRefUnit,SDNumberOfUnit,"
        LSQL = LSQL & "SDTotalNumberOfUnit,SDHourByDay,SDEndValidity,GDailyInvoicingRate"
        LSQL = LSQL & " FROM ACSkiNoConsecutiveTimeCredit"
        LSQL = LSQL & " WHERE ACSkiValidity_SDInternalRef=" & ACSkiValidity_SDInternalRef
        ' The columns are named explicitly, so a new column in the table is not read until it is
        ' added here.
        succeed = MDB.ExecuteQueryWithResult(LSQL, LResult, LNumRows)
        If succeed Then
            If LNumRows Then
                ACSkiNoConsTimeCredit.ACSkiValidity_SDInternalRef = LResult.rdoColumns("ACSkiValidity_SDInternalRef").Value
                ACSkiNoConsTimeCredit.SDRefUnit = LResult.rdoColumns("SDRefUnit").Value
                ACSkiNoConsTimeCredit.SDNumberOfUnit = LResult.rdoColumns("SDNumberOfUnit").Value
                ACSkiNoConsTimeCredit.SDTotalNumberOfUnit = LResult.rdoColumns("SDTotalNumberOfUnit").Value
                ' SDHourByDay may be NULL in the table. In that case the object keeps whatever
                ' value it already held. The other columns are copied without a NULL test.
                If Not IsDBNull(LResult.rdoColumns("SDHourByDay").Value) Then ACSkiNoConsTimeCredit.SDHourByDay = LResult.rdoColumns("SDHourByDay").Value
                ACSkiNoConsTimeCredit.SDEndValidity = LResult.rdoColumns("SDEndValidity").Value
                Call ACSkiNoConsTimeCredit.GDailyInvoicingRate.SQLToVB(LResult.rdoColumns("GDailyInvoicingRate").Value)
            Else
                succeed = False
            End If
        End If

        ' A failed query and an empty result both record the same find-fail code.
        If Not succeed Then Call GSDControlI.Error.Init(MMessage, MyDomain, Error_Renamed.EFindNoConsTimeCredit, GBasic.GDeclaration.EErrorLevel.ElError, "GMACSki", "FindNoConsTimeCredit", "", "", 0, "")

        If Not LResult Is Nothing Then LResult.Close()

        FindNoConsTimeCredit = succeed
    End Function

    '    /// <summary>
    '    /// Add a new point credit to the DB
    '    /// </summary>
    '    /// <param name="ACSkiPointCredit">The point credit object</param>
    '    /// <param name="GCommit">Commit or not</param>
    '    /// <returns>True on success</returns>
    '    /// <history> 
    '    /// </history>
    '    /// 11-02-12: Version Money
    '    /// 
    'UPGRADE_WARNING: La restricción de tipos del parámetro 'ACSkiPointCredit' puede cambiar dentro del tiempo de ejecución. Haga clic aquí para obtener más información: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6BA9B8D2-2A32-4B6E-8D36-44949974A5B4"'
    Public Function AddNewPointCredit(ByRef ACSkiPointCredit As GACSkiPointCredit, ByRef GCommit As Boolean) As Boolean
        Dim LSQL As String
        Dim succeed As Boolean = True

        ' A point credit has no GDailyInvoicingRate column. All its values are appended as plain
        ' values, without VBtoSQL.
        LSQL = " INSERT INTO ACSkiPointCredit (ACSkiValidity_SDInternalRef,SDRefUnit,SDNumberOfUnit,"
        LSQL = LSQL & "SDNumberOfPoint,SDEndValidity)"
        LSQL = LSQL & " VALUES (" & ACSkiPointCredit.ACSkiValidity_SDInternalRef
        LSQL = LSQL & "," & ACSkiPointCredit.SDRefUnit
        LSQL = LSQL & "," & ACSkiPointCredit.SDNumberOfUnit
        LSQL = LSQL & "," & ACSkiPointCredit.SDNumberOfPoint
        LSQL = LSQL & "," & ACSkiPointCredit.SDEndValidity
        LSQL = LSQL & ")"

        If GCommit Then succeed = BeginTransactionGGSDC()
        If succeed Then succeed = MDB.ExecuteQuery(LSQL)

        If GCommit Then Call EndTransactionGGSDC(succeed)

        If Not succeed Then Call GSDControlI.Error.Init(MMessage, MyDomain, Error_Renamed.EAddNewPointCredit, GBasic.GDeclaration.EErrorLevel.ElError, "GMACSki", "AddNewPointCredit", "", "", 0, "")

        AddNewPointCredit = succeed
    End Function

    '    /// <summary>
    '    /// Update a point credit in the DB
    '    /// </summary>
    '    /// <param name="ACSkiPointCredit">The point credit object</param>
    '    /// <param name="GCommit">Commit or not</param>
    '    /// <returns>True on success</returns>
    '    /// <history> 
    '    /// </history>
    '    /// 11-02-12: Version Money
    '    /// 
    'UPGRADE_WARNING: La restricción de tipos del parámetro 'ACSkiPointCredit' puede cambiar dentro del tiempo de ejecución. Haga clic aquí para obtener más información: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6BA9B8D2-2A32-4B6E-8D36-44949974A5B4"'
    Public Function UpdatePointCredit(ByRef ACSkiPointCredit As GACSkiPointCredit, ByRef GCommit As Boolean) As Boolean
        Dim LSQL As String
        Dim succeed As Boolean = True

        LSQL = " UPDATE ACSkiPointCredit SET " _
                & " SDRefUnit = " & ACSkiPointCredit.SDRefUnit
        LSQL = LSQL & ", SDNumberOfUnit = " & ACSkiPointCredit.SDNumberOfUnit
        LSQL = LSQL & ", SDNumberOfPoint = " & ACSkiPointCredit.SDNumberOfPoint
        LSQL = LSQL & ", SDEndValidity = " & ACSkiPointCredit.SDEndValidity
        ' The match is on ACSkiValidity_SDInternalRef, so every point-credit row of that validity
        ' receives the same values.
        LSQL = LSQL & " WHERE ACSkiValidity_SDInternalRef = " & ACSkiPointCredit.ACSkiValidity_SDInternalRef

        If GCommit Then succeed = BeginTransactionGGSDC()
        If succeed Then succeed = MDB.ExecuteQuery(LSQL)

        If GCommit Then Call EndTransactionGGSDC(succeed)

        ' The error is recorded after the transaction has ended, whichever step failed.
        If Not succeed Then Call GSDControlI.Error.Init(MMessage, MyDomain, Error_Renamed.EUpdatePointCredit, GBasic.GDeclaration.EErrorLevel.ElError, "GMACSki", "UpdatePointCredit", "", "", 0, "")
        UpdatePointCredit = succeed
    End Function

End Class
