' Reads and writes ski access-control reference data in the database: multi-credit rows, customer
' types, validities, the link rows attached to both, and tickets. Every method builds a SQL string
' by concatenating property values, runs it through GGlobal.MDB, and reports success as a Boolean.
' The FindFirst/FindNext pairs share one class-level result set per table. FindFirst opens that
' set and fills the caller's object from the first row, and each FindNext advances it and refills
' the object until end of data, where the set is closed, so FindFirst must be called before its
' FindNext calls. The write methods take a GCommit flag that, when True, wraps the single
' statement in its own GGSDC transaction, and the multi-credit and FindFirst failures are recorded
' as errors under domain 11.
Option Strict Off
Option Explicit On

Imports GBasic
Imports GBasic.GDeclaration
Imports GSafe
Imports GKDLib


Partial Friend Class GMACSki

    'Properties
    Private Const MyDomain As Integer = 11

#Region "Access Intermediate data MULTICREDIT"

    ''' <summary>
    ''' Overwrites every column of the multi-credit row whose ACSkiValidity_SDInternalRef matches
    ''' the given object, and returns True when the statement (and the transaction, if one was
    ''' requested) succeeded. Only GDailyInvoicingRate passes through VBtoSQL; the other values are
    ''' appended as their plain text form.
    ''' </summary>
    Function UpdateMultiCredit(ByRef ACSkiMultiCredit As GACSkiMultiCredit, ByRef GCommit As Boolean) As Boolean

        Dim MQRY As String
        Dim MOK As Boolean

        ' MOK starts True so that, when GCommit is False, no transaction is opened and the query
        ' still runs.
        MOK = True

        ' Accès à la table Multicredit :

        MQRY = " UPDATE ACSkiMultiCredit SET " _
        & " SDRefUnit = " & ACSkiMultiCredit.SDRefUnit _
        & ", SDNumberOfUnit = " & ACSkiMultiCredit.SDNumberOfUnit _
        & ", SDNumZoneExtension = " & ACSkiMultiCredit.SDNumZoneExtension _
        & ", SDLen1 = " & ACSkiMultiCredit.SDLen1 _
        & ", SDPool1 = " & ACSkiMultiCredit.SDPool1 _
        & ", SDDays1 = " & ACSkiMultiCredit.SDDays1 _
        & ", SDInitDays1 = " & ACSkiMultiCredit.SDInitDays1 _
        & ", SDLen2 = " & ACSkiMultiCredit.SDLen2 _
        & ", SDPool2 = " & ACSkiMultiCredit.SDPool2 _
        & ", SDDays2 = " & ACSkiMultiCredit.SDDays2 _
        & ", SDInitDays2 = " & ACSkiMultiCredit.SDInitDays2 _
        & ", SDLen3 = " & ACSkiMultiCredit.SDLen3 _
        & ", SDPool3 = " & ACSkiMultiCredit.SDPool3 _
        & ", SDDays3 = " & ACSkiMultiCredit.SDDays3 _
        & ", SDInitDays3 = " & ACSkiMultiCredit.SDInitDays3 _
        & ", SDLen4 = " & ACSkiMultiCredit.SDLen4 _
        & ", SDPool4 = " & ACSkiMultiCredit.SDPool4 _
        & ", SDDays4 = " & ACSkiMultiCredit.SDDays4 _
        & ", SDInitDays4 = " & ACSkiMultiCredit.SDInitDays4 _
        & ", SDLen5 = " & ACSkiMultiCredit.SDLen5 _
        & ", SDPool5 = " & ACSkiMultiCredit.SDPool5 _
        & ", SDDays5 = " & ACSkiMultiCredit.SDDays5 _
        & ", SDInitDays5 = " & ACSkiMultiCredit.SDInitDays5 _
        & ", SDEndValidity = " & ACSkiMultiCredit.SDEndValidity _
        & ", SDUntilValidity = " & ACSkiMultiCredit.SDUntilValidity _
        & ", GDailyInvoicingRate = " & ACSkiMultiCredit.GDailyInvoicingRate.VBtoSQL _
        & " WHERE ACSkiValidity_SDInternalRef = " & ACSkiMultiCredit.ACSkiValidity_SDInternalRef


        ' With GCommit set, a failed BeginTransactionGGSDC leaves MOK False, so the update is
        ' skipped but EndTransactionGGSDC is still called with False. With GCommit clear, the
        ' caller decides when any transaction ends.
        If GCommit Then MOK = GGlobal.BeginTransactionGGSDC
        If MOK Then MOK = GGlobal.MDB.ExecuteQuery(MQRY)
        If GCommit Then Call GGlobal.EndTransactionGGSDC(MOK)

        ' On any failure an error is registered in GSDControlI with this class's domain (11), the
        ' specific error code and the class and method names, so callers need only test the
        ' returned Boolean.
        If MOK = False Then
            GGlobal.GSDControlI.Error.Init(GGlobal.MMessage, MyDomain, Error_Renamed.EUpdateMultiCredit, EErrorLevel.ElError, "GMACSki", "UpdateMultiCredit")
        End If

        UpdateMultiCredit = MOK

    End Function

    ''' <summary>
    ''' Loads the multi-credit row for one validity key into the caller's object, copying the five
    ''' Len/Pool/Days/InitDays groups and the validity settings. Returns False and registers an
    ''' error when the query fails or finds no row, and in those cases the object is left unchanged.
    ''' </summary>
    Function FindMultiCredit(ByRef ACSkiValidity_SDInternalRef As Integer, ByRef ACSkiMultiCredit As GACSkiMultiCredit) As Boolean

        Dim MQRY As String
        Dim MNbrOfRecords As Integer
        Dim MRs As GMDBResultSet
        Dim MOK As Boolean

        ' MRs is set to Nothing first so the Close guard near the end can tell whether a result
        ' set was ever returned.
        MRs = Nothing
        MOK = True

        MQRY = "SELECT ACSkiValidity_SDInternalRef,SDRefUnit,SDNumberOfUnit,SDNumZoneExtension,"
        MQRY = MQRY & "SDLen1,SDPool1,SDDays1,SDInitDays1,SDLen2,SDPool2,SDDays2,SDInitDays2,SDLen3,SDPool3,SDDays3,SDInitDays3,SDLen4,SDPool4,"
        MQRY = MQRY & "SDDays4,SDInitDays4,SDLen5,SDPool5,SDDays5,SDInitDays5,SDEndValidity,SDUntilValidity,GDailyInvoicingRate"
        MQRY = MQRY & " FROM ACSkiMultiCredit"

        MQRY = MQRY & " WHERE ACSkiValidity_SDInternalRef=" & ACSkiValidity_SDInternalRef

        MOK = GGlobal.MDB.ExecuteQueryWithResult(MQRY, MRs, MNbrOfRecords)

        If MOK = True Then
            ' MNbrOfRecords is an Integer used as a condition, which Option Strict Off allows: any
            ' nonzero count counts as True, and 0 takes the Else branch as a not-found failure.
            ' Only the current (first) row is read, even if several rows match.
            If MNbrOfRecords Then
                ' Init des variables de sorties (On, ByRef) avec RDOCOLUMNS
                ACSkiMultiCredit.ACSkiValidity_SDInternalRef = MRs.rdoColumns("ACSkiValidity_SDInternalRef").Value
                ACSkiMultiCredit.SDRefUnit = MRs.rdoColumns("SDRefUnit").Value
                ACSkiMultiCredit.SDNumberOfUnit = MRs.rdoColumns("SDNumberOfUnit").Value
                ACSkiMultiCredit.SDNumZoneExtension = MRs.rdoColumns("SDNumZoneExtension").Value

                ACSkiMultiCredit.SDLen1 = MRs.rdoColumns("SDLen1").Value
                ACSkiMultiCredit.SDPool1 = MRs.rdoColumns("SDPool1").Value
                ACSkiMultiCredit.SDDays1 = MRs.rdoColumns("SDDays1").Value
                ACSkiMultiCredit.SDInitDays1 = MRs.rdoColumns("SDInitDays1").Value

                ACSkiMultiCredit.SDLen2 = MRs.rdoColumns("SDLen2").Value
                ACSkiMultiCredit.SDPool2 = MRs.rdoColumns("SDPool2").Value
                ACSkiMultiCredit.SDDays2 = MRs.rdoColumns("SDDays2").Value
                ACSkiMultiCredit.SDInitDays2 = MRs.rdoColumns("SDInitDays2").Value

                ACSkiMultiCredit.SDLen3 = MRs.rdoColumns("SDLen3").Value
                ACSkiMultiCredit.SDPool3 = MRs.rdoColumns("SDPool3").Value
                ACSkiMultiCredit.SDDays3 = MRs.rdoColumns("SDDays3").Value
                ACSkiMultiCredit.SDInitDays3 = MRs.rdoColumns("SDInitDays3").Value

                ACSkiMultiCredit.SDLen4 = MRs.rdoColumns("SDLen4").Value
                ACSkiMultiCredit.SDPool4 = MRs.rdoColumns("SDPool4").Value
                ACSkiMultiCredit.SDDays4 = MRs.rdoColumns("SDDays4").Value
                ACSkiMultiCredit.SDInitDays4 = MRs.rdoColumns("SDInitDays4").Value

                ACSkiMultiCredit.SDLen5 = MRs.rdoColumns("SDLen5").Value
                ACSkiMultiCredit.SDPool5 = MRs.rdoColumns("SDPool5").Value
                ACSkiMultiCredit.SDDays5 = MRs.rdoColumns("SDDays5").Value
                ACSkiMultiCredit.SDInitDays5 = MRs.rdoColumns("SDInitDays5").Value
                ' The two stored integers are cast directly to the ESDEndValidity and
                ' ESDUntilValidity enumerations, and such a cast accepts a value even when it has
                ' no named member.
                ACSkiMultiCredit.SDEndValidity = CType(MRs.rdoColumns("SDEndValidity").Value, ESDEndValidity)
                ACSkiMultiCredit.SDUntilValidity = CType(MRs.rdoColumns("SDUntilValidity").Value, ESDUntilValidity)
                ' GDailyInvoicingRate converts the raw column value through SQLToVB, the
                ' counterpart of the VBtoSQL used when writing in UpdateMultiCredit.
                ACSkiMultiCredit.GDailyInvoicingRate.SQLToVB(MRs.rdoColumns("GDailyInvoicingRate").Value)
            Else
                MOK = False
            End If
        End If

        If MOK = False Then
            GGlobal.GSDControlI.Error.Init(GGlobal.MMessage, MyDomain, Error_Renamed.EFindMultiCredit, EErrorLevel.ElError, "GMACSki", "FindMultiCredit")

        End If

        ' The result set is closed on every path, whether success, empty or error, as long as one
        ' was returned.
        If MRs IsNot Nothing Then
            MRs.Close()
        End If

        FindMultiCredit = MOK

    End Function

#End Region

#Region "Find the first and Next Customer Type"
    '----------------------------------------------------------------------------------------------------
    Function FindFirstCustomerType(ByRef SDDomainCode As Short, ByRef ACSkiCustomerType As GACSkiCustomerType) As Boolean
        '----------------------------------------------------------------------------------------------------

        Dim MQry As String
        ' Opens the shared CustomerTypeResult on all ACSkiCustomerType rows of one domain and
        ' fills the caller's object from the first row. FindNextCustomerType then walks the
        ' remaining rows of that same set.
        Dim MNbrOfRecords As Integer

        FindFirstCustomerType = True

        'Query creation
        MQry = "SELECT * FROM ACSkiCustomerType" _
        & " WHERE SDDomainCode=" & SDDomainCode

        'Query execution
        FindFirstCustomerType = GGlobal.MDB.ExecuteQueryWithResult(MQry, CustomerTypeResult, MNbrOfRecords)

        ' With no rows the set is closed at once and the call fails, so FindNextCustomerType must
        ' not follow a False result. The IsNot Nothing test covers a query that returned no result
        ' set at all.
        If (MNbrOfRecords = 0) And (CustomerTypeResult IsNot Nothing) Then
            CustomerTypeResult.Close()
            FindFirstCustomerType = False
        End If

        If FindFirstCustomerType Then
            InitCustomerType(CustomerTypeResult, ACSkiCustomerType)
        End If

        ' An empty domain and a failed query both end here and register the same
        ' EFindFirstCustomerType error.
        If FindFirstCustomerType = False Then
            GGlobal.GSDControlI.Error.Init(GGlobal.MMessage, MyDomain, Error_Renamed.EFindFirstCustomerType, EErrorLevel.ElError, "GMACSki", "FindFirstCustomerType")
        End If

    End Function
    '----------------------------------------------------------------------------------------------------
    Function FindNextCustomerType(ByRef ACSkiCustomerType As GACSkiCustomerType) As Boolean
        '----------------------------------------------------------------------------------------------------
        FindNextCustomerType = True
        ' Advances before reading, so the row already delivered by FindFirstCustomerType is not
        ' returned twice. Reaching EOF closes the shared set and returns False without changing
        ' the caller's object or registering an error, which marks the normal end of the walk.
        CustomerTypeResult.MoveNext()
        If (CustomerTypeResult.EOF) Then
            FindNextCustomerType = False
            CustomerTypeResult.Close()
        End If
        If FindNextCustomerType Then
            InitCustomerType(CustomerTypeResult, ACSkiCustomerType)
        End If
    End Function
    '----------------------------------------------------------------------------------------------------
    Private Sub InitCustomerType(myResult As GMDBResultSet, ACSkiCustomerType As GACSkiCustomerType)
        '----------------------------------------------------------------------------------------------------
        ACSkiCustomerType.SDInternalRef = myResult.rdoColumns("SDInternalRef").Value
        ' Copies the current row of whichever result set is passed in. Codes and labels go through
        ' their own SQLToVB conversions, while UserType is built by GBIntNullable.SQLToVB from the
        ' column object itself rather than its Value.
        ACSkiCustomerType.SDDomainCode = myResult.rdoColumns("SDDomainCode").Value
        ACSkiCustomerType.SDCode.SQLToVB(myResult.rdoColumns("SDCode").Value)
        ACSkiCustomerType.SDRightCode = myResult.rdoColumns("SDRightCode").Value
        ACSkiCustomerType.SDLabel.SQLToVB(myResult.rdoColumns("SDLabel").Value)
        ACSkiCustomerType.UserType = GBIntNullable.SQLToVB(myResult.rdoColumns("UserType"))
    End Sub
#End Region


#Region "Find the first and next Validity"
    '----------------------------------------------------------------------------------------------------
    Function FindFirstValidity(ACSkiValidity As GACSkiValidity, Optional SDDomainCode As Short = 0, Optional SDLawControl As ELawControl = ELawControl.ELCEmpty) As Boolean
        '----------------------------------------------------------------------------------------------------

        Dim MQry As String
        ' Opens the shared ValidityResult on ACSkiValidity, optionally filtered by domain and law
        ' control, and fills the caller's object from the first row. A zero domain and ELCEmpty
        ' each mean no filter on that column, so a call with neither returns every validity.
        Dim MNbrOfRecords As Integer

        ' OneParamYet records whether WHERE has already been written, so the second condition is
        ' joined with AND instead of opening a new WHERE. For example, domain 3 with a law control
        ' gives " WHERE SDDomainCode=3 AND SDLawControl=...", while a law control alone gives "
        ' WHERE SDLawControl=...".
        Dim OneParamYet As Boolean
        OneParamYet = False
        FindFirstValidity = True

        'Query creation
        MQry = "SELECT SDInternalRef,SDDomainCode,SDCode,SDCodeBis,SDLeftCode,SDLabel,"
        MQry = MQry & "SDLawControl,SDDeposit,SDHourPeriod"
        MQry = MQry & " FROM ACSkiValidity"

        If SDDomainCode <> 0 Then
            MQry = MQry & " WHERE SDDomainCode=" & SDDomainCode
            OneParamYet = True
        End If

        If SDLawControl <> ELawControl.ELCEmpty Then
            If OneParamYet Then
                MQry = MQry & " AND "
            Else
                MQry = MQry & " WHERE "
            End If
            MQry = MQry & "SDLawControl=" & SDLawControl
        End If

        'Query execution

        FindFirstValidity = GGlobal.MDB.ExecuteQueryWithResult(MQry, ValidityResult, MNbrOfRecords)

        ' Same empty-result handling as for customer types: the set is closed, False is returned,
        ' and an EFindFirstValidity error is then registered.
        If (MNbrOfRecords = 0) And (ValidityResult IsNot Nothing) Then
            ValidityResult.Close()
            FindFirstValidity = False
        End If

        If FindFirstValidity Then
            InitValidity(ACSkiValidity)
        End If

        If FindFirstValidity = False Then
            GGlobal.GSDControlI.Error.Init(GGlobal.MMessage, MyDomain, Error_Renamed.EFindFirstValidity, EErrorLevel.ElError, "GMACSki", "FindFirstValidity")
        End If

    End Function
    '----------------------------------------------------------------------------------------------------
    Function FindNextValidity(ByRef ACSkiValidity As GACSkiValidity) As Boolean
        '----------------------------------------------------------------------------------------------------
        FindNextValidity = True
        ' Same pattern as FindNextCustomerType: move first, then either close at EOF and return
        ' False, or refill the object from the new current row.
        ValidityResult.MoveNext()
        If (ValidityResult.EOF) Then
            FindNextValidity = False
            ValidityResult.Close()
        End If
        If FindNextValidity Then
            InitValidity(ACSkiValidity)
        End If
    End Function
    '----------------------------------------------------------------------------------------------------
    Private Sub InitValidity(ByRef ACSkiValidity As GACSkiValidity)
        '----------------------------------------------------------------------------------------------------
        ACSkiValidity.SDInternalRef = ValidityResult.rdoColumns("SDInternalRef").Value
        ' Unlike InitCustomerType, this reads directly from the shared ValidityResult, so it
        ' depends on that set being open and positioned on a row.
        ACSkiValidity.SDDomainCode = ValidityResult.rdoColumns("SDDomainCode").Value
        ACSkiValidity.SDCode.SQLToVB(ValidityResult.rdoColumns("SDCode").Value)
        ACSkiValidity.SDCodeBis.SQLToVB(ValidityResult.rdoColumns("SDCodeBis").Value)
        ACSkiValidity.SDLeftCode = ValidityResult.rdoColumns("SDLeftCode").Value
        ACSkiValidity.SDLabel.SQLToVB(ValidityResult.rdoColumns("SDLabel").Value)
        ACSkiValidity.SDLawControl = ValidityResult.rdoColumns("SDLawControl").Value
        ' 0 maps to ESDDNoPermit, and any other value, for example 1 or -1, maps to ESDDPermit.
        ACSkiValidity.SDDeposit = IIf(ValidityResult.rdoColumns("SDDeposit").Value = 0, ESDDeposit.ESDDNoPermit, ESDDeposit.ESDDPermit)
        ' SDHourPeriod is the last column in FindFirstValidity's explicit SELECT list, and any
        ' column read here must also appear in that list, since the query does not use SELECT *.
        ACSkiValidity.SDHourPeriod = ValidityResult.rdoColumns("SDHourPeriod").Value

    End Sub
#End Region

#Region "GACSkiCustomerTypeLink : Access to table ACSkiCustomerTypeLink"
    '----------------------------------------------------------------------------------------------------
    Function FindFirstCustomerTypeLink(SDDomainCode As Short, ByRef ACSkiCustomerTypeLink As GACSkiCustomerTypeLink) As Boolean
        '----------------------------------------------------------------------------------------------------
        Dim MQRY As String
        ' Opens the shared CustomerTypeLinkResult on every link row whose customer type belongs to
        ' the given domain, and fills the caller's object from the first row.
        Dim MNbrOfRecords As Integer

        FindFirstCustomerTypeLink = True

        'Query creation 
        MQRY = "SELECT ACSkiCustomerTypeLink.* FROM ACSkiCustomerTypeLink,ACSkiCustomerType"
        ' The join matches the link's ACSkiCustomerType_SDInternalRef to the customer type's
        ' SDInternalRef and filters on the customer type's domain. Only the link table's columns
        ' are returned, through ACSkiCustomerTypeLink.*.
        MQRY = MQRY & " WHERE ACSkiCustomerType_SDinternalRef=SDInternalRef"
        MQRY = MQRY & " AND SDDomainCode=" & SDDomainCode

        'Query execution
        FindFirstCustomerTypeLink = GGlobal.MDB.ExecuteQueryWithResult(MQRY, CustomerTypeLinkResult, MNbrOfRecords)

        ' An empty result closes the set and fails with an EFindFirstCustomerTypeLink error, as in
        ' the other FindFirst methods.
        If (MNbrOfRecords = 0) And (CustomerTypeLinkResult IsNot Nothing) Then
            CustomerTypeLinkResult.Close()
            FindFirstCustomerTypeLink = False
        End If

        If FindFirstCustomerTypeLink Then
            InitCustomerTypeLink(ACSkiCustomerTypeLink, CustomerTypeLinkResult)
        End If

        If FindFirstCustomerTypeLink = False Then
            GGlobal.GSDControlI.Error.Init(GGlobal.MMessage, MyDomain, Error_Renamed.EFindFirstCustomerTypeLink, EErrorLevel.ElError, "GMACSki", "FindFirstCustomerTypeLink")
        End If
    End Function
    '----------------------------------------------------------------------------------------------------
    Function FindNextCustomerTypeLink(ByRef ACSkiCustomerTypeLink As GACSkiCustomerTypeLink) As Boolean
        '----------------------------------------------------------------------------------------------------
        FindNextCustomerTypeLink = True
        ' Moves to the next link row. At EOF it closes the shared set and returns False; otherwise
        ' it refills the caller's object.
        CustomerTypeLinkResult.MoveNext()
        If CustomerTypeLinkResult.EOF Then
            FindNextCustomerTypeLink = False
            CustomerTypeLinkResult.Close()
        End If
        If FindNextCustomerTypeLink Then
            InitCustomerTypeLink(ACSkiCustomerTypeLink, CustomerTypeLinkResult)
        End If
    End Function
    '----------------------------------------------------------------------------------------------------
    Function GetAllCustomerTypeLink(ACSkiCustomerType As GACSkiCustomerType, ACSkiCustomerTypeLinks As GCollectionGACSkiCustomerTypeLink) As Boolean
        '----------------------------------------------------------------------------------------------------
        Dim SQLQuery As String
        ' Uses a local result set rather than CustomerTypeLinkResult, so it can run in the middle
        ' of a FindFirst/FindNext walk without moving it. Rows for the given customer type are
        ' appended to the caller's collection, which is not cleared first, and finding no matching
        ' row still returns True with nothing added.
        Dim myResult As GMDBResultSet = Nothing

        'Query creation        
        SQLQuery = "SELECT * FROM ACSkiCustomerTypeLink WHERE ACSkiCustomerType_SDInternalRef=" & ACSkiCustomerType.SDInternalRef

        ' A failed query returns False at once, registers no error and leaves the collection
        ' unchanged. The loop and Close are therefore reached only on success.
        If Not GGlobal.MDB.ExecuteQueryWithResultNoNbr(SQLQuery, myResult) Then
            GetAllCustomerTypeLink = False
            Exit Function
        End If
        While (Not myResult.EOF)
            ' A fresh object is created on each pass of the loop, so every collection entry holds
            ' its own row.
            Dim ACSkiCustomerTypeLink As New GACSkiCustomerTypeLink
            InitCustomerTypeLink(ACSkiCustomerTypeLink, myResult)
            ACSkiCustomerTypeLinks.Add(ACSkiCustomerTypeLink)
            myResult.MoveNext()
        End While
        myResult.Close()

        GetAllCustomerTypeLink = True
    End Function
    '----------------------------------------------------------------------------------------------------
    Private Sub InitCustomerTypeLink(ByRef ACSkiCustomerTypeLink As GACSkiCustomerTypeLink, Result As GMDBResultSet)
        '----------------------------------------------------------------------------------------------------
        ACSkiCustomerTypeLink.InternalRef = Result.rdoColumns("InternalRef").Value
        ' Serves both the FindFirst/FindNext pair and GetAllCustomerTypeLink, taking the result
        ' set as a parameter so it reads whichever set is positioned on the wanted row. Each code
        ' column, including the company codes and GMoreInfo_Value, passes through its own SQLToVB
        ' conversion.
        ACSkiCustomerTypeLink.ACSkiCustomerType_SDInternalRef = Result.rdoColumns("ACSkiCustomerType_SDInternalRef").Value
        ACSkiCustomerTypeLink.GContractCustomer_Code.SQLToVB(Result.rdoColumns("GContractCustomer_Code").Value)
        ACSkiCustomerTypeLink.GContractCustomer_CompanyCode.SQLToVB(Result.rdoColumns("GContractCustomer_CompanyCode").Value)
        ACSkiCustomerTypeLink.GPriceGroup_Code.SQLToVB(Result.rdoColumns("GPriceGroup_Code").Value)
        ACSkiCustomerTypeLink.GPriceGroup_CompanyCode.SQLToVB(Result.rdoColumns("GPriceGroup_CompanyCode").Value)
        ACSkiCustomerTypeLink.GProductType_Code.SQLToVB(Result.rdoColumns("GProductType_Code").Value)
        ACSkiCustomerTypeLink.GProductType_CompanyCode.SQLToVB(Result.rdoColumns("GProductType_CompanyCode").Value)
        ACSkiCustomerTypeLink.GCustomerType_Code.SQLToVB(Result.rdoColumns("GCustomerType_Code").Value)
        ACSkiCustomerTypeLink.GCustomerType_CompanyCode.SQLToVB(Result.rdoColumns("GCustomerType_CompanyCode").Value)
        ACSkiCustomerTypeLink.GMoreInfo_Code.SQLToVB(Result.rdoColumns("GMoreInfo_Code").Value)
        ACSkiCustomerTypeLink.GMoreInfo_CompanyCode.SQLToVB(Result.rdoColumns("GMoreInfo_CompanyCode").Value)
        ACSkiCustomerTypeLink.GMoreInfo_Value.SQLToVB(Result.rdoColumns("GMoreInfo_Value").Value)
    End Sub
#End Region

#Region "GACSkiValidityLink : Access to table ACSkiValidityLink"
    '----------------------------------------------------------------------------------------------------
    Function FindFirstValidityLink(SDDomainCode As Short, ByRef ACSkiValidityLink As GACSkiValidityLink) As Boolean
        '----------------------------------------------------------------------------------------------------
        Dim MQRY As String
        ' Performs the same walk as for customer-type links, here over ACSkiValidityLink rows
        ' joined to validities of the given domain. The rows are held in the shared
        ' ValidityLinkResult and copied by InitACSkiValidityLink.
        Dim MNbrOfRecords As Integer

        FindFirstValidityLink = True

        'Query creation 
        MQRY = "SELECT ACSkiValidityLink.* FROM ACSkiValidityLink,ACSkiValidity"
        ' The join keeps only link rows whose validity belongs to SDDomainCode, and the result
        ' carries link columns only.
        MQRY = MQRY & " WHERE ACSkiValidity_SDInternalRef=SDInternalRef"
        MQRY = MQRY & " AND SDDomainCode=" & SDDomainCode

        'Query execution
        FindFirstValidityLink = GGlobal.MDB.ExecuteQueryWithResult(MQRY, ValidityLinkResult, MNbrOfRecords)

        ' No matching row closes the set and returns False with an EFindFirstValidityLink error.
        If (MNbrOfRecords = 0) And (ValidityLinkResult IsNot Nothing) Then
            ValidityLinkResult.Close()
            FindFirstValidityLink = False
        End If

        If FindFirstValidityLink Then
            InitACSkiValidityLink(ACSkiValidityLink, ValidityLinkResult)
        End If

        If FindFirstValidityLink = False Then
            GGlobal.GSDControlI.Error.Init(GGlobal.MMessage, MyDomain, Error_Renamed.EFindFirstValidityLink, EErrorLevel.ElError, "GMACSki", "FindFirstValidityLink")
        End If
    End Function
    '----------------------------------------------------------------------------------------------------
    Function FindNextValidityLink(ByRef ACSkiValidityLink As GACSkiValidityLink) As Boolean
        '----------------------------------------------------------------------------------------------------
        FindNextValidityLink = True
        ' Move-then-read, because the first row came from FindFirstValidityLink; EOF closes the
        ' shared set and ends the walk with False.
        ValidityLinkResult.MoveNext()
        If ValidityLinkResult.EOF Then
            FindNextValidityLink = False
            ValidityLinkResult.Close()
        End If
        If FindNextValidityLink Then
            InitACSkiValidityLink(ACSkiValidityLink, ValidityLinkResult)
        End If
    End Function
    '----------------------------------------------------------------------------------------------------
    Function GetAllValidityLink(ACSkiValidity As GACSkiValidity, ACSkiValidityLinks As GCollectionGACSkiValidityLink) As Boolean
        '----------------------------------------------------------------------------------------------------
        Dim SQLQuery As String
        ' Collects every link of one validity into the caller's collection through a local result
        ' set, independent of ValidityLinkResult. Existing entries are kept, and an empty result
        ' still returns True.
        Dim myResult As GMDBResultSet = Nothing

        'Query creation        
        SQLQuery = "SELECT * FROM ACSkiValidityLink WHERE ACSkiValidity_SDInternalRef=" & ACSkiValidity.SDInternalRef

        ' A failed query returns False without registering an error and without touching the
        ' collection.
        If Not GGlobal.MDB.ExecuteQueryWithResultNoNbr(SQLQuery, myResult) Then
            GetAllValidityLink = False
            Exit Function
        End If
        While (Not myResult.EOF)
            Dim ACSkiValidityLink As New GACSkiValidityLink
            InitACSkiValidityLink(ACSkiValidityLink, myResult)
            ACSkiValidityLinks.Add(ACSkiValidityLink)
            myResult.MoveNext()
        End While
        myResult.Close()
        GetAllValidityLink = True
    End Function
#End Region

#Region "Access to table ACSkiTicket"
    '----------------------------------------------------------------------------------------------------
    Function AddNewTicket(ByRef ACSkiTicket As GACSkiTicket, ByRef GCommit As Boolean) As Boolean
        '----------------------------------------------------------------------------------------------------
        Dim SQLQuery As String
        ' Inserts one ACSkiTicket row whose key SDInternalRef comes from the caller's object and
        ' is not generated here. Returns the execution result; unlike the multi-credit methods, no
        ' error is registered on failure, so reporting is left to the caller.
        Dim Res As Boolean = True

        'Query creation

        SQLQuery = " INSERT INTO ACSkiTicket (SDInternalRef,ACSkiCustomerType_SDInternalRef," _
        & "ACSkiValidity_SDInternalRef,SDEmiterDomain,GCodeType,ACSkiPeriodGroup_SDInternalRef,TicketId,DepotTicketId,RestrictionId)"

        ' Values are appended in the same order as the column list above. The four optional
        ' references go through VBtoSQL to take their SQL literal form, while the other values are
        ' appended as plain text.
        SQLQuery = SQLQuery & " VALUES (" & ACSkiTicket.SDInternalRef
        SQLQuery = SQLQuery & "," & ACSkiTicket.ACSkiCustomerType_SDInternalRef
        SQLQuery = SQLQuery & "," & ACSkiTicket.ACSkiValidity_SDInternalRef
        SQLQuery = SQLQuery & "," & ACSkiTicket.SDEmiterDomain
        SQLQuery = SQLQuery & "," & ACSkiTicket.GCodeType
        SQLQuery = SQLQuery & "," & ACSkiTicket.ACSkiPeriodGroup_SDInternalRef.VBtoSQL
        SQLQuery = SQLQuery & "," & ACSkiTicket.TicketId.VBtoSQL
        SQLQuery = SQLQuery & "," & ACSkiTicket.DepotTicketId.VBtoSQL
        SQLQuery = SQLQuery & "," & ACSkiTicket.RestrictionId.VBtoSQL
        SQLQuery = SQLQuery & ")"

        ' Same transaction handling as UpdateMultiCredit: with GCommit True the insert runs in its
        ' own transaction, which is ended with the outcome, and a failed start skips the insert.
        If GCommit Then Res = GGlobal.BeginTransactionGGSDC
        If Res Then Res = GGlobal.MDB.ExecuteQuery(SQLQuery)
        If GCommit Then Call GGlobal.EndTransactionGGSDC(Res)

        AddNewTicket = Res

    End Function
    '----------------------------------------------------------------------------------------------------
    Function UpdateTicket(ByRef ACSkiTicket As GACSkiTicket, ByRef GCommit As Boolean) As Boolean
        '----------------------------------------------------------------------------------------------------
        Dim SQLQuery As String
        ' Rewrites every non-key column of the ticket identified by SDInternalRef with the
        ' object's current values, so the object must carry all fields and not only the changed
        ' ones.
        Dim Res As Boolean = True

        'Query creation
        SQLQuery = " UPDATE ACSkiTicket SET "
        SQLQuery = SQLQuery & " ACSkiCustomerType_SDInternalRef=" & ACSkiTicket.ACSkiCustomerType_SDInternalRef
        SQLQuery = SQLQuery & ",ACSkiValidity_SDInternalRef=" & ACSkiTicket.ACSkiValidity_SDInternalRef
        SQLQuery = SQLQuery & ",SDEmiterDomain=" & ACSkiTicket.SDEmiterDomain
        SQLQuery = SQLQuery & ",GCodeType=" & ACSkiTicket.GCodeType
        SQLQuery = SQLQuery & ",ACSkiPeriodGroup_SDInternalRef=" & ACSkiTicket.ACSkiPeriodGroup_SDInternalRef.VBtoSQL
        SQLQuery = SQLQuery & ",TicketId=" & ACSkiTicket.TicketId.VBtoSQL
        SQLQuery = SQLQuery & ",DepotTicketId=" & ACSkiTicket.DepotTicketId.VBtoSQL
        SQLQuery = SQLQuery & ",RestrictionId=" & ACSkiTicket.RestrictionId.VBtoSQL
        ' The key appears only in the WHERE clause and is never itself updated.
        SQLQuery = SQLQuery & " WHERE SDInternalRef = " & ACSkiTicket.SDInternalRef

        ' Begin, execute and end follow the same GCommit rule as the other writes, and no error is
        ' registered here on failure.
        If GCommit Then Res = GGlobal.BeginTransactionGGSDC
        If Res Then Res = GGlobal.MDB.ExecuteQuery(SQLQuery)
        If GCommit Then Call GGlobal.EndTransactionGGSDC(Res)

        UpdateTicket = Res

    End Function

    '----------------------------------------------------------------------------------------------------
    Function DeleteTicket(ByRef ACSkiTicket As GACSkiTicket, ByRef GCommit As Boolean) As Boolean
        '----------------------------------------------------------------------------------------------------
        Dim SQLQuery As String
        ' Deletes the ticket row with the object's SDInternalRef, which is the only value read
        ' from the object.
        Dim Res As Boolean = True

        'Query creation 
        SQLQuery = " DELETE FROM ACSkiTicket"
        SQLQuery = SQLQuery & " WHERE SDInternalRef=" & ACSkiTicket.SDInternalRef

        ' With GCommit True the delete is its own transaction, ended with its outcome; otherwise
        ' the caller decides when any transaction ends.
        If GCommit Then Res = GGlobal.BeginTransactionGGSDC
        If Res Then Res = GGlobal.MDB.ExecuteQuery(SQLQuery)
        If GCommit Then Call GGlobal.EndTransactionGGSDC(Res)
        DeleteTicket = Res

    End Function
#End Region

End Class
