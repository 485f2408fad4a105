' Data-access routines for the ACSki tables, plus the error codes they report, all working through
' the shared GGlobal.MDB connection. Each routine builds its SQL by string concatenation and runs
' it with ExecuteQuery for writes or ExecuteQueryWithResult for reads. When GCommit is True, a
' write wraps itself in BeginTransactionGGSDC/EndTransactionGGSDC; when False, the caller must
' already own the transaction. Readers fill ByRef objects from the result set, then close it.
' Several of them log failures through GSDControlI.Error.Init with a code from Error_Renamed. The
' OCC routines look tickets up by TicketId or DepotTicketId and then load the linked customer
' type, validity and domain.
Option Strict Off
Option Explicit On

Imports System
Imports GBasic
Imports GData
Imports GSDControl.GGlobal

Partial Friend Class GMACSki
	
	
    ''' <summary>
    ''' Codes passed to Error.Init. Members count up from 0, and each explicit value restarts the
    ''' count, so EAddNewCompany=0, EDeleteCompany=1 and EFindCompany=2. Further down,
    ''' EFindTicketCodeStandard works out to 84 and EAddNewDomainLinks to 85. Inserting or
    ''' reordering a member renumbers every implicit member after it, up to the next explicit value.
    ''' </summary>
    Private Enum Error_Renamed
        EAddNewCompany

        EDeleteCompany

        EFindCompany


        ''' <summary>
        ''' The explicit 6 leaves 3 to 5 unused. EDeleteCustomerType and EFindCustomerType then
        ''' become 7 and 8, and 9 is skipped before EUpdateValidity=10.
        ''' </summary>
        EUpdateCustomerType = 6


        EDeleteCustomerType


        EFindCustomerType

        EUpdateValidity = 10


        EDeleteValidity


        EFindValidity


        EAddNewCustomerTypeLink


        EUpdateCustomerTypeLink


        EDeleteCustomerTypeLink


        EFindCustomerTypeLink

        EAddNewValidityLink


        EUpdateValidityLink


        EDeleteValidityLink


        EFindValidityLink

        EAddNewTimeCredit


        EUpdateTimeCredit


        EDeleteTimeCredit


        EFindTimeCredit

        EAddNewNoConsTimeCredit


        EUpdateNoConsTimeCredit


        EDeleteNoConsTimeCredit


        EFindNoConsTimeCredit

        EAddNewPointCredit


        EUpdatePointCredit


        EDeletePointCredit


        EFindPointCredit


        ''' <summary>
        ''' EFindPointCredit counts to 32, so 33 and 34 are skipped here.
        ''' </summary>
        EFindFirstCustomerType = 35


        EFindFirstValidity


        EFindFirstCustomerTypeLink


        EFindFirstValidityLink

        EAddNewTicket


        EUpdateTicket


        EDeleteTicket


        EFindTicket


        EFindFirstTicket

        EAddNewBarCode


        EUpdateBarCode


        EDeleteBarCode


        EFindFirstBarCode


        ''' <summary>
        ''' EFindFirstBarCode counts to 47, so 48 and 49 are unused.
        ''' </summary>
        EDeleteAllBarCode = 50


        EFindFirstCompany


        EDeleteWithLinkCustomerType


        EDeleteWithLinkValidity


        EDomainIsExist


        EDeleteAllDomain

        EAddNewHourCredit


        EUpdateHourCredit


        EFindHourCredit


        EAddNewSectionCredit


        EUpdateSectionCredit


        EFindSectionCredit


        EAddNewMultiCredit


        EUpdateMultiCredit


        EFindMultiCredit


        EFindLabelTicket


        EFindSection


        EDeleteAllSection


        EAddNewSection


        EFindOneDomain


        EAddNewFreeTimeCredit


        EUpdateFreeTimeCredit


        EFindFreeTimeCredit


        EAddNewTicketCodeFreetime


        EUpdateTicketCodeFreetime


        EDeleteTicketCodeFreetime


        EFindTicketCodeFreetime


        EAddNewTicketCodeTemposki


        EUpdateTicketCodeTemposki


        EDeleteTicketCodeTemposki


        EFindTicketCodeTemposki


        EAddNewTicketCodeStandard


        EUpdateTicketCodeStandard


        EDeleteTicketCodeStandard


        EFindTicketCodeStandard


        EAddNewDomainLinks


        EDeleteDomainLinks


        EFindDomainLinks


        EFindFirstDomainLinksByParent


        EFindFirstDomainLinksByChild


        ''' <summary>
        ''' The implicit count already reaches 89 on the line above, so 90 here continues the
        ''' sequence without a gap.
        ''' </summary>
        EFindFirstDomainLinks = 90


        ''' <summary>
        ''' Jumps from 90 to 94, leaving 91 to 93 unused. This is the code logged by the
        ''' FindChipTypeByCompany method below.
        ''' </summary>
        FindChipTypeByCompany = 94


    End Enum
	
	''' <summary>
	''' Loads the single ACSkiTicketCodeStandard row keyed by SDInternalRef into the ByRef object.
	''' Only the first row of the result is read.
	''' </summary>
	Public Function FindTicketCodeStandard(ByRef SDInternalRef As Integer, ByRef ACSkiTicketCodeStandard As GACSkiTicketCodeStandard) As Boolean
		Dim SQLQuery As String
		Dim rsTemp As GMDBResultSet
		Dim NbRows As Integer
		
		SQLQuery = "SELECT *"
		SQLQuery = SQLQuery & " FROM ACSkiTicketCodeStandard"
		SQLQuery = SQLQuery & " WHERE SDInternalRef=" & SDInternalRef
		' Success needs both a working query and at least one row, since NbRows receives the
		' row count; zero rows returns False and logs an error.
		FindTicketCodeStandard = GGlobal.MDB.ExecuteQueryWithResult(SQLQuery, rsTemp, NbRows) And NbRows > 0
		
		If FindTicketCodeStandard Then
			ACSkiTicketCodeStandard.SDInternalRef = SDInternalRef
			' Null enum columns fall back to fixed defaults: ESCTNone here, ESEVKeepOriginal for
			' EndValidity and ESCTUseValidity for CreditType.
			If Not IsDBNull(rsTemp.rdoColumns("CodeType").Value) Then ACSkiTicketCodeStandard.CodeType = rsTemp.rdoColumns("CodeType").Value Else ACSkiTicketCodeStandard.CodeType = GACSkiTicketCodeStandard.EStandardCodeType.ESCTNone
			' These flag fields convert themselves through SQLToVB, and are given the database
			' base type. CreditRatio further down is converted without it.
			ACSkiTicketCodeStandard.NoExpandable.SQLToVB(rsTemp.rdoColumns("NoExpandable"), GGlobal.MDB.BaseType)
			ACSkiTicketCodeStandard.CheckCustomerCategory.SQLToVB(rsTemp.rdoColumns("CheckCustomerCategory"), GGlobal.MDB.BaseType)
			ACSkiTicketCodeStandard.CheckValidity.SQLToVB(rsTemp.rdoColumns("CheckValidity"), GGlobal.MDB.BaseType)
			ACSkiTicketCodeStandard.CheckNotValidTicket.SQLToVB(rsTemp.rdoColumns("CheckNotValidTicket"), GGlobal.MDB.BaseType)
			ACSkiTicketCodeStandard.KeepOriginalTicketCode.SQLToVB(rsTemp.rdoColumns("KeepOriginalTicketCode"), GGlobal.MDB.BaseType)
			If Not IsDBNull(rsTemp.rdoColumns("EndValidity").Value) Then ACSkiTicketCodeStandard.EndValidity = rsTemp.rdoColumns("EndValidity").Value Else ACSkiTicketCodeStandard.EndValidity = GACSkiTicketCodeStandard.EStandardEndValidity.ESEVKeepOriginal
			If Not IsDBNull(rsTemp.rdoColumns("CreditType").Value) Then ACSkiTicketCodeStandard.CreditType = rsTemp.rdoColumns("CreditType").Value Else ACSkiTicketCodeStandard.CreditType = GACSkiTicketCodeStandard.EStandardCreditType.ESCTUseValidity
			ACSkiTicketCodeStandard.CreditRatio.SQLToVB(rsTemp.rdoColumns("CreditRatio"))
			ACSkiTicketCodeStandard.DeleteIfEmpty.SQLToVB(rsTemp.rdoColumns("DeleteIfEmpty"), GGlobal.MDB.BaseType)
		End If
		
		If Not FindTicketCodeStandard Then
			GGlobal.GSDControlI.Error.Init(GGlobal.MMessage, MyDomain, GMACSki.Error_Renamed.EFindTicketCodeStandard, GBasic.GDeclaration.EErrorLevel.ElError, "GMACSki", "FindTicketCodeStandard", "", "", 0, "")
		End If
		
		' Runs whether or not the lookup succeeded, because a query that returned zero rows can
		' still leave an open result set.
		If Not rsTemp Is Nothing Then
			rsTemp.Close()
		End If
		
	End Function
	
	''' <summary>
	''' Inserts one parent/child domain-code pair into ACSkiDomainLinks. Both codes are converted
	''' with CInt, so they must be numeric.
	''' </summary>
	Public Function AddNewDomainLinks(ByRef ACSkiDomainLinks As GACSkiDomainLinks, ByRef GCommit As Boolean) As Boolean
		Dim SQLQuery As String
		Dim Result As Boolean
		
		Result = True
		
        SQLQuery = "INSERT INTO ACSkiDomainLinks (SDDomainCodeParent,SDDomainCodeChild)"
        SQLQuery = SQLQuery & " VALUES (" & CInt(ACSkiDomainLinks.SDDomainCodeParent)
        SQLQuery = SQLQuery & "," & CInt(ACSkiDomainLinks.SDDomainCodeChild)
		SQLQuery = SQLQuery & ")"
		
		' With GCommit False, no transaction is opened or ended here, and the insert joins
		' whatever transaction the caller holds.
		If GCommit Then
			Result = GGlobal.BeginTransactionGGSDC
		End If
		
		' If opening the transaction failed, the insert is skipped and Result stays False. That
		' False is what EndTransactionGGSDC receives below.
		If Result Then
			Result = GGlobal.MDB.ExecuteQuery(SQLQuery)
		End If
		
		If GCommit Then
			GGlobal.EndTransactionGGSDC(Result)
		End If
		
		' Any failure, whether from the transaction or the insert, logs EAddNewDomainLinks.
		If Not Result Then
			GGlobal.GSDControlI.Error.Init(GGlobal.MMessage, MyDomain, GMACSki.Error_Renamed.EAddNewDomainLinks, GBasic.GDeclaration.EErrorLevel.ElError, "GMACSki", "AddNewDomainLinks", "", "", 0, "")
		End If
		
		AddNewDomainLinks = Result
		
	End Function
	
	
	''' <summary>
	''' Empties ACSkiSupportedChipType with the same optional-transaction pattern. Unlike
	''' AddNewDomainLinks, it logs nothing on failure.
	''' </summary>
	Public Function DeleteAllSupportedChipType(ByVal GCommit As Boolean) As Boolean
		Dim Result As Boolean
		Dim SQLQuery As String
		
		SQLQuery = "DELETE FROM ACSkiSupportedChipType"
		
		Result = True
		
		If GCommit Then
			Result = GGlobal.BeginTransactionGGSDC
		End If
		
		If Result Then
			Result = GGlobal.MDB.ExecuteQuery(SQLQuery)
		End If
		
		If GCommit Then
			GGlobal.EndTransactionGGSDC(Result)
		End If
		
		DeleteAllSupportedChipType = Result
	End Function
	

	''' <summary>
	''' Inserts one period group. SDInternalRef is written as supplied, so the caller must provide a
	''' unique key. SDLabel passes through its own VBtoSQL to become a SQL literal.
	''' </summary>
	Public Function AddNewPeriodGroup(ByVal ACSkiPeriodGroup As GACSkiPeriodGroup, ByVal GCommit As Boolean) As Boolean
		
		Dim SQLQuery As String
		Dim Result As Boolean
		
		Result = True
		
	    SQLQuery = "INSERT INTO ACSkiPeriodGroup (SDInternalRef, SDDomainCode,SDLabel)"
		SQLQuery = SQLQuery & " VALUES (" & ACSkiPeriodGroup.SDInternalRef
        SQLQuery = SQLQuery & "," & CInt(ACSkiPeriodGroup.SDDomainCode)
		SQLQuery = SQLQuery & "," & ACSkiPeriodGroup.SDLabel.VBtoSQL
		
		SQLQuery = SQLQuery & ")"
		
		If GCommit Then
			Result = GGlobal.BeginTransactionGGSDC
		End If
		
		If Result Then
			Result = GGlobal.MDB.ExecuteQuery(SQLQuery)
		End If
		
		If GCommit Then
			GGlobal.EndTransactionGGSDC(Result)
		End If
		
		AddNewPeriodGroup = Result
		
	End Function
	
	''' <summary>
	''' Removes every ACSkiPeriodGroup row under the optional-transaction pattern, and returns False
	''' without logging on failure.
	''' </summary>
	Public Function DeleteAllPeriodGroup(ByVal GCommit As Boolean) As Boolean
		
		Dim SQLQuery As String
		Dim Result As Boolean
		
		SQLQuery = "DELETE FROM ACSkiPeriodGroup"
		
		Result = True
		
		If GCommit Then
			Result = GGlobal.BeginTransactionGGSDC
		End If
		
		If Result Then
			Result = GGlobal.MDB.ExecuteQuery(SQLQuery)
		End If
		
		If GCommit Then
			GGlobal.EndTransactionGGSDC(Result)
		End If
		
		DeleteAllPeriodGroup = Result
		
	End Function
	

	''' <summary>
	''' Collects the distinct chip types (ChipId, ChipName) supported by domains that have a nonzero
	''' SDCompanyID. Those domains must own customer types linked to the given company. The
	''' company's ConfigCodeToSQLEgal(True) supplies the comparison that follows the company-code
	''' column. Results are appended to ListChipType, which the caller must supply already created.
	''' </summary>
	Public Function FindChipTypeByCompany(ByVal CompanyCode As String, ByRef ListChipType As GCollectionGChipTypes) As Boolean
		Dim SQLQuery As String
        Dim rdoTemp As GMDBResultSet = Nothing
        Dim NbRows As Integer

        SQLQuery = "SELECT DISTINCT ACSkiSupportedChipType.ChipId, ACSkiSupportedChipType.ChipName"
        SQLQuery = SQLQuery & " FROM ((ACSkiCustomerType INNER JOIN ACSkiDomain ON ACSkiCustomerType.SDDomainCode = ACSkiDomain.SDDomainCode)"
        SQLQuery = SQLQuery & " INNER JOIN ACSkiCustomerTypeLink ON ACSkiCustomerType.SDInternalRef = ACSkiCustomerTypeLink.ACSkiCustomerType_SDInternalRef)"
        SQLQuery = SQLQuery & " INNER JOIN ACSkiSupportedChipType ON ACSkiDomain.SDDomainCode = ACSkiSupportedChipType.SDDomain"

        SQLQuery = SQLQuery & " WHERE ACSkiCustomerTypeLink.GCustomerType_CompanyCode " & GCompany.GetCompanyByCode(CompanyCode).ConfigCodeToSQLEgal(True)
        SQLQuery = SQLQuery & " AND ACSkiDomain.SDCompanyID <> 0"

        FindChipTypeByCompany = GGlobal.MDB.ExecuteQueryWithResult(SQLQuery, rdoTemp, NbRows)
		
		' An empty result counts as a failure: the result set is closed here so that the loop
		' below never runs.
		If NbRows = 0 And Not (rdoTemp Is Nothing) Then
			rdoTemp.Close()
			FindChipTypeByCompany = False
		End If
		
		' Adds one GChipType per row, reading ChipName as the label and ChipId as the code, until
		' EOF. The set is closed afterwards.
		If FindChipTypeByCompany Then
			While Not rdoTemp.EOF
                Dim oChipType As GChipType = New GChipType
                oChipType.ChipTypeLabel = rdoTemp.rdoColumns("ChipName").Value
                oChipType.ChipTypeCode = rdoTemp.rdoColumns("ChipId").Value
                ListChipType.Add(oChipType, Nothing, Nothing, Nothing)
				rdoTemp.MoveNext()
			End While
			rdoTemp.Close()
		End If
        ' Logs FindChipTypeByCompany both for a failed query and for zero rows.
        If Not FindChipTypeByCompany Then
            GGlobal.GSDControlI.Error.Init(GGlobal.MMessage, MyDomain, GMACSki.Error_Renamed.FindChipTypeByCompany, GBasic.GDeclaration.EErrorLevel.ElError, "GMACSki", "FindChipTypeByCompany", "", "", 0, "")
        End If


    End Function
    'vérifie si l occId n est pas déjà utilisé dans les tickets
    Public Function IsOccIdAlreadyInUse(ByVal ticketId As Integer, ByVal excludedInternalref As Integer) As Boolean
        ' Checks whether ticketId is already used as either a TicketId or a DepotTicketId. The row
        ' whose SDInternalRef equals excludedInternalref is left out, so a ticket being edited
        ' does not collide with itself. The method returns True at the first column that matches.
        Dim rsTemp As GMDBResultSet = Nothing
        Dim NbRows As Integer
        ' The query's Boolean result is not used; only NbRows decides.
        GGlobal.MDB.ExecuteQueryWithResult("SELECT * FROM ACSKITicket WHERE TicketId=" & ticketId & " AND SDInternalRef<>" & excludedInternalref, rsTemp, NbRows)
        If Not rsTemp Is Nothing Then rsTemp.Close()
        If NbRows > 0 Then
            Return True
        End If

        ' The same check on the depot column reuses rsTemp and NbRows from the first query.
        GGlobal.MDB.ExecuteQueryWithResult("SELECT * FROM ACSKITicket WHERE DepotTicketId=" & ticketId & " AND SDInternalRef<>" & excludedInternalref, rsTemp, NbRows)
        If Not rsTemp Is Nothing Then rsTemp.Close()
        If NbRows > 0 Then
            Return True
        End If
        Return False
    End Function
    Public Function FindOccTicket(ByVal ticketId As Integer, ByVal depot As Boolean, ByRef oACSkiCustomerType As GACSkiCustomerType, ByRef oACSkiValidity As GACSkiValidity, ByRef oAcSkiTicket As GACSkiTicket, ByRef oACSkiDomain As GACSkiDomain) As Boolean
        'recupère un ticket OCC donc il faut les infos de validity et customertype
        Dim SQLQuery As String = "SELECT * FROM ACSKITicket WHERE "
        Dim rsTemp As GMDBResultSet = Nothing
        Dim NbRows As Integer
        ' depot chooses which id column is searched, so one number can resolve to a different
        ' ticket in each mode.
        If depot Then
            SQLQuery = SQLQuery & "DepotTicketId=" & ticketId
        Else
            SQLQuery = SQLQuery & "TicketId=" & ticketId
        End If

        If Not GGlobal.MDB.ExecuteQueryWithResult(SQLQuery, rsTemp, NbRows) Then
            Return False
        End If
        ' Exactly one row is required. Both zero rows and duplicate ids return False.
        If NbRows <> 1 Then
            rsTemp.Close()
            Return False
        End If
        oAcSkiTicket = New GACSkiTicket
        ' Fills the new ticket from the current row of rsTemp, which is why the set is closed only
        ' after this call.
        InitACSkiTicket(oAcSkiTicket, rsTemp)
        rsTemp.Close()
        'recup le domain
        oACSkiCustomerType = New GACSkiCustomerType
        ' The linked records are loaded in order: customer type, then validity, then domain. Each
        ' return of False leaves the ByRef outputs set by earlier steps already replaced, so on
        ' failure the caller may see partly filled objects.
        If Not oACSkiCustomerType.Find(oAcSkiTicket.ACSkiCustomerType_SDInternalRef) Then
            Return False
        End If
        oACSkiValidity = New GACSkiValidity
        If Not oACSkiValidity.Find(oAcSkiTicket.ACSkiValidity_SDInternalRef) Then
            Return False
        End If
        oACSkiDomain = New GACSkiDomain
        If Not oACSkiDomain.Find(oAcSkiTicket.SDEmiterDomain) Then
            Return False
        End If
        Return True

    End Function

    ''' <summary>
    ''' Key made of product type, customer type and unit codes, each with its company code, plus
    ''' Usage.
    ''' </summary>
    Private Structure STicketKey
        Public ProductType_Code As String
        Public ProductType_CompanyCode As String
        Public CustomerType_Code As String
        Public CustomerType_CompanyCode As String
        Public Unit_Code As String
        Public Unit_CompanyCode As String
        Public Usage As Short

        ''' <summary>
        ''' Two keys are equal only when all seven fields match. AndAlso stops at the first field
        ''' that differs.
        ''' </summary>
        Public Function IsEqualTo(ByVal value As GMACSki.STicketKey) As Boolean
            Return ProductType_Code = value.ProductType_Code AndAlso ProductType_CompanyCode = value.ProductType_CompanyCode AndAlso CustomerType_Code = value.CustomerType_Code AndAlso CustomerType_CompanyCode = value.CustomerType_CompanyCode AndAlso Unit_Code = value.Unit_Code AndAlso Unit_CompanyCode = value.Unit_CompanyCode AndAlso Usage = value.Usage
        End Function
    End Structure

End Class
