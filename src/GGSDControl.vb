' Gives the program one object for ski access-control data. It starts the shared services and the
' GSDControl database, decides from company permissions which access-control backend to create,
' and maps between G7 ticket codes and the ACSki customer-type, validity and ticket records. Init
' must run first, because it sets DSN, the enable flags, CommonConfig and the company record that
' ConnectDB, FindControlData, MakePSNR and the web helpers depend on. Many methods simply forward
' to MACSki. The query helpers run on MDB, which the Shared FindSBC also reads, so MDB is not held
' per instance.
Option Explicit On
Option Strict On
Imports GBasic
Imports GSDControl.GDeclaration
Imports GBasic.GGBasic
Imports GBasic.GDeclaration
Imports GData.GDeclaration
Imports GDevice
Imports GDevice.GDeclaration

Public Class GGSDControl

	''' <summary>
	''' Copied from GB.Error after the basic, handshake and data initializations in Init, whether or
	''' not they succeeded.
	''' </summary>
	Public [Error] As GBasic.GError
	''' <summary>
	''' Set by Init from the "GSDControl" entry of the ini's Database section; ConnectDB opens this
	''' DSN, so it must be set before ConnectDB is called.
	''' </summary>
	Public DSN As String
	Public DriverType As String

	''' <summary>
	''' Used as the path segment of the ride-history address built by MakeReqWebRideHistory.
	''' </summary>
	Public Const DirReport As String = "OnlineFX"
	''' <summary>
	''' True when at least one company allows "SCDCompany"; Init sets this and bHS2Control by
	''' scanning every company.
	''' </summary>
	Public bSDControl As Boolean
	Public bHS2Control As Boolean
	''' <summary>
	''' Loaded by Init through Find and written back by SaveConfig; its HandshakeFlags and RegionId
	''' drive the handshake mode and MakePSNR.
	''' </summary>
	Public CommonConfig As New GCConfig
	''' <summary>
	''' Filled by Init with the current company's record; WebServerName and MoreInfoPhotoControl
	''' read from it.
	''' </summary>
	Private MyGlobalACSkiCompany As New GACSkiCompany

	''' <summary>
	''' MDB is also read by the Shared FindSBC, so it is not per instance; each construction
	''' replaces it, along with MMessage and MACSki.
	''' </summary>
	Public Sub New()
		MMessage = New GBasic.GMMessage
		MACSki = New GMACSki
		MDB = New GBasic.GMDB
	End Sub

	''' <summary>
	''' Returns the enum's default value when MDB is Nothing, for example after DisconnectDB.
	''' </summary>
	Public ReadOnly Property BaseType As EDBDriverType
		Get
			If Not MDB Is Nothing Then
				BaseType = MDB.BaseType
			End If
		End Get
	End Property
	''' <summary>
	''' Meaningful only after Init has loaded the current company into MyGlobalACSkiCompany.
	''' </summary>
	Public ReadOnly Property WebServerName As String
		Get
			Return MyGlobalACSkiCompany.WebServerName.Value
		End Get
	End Property
	Public ReadOnly Property MoreInfoPhotoControl As String
		Get
			Return MyGlobalACSkiCompany.MoreInfoPhotoControl_Code.Value
		End Get
	End Property

	''' <summary>
	''' Looks the company up again on every read and returns False when the current company code
	''' matches no company.
	''' </summary>
	Public ReadOnly Property UseOcc As Boolean
		Get
			Dim myCompany = GData.GDataProxy.GetCompany(GDataGDGlobal_definst.GD.CompanyCode)
			If myCompany Is Nothing Then Return False
			UseOcc = myCompany.Allow("SCDOcc")
		End Get
	End Property

	''' <summary>
	''' Returns True when the lookup itself succeeds, even if it finds no candidates, unlike
	''' FindControlData, which also needs a single best match.
	''' </summary>
	Public Function TestErrorFindControlData(CompanyCode As String, sTicketCode As String) As Boolean
		Dim rc As GCollectionGACSkiFindData = Nothing

		' The flag is read from GSDControlI, not from this instance's bSDControl field.
		If GSDControlI.bSDControl = False Then
			Return False
		End If

		If MACSki.FindDataFromG7TicketCode(New GBasic.GBString(CompanyCode), sTicketCode, rc) = False Then
			Return False
		End If

		Return True
	End Function

	''' <summary>
	''' Finds the link records for a G7 ticket code, narrows them to one, then resolves customer
	''' type, validity, ticket, ticket domain and emitting domain into answer. answer is replaced on
	''' entry, so a caller gets a fresh, partly filled object on any failure.
	''' </summary>
	Public Function FindControlData(Request As GRequest, sTicketCode As String, ByRef answer As GFindControlDataSki370Answer) As Boolean
		Dim collDatas As GCollectionGACSkiFindData = Nothing

		answer = New GFindControlDataSki370Answer

		If GSDControlI.bSDControl = False Then
			Return False
		End If

		If MACSki.FindDataFromG7TicketCode(Request.CompanyCode, sTicketCode, collDatas) = False Then
			Return False
		End If

		If collDatas.Count = 0 Then
			Return False
		End If

		' Each filter runs only while more than one candidate remains. The product-code filter and
		' the value-checking MoreInfo filter never empty the set; the contract, price-group and
		' final MoreInfo filters fail the whole lookup when nothing fits.
		If collDatas.Count <> 1 Then
			FindBestDataByProductCode(collDatas)
			If collDatas.Count <> 1 Then
				If Not FindBestDataByContractCustomer(collDatas, Request.ContractCustomerCode.Value) Then
					Return False
				End If
				If collDatas.Count <> 1 Then
					If Not FindBestDataByPriceGroup(collDatas, Request.PriceGroupCode.Value) Then
						Return False
					End If
					If collDatas.Count <> 1 Then
						' The first pass keeps only exact code-and-value matches if any exist; the
						' second pass, still with several candidates, falls back to matching codes
						' with an empty value, then to entries without a MoreInfo code.
						FindBestDataByMoreInfo(collDatas, Request, True)
						If collDatas.Count <> 1 Then
							If Not FindBestDataByMoreInfo(collDatas, Request, False) Then
								Return False
							End If
						End If
					End If
				End If
			End If
		End If
		' *** control data
		With collDatas(1)
			' With several candidates still left after every filter, the first entry of the
			' 1-based collection is used. Each later lookup depends on the one before, so the
			' order of these steps matters.
			If answer.ACSkiCustomerType.Find(.ACSkiCustomerTypeLink.ACSkiCustomerType_SDInternalRef) = False Then Return False
			If answer.ACSkiValidity.Find(.ACSkiValidityLink.ACSkiValidity_SDInternalRef) = False Then Return False
			If answer.ACSkiTicket.FindTicket(answer.ACSkiCustomerType.SDInternalRef, answer.ACSkiValidity.SDInternalRef) = False Then Return False
			If answer.ACSkiDomainTicket.Find(answer.ACSkiCustomerType.SDDomainCode) = False Then Return False
			' An SDCompanyID of 0 on the ticket's domain means the emitting domain comes from the
			' pool for the request's company; otherwise the ticket domain itself is the emitting
			' domain.
			If answer.ACSkiDomainTicket.SDCompanyID = 0 Then
				answer.ACSkiDomainEmit = GACSkiDomain.GetDomainByCode(GACSkiPool.GetEmitDomain(answer.ACSkiDomainTicket.SDDomainCode, Request.CompanyCode.Value))
				If answer.ACSkiDomainEmit Is Nothing Then Return False
			Else
				answer.ACSkiDomainEmit = answer.ACSkiDomainTicket
			End If
			Return True
		End With
	End Function

	''' <summary>
	''' Prefers entries whose customer-type link and validity link both carry a product type code.
	''' If none do, collDatas is left unchanged, so this step never empties the set.
	''' </summary>
	Private Sub FindBestDataByProductCode(ByRef collDatas As GCollectionGACSkiFindData)
		' give a prioroty on the product code
		Dim newCollDatas As New GCollectionGACSkiFindData
		For Each data As GACSkiFindData In collDatas
			' VB's And evaluates both comparisons; both links must be non-empty for the entry to
			' count as product-specific.
			If data.ACSkiCustomerTypeLink.GProductType_Code.Value <> "" And data.ACSkiValidityLink.GProductType_Code.Value <> "" Then
				newCollDatas.Add(data)
			End If
		Next
		If newCollDatas.Count > 0 Then
			collDatas = newCollDatas
		End If
	End Sub

	''' <summary>
	''' Exact matches on the contract customer code win; otherwise entries with an empty code serve
	''' as the generic fallback. Entries tied to another customer are always dropped. For example,
	''' codes "A", "" and "B" with CCCode "A" keep only the "A" entry; with CCCode "C" they keep the
	''' "" entry.
	''' </summary>
	Private Function FindBestDataByContractCustomer(ByRef collDatas As GCollectionGACSkiFindData, CCCode As String) As Boolean
		' give a prioroty on the fixe contract customer code
		Dim newCollDatas1 As New GCollectionGACSkiFindData
		Dim newCollDatas2 As New GCollectionGACSkiFindData
		For Each data As GACSkiFindData In collDatas
			If data.ACSkiCustomerTypeLink.GContractCustomer_Code.Value = CCCode Then
				newCollDatas1.Add(data)
			ElseIf data.ACSkiCustomerTypeLink.GContractCustomer_Code.Value = "" Then
				newCollDatas2.Add(data)
			End If
		Next
		' collDatas is replaced even when the fallback is empty, and False then tells
		' FindControlData to stop.
		If newCollDatas1.Count > 0 Then
			collDatas = newCollDatas1
			Return True
		Else
			collDatas = newCollDatas2
			Return newCollDatas2.Count > 0
		End If
	End Function

	''' <summary>
	''' Same rule as FindBestDataByContractCustomer, applied to the customer-type link's price group
	''' code.
	''' </summary>
	Private Function FindBestDataByPriceGroup(ByRef collDatas As GCollectionGACSkiFindData, PGCode As String) As Boolean
		' give a prioroty on the fixe price group code
		Dim newCollDatas1 As New GCollectionGACSkiFindData
		Dim newCollDatas2 As New GCollectionGACSkiFindData
		For Each data As GACSkiFindData In collDatas
			If data.ACSkiCustomerTypeLink.GPriceGroup_Code.Value = PGCode Then
				newCollDatas1.Add(data)
			ElseIf data.ACSkiCustomerTypeLink.GPriceGroup_Code.Value = "" Then
				newCollDatas2.Add(data)
			End If
		Next
		If newCollDatas1.Count > 0 Then
			collDatas = newCollDatas1
			Return True
		Else
			collDatas = newCollDatas2
			Return newCollDatas2.Count > 0
		End If
	End Function

	''' <summary>
	''' An entry counts as matched when its MoreInfo code equals a code in the request and, with
	''' bCheckValue, its value also equals the request's value, or, without it, its value is empty.
	''' </summary>
	Private Function FindBestDataByMoreInfo(ByRef collDatas As GCollectionGACSkiFindData, Request As GRequest, bCheckValue As Boolean) As Boolean
		Dim newCollDatas1 As New GCollectionGACSkiFindData
		Dim newCollDatas2 As New GCollectionGACSkiFindData
		Dim bSuccess As Boolean
		Dim sValueGMoreInfo As New GBString

		For Each data As GACSkiFindData In collDatas
			bSuccess = False
			' bSuccess is reset for each entry and only set by a code match, so a matching code
			' with a different value leaves it False and the search moves on to the other request
			' codes.
			For Each RMoreInfo In Request.RMoreInfos
				If data.ACSkiCustomerTypeLink.GMoreInfo_Code.Value = RMoreInfo.Code Then
					If bCheckValue Then
						' String.CompareTo compares using the current culture; 0 means the two
						' values are equal under that comparison.
						bSuccess = data.ACSkiCustomerTypeLink.GMoreInfo_Value.Value.CompareTo(RMoreInfo.Value) = 0
					Else
						bSuccess = data.ACSkiCustomerTypeLink.GMoreInfo_Value.Value = ""
					End If
				End If
				If bSuccess Then Exit For
			Next
			If bSuccess Then
				newCollDatas1.Add(data)
			ElseIf bCheckValue = False And data.ACSkiCustomerTypeLink.GMoreInfo_Code.Value = "" Then
				newCollDatas2.Add(data)
			End If
		Next

		' The checking pass always returns True and replaces the set only when it found exact
		' matches, so it can narrow but never empty the candidates.
		If bCheckValue Then
			If newCollDatas1.Count > 0 Then
				collDatas = newCollDatas1
			End If
			Return True
		End If

		If newCollDatas1.Count > 0 Then
			collDatas = newCollDatas1
			Return True
		Else
			collDatas = newCollDatas2
			Return newCollDatas2.Count > 0
		End If
	End Function

	''' <summary>
	''' Builds a GRequest from nullable GBString inputs and runs FindControlData; company and ticket
	''' code are required, and the other inputs are applied only when present.
	''' </summary>
	Public Function FindControlDataFromG7(iCompanyCode As GBasic.GBString, iTicketCode As GBasic.GBString, iContractCustomerCode As GBasic.GBString,
		iPriceGroupCode As GBasic.GBString, iMoreInfoCode As GBasic.GBString, iMoreInfoValue As GBasic.GBString, ByRef answer As GFindControlDataSki370Answer) As Boolean

		Dim Request As New GRequest
		Dim bSuccess As Boolean

		' A Nothing company or ticket code makes the function return False without touching
		' answer.
		bSuccess = iCompanyCode IsNot Nothing
		bSuccess = bSuccess And iTicketCode IsNot Nothing

		If bSuccess Then
			Request.CompanyCode.Value = iCompanyCode.Value
			If iContractCustomerCode IsNot Nothing Then _
				Request.ContractCustomerCode.Value = iContractCustomerCode.Value
			If iPriceGroupCode IsNot Nothing Then _
				Request.PriceGroupCode.Value = iPriceGroupCode.Value
			' MoreInfo is added only when both code and value are given; one without the other is
			' ignored.
			If iMoreInfoCode IsNot Nothing And iMoreInfoValue IsNot Nothing Then _
				Request.AddMoreInfo(iCompanyCode.Value, iMoreInfoCode.Value, iMoreInfoValue.Value)

			If bSuccess Then
				bSuccess = FindControlData(Request, iTicketCode.Value, answer)
			End If
		End If

		Return bSuccess
	End Function

	''' <summary>
	''' Returns the SD550Authorization column in ActivationCode. A code of "*" drops the WHERE
	''' clause, so success then needs the table to hold exactly one row.
	''' </summary>
	Public Function FindSD550CompanyCode(ByRef G7CompanyCode As GBasic.GBString, ByRef ActivationCode As String) As Boolean
		Dim query As String
		Dim Nbr As Integer
		Dim Result As GMDBResultSet = Nothing

		query = "SELECT * FROM SD550_Company"

		' The comparison text comes from the GBString's VBtoSQLEgal, appended right after the
		' column name.
		If G7CompanyCode.Value <> "*" Then
			query += " WHERE G7CompanyCode" + G7CompanyCode.VBtoSQLEgal
		End If

		' Success requires both a successful query and exactly one row; zero or several rows
		' return False and leave ActivationCode untouched.
		FindSD550CompanyCode = MDB.ExecuteQueryWithResult(query, Result, Nbr) And Nbr = 1
		If FindSD550CompanyCode Then
			Result.MoveFirst()
			ActivationCode = CStr(Result.rdoColumns("SD550Authorization").Value)
		End If

		' The result set is closed whenever it exists, including when the row count was not 1.
		If Result IsNot Nothing Then
			Result.Close()
		End If
	End Function

	''' <summary>
	''' Turns an SD company ID and left/right code pair into a G7 ticket code and display labels.
	''' The ticket code is the first G7 link's code followed by its usage number, for example "ABC"
	''' with usage 2 giving "ABC2", or "customerCode-validityCode" when no link exists.
	''' </summary>
	Public Function DecodeTicket(iCompanyID As Integer, iSDLeftCode As Integer, iSDRightCode As Integer, ByRef oTicketCode As String, Optional ByRef oTicketLabel As String = "",
		Optional ByRef oCompanyLabel As String = "", Optional ByRef oDomainLabel As String = "") As Boolean

		Dim ACSkiCustomerType As GACSkiCustomerType = Nothing
		Dim ACSkiValidity As GACSkiValidity = Nothing, ACSkiDomain As GACSkiDomain = Nothing
		Dim ACSkiDomainEmit As GACSkiDomain
		Dim FindG7LinkAnswer As GDeclaration.FindG7LinkAnswer
		Dim ACSkiTicket As GACSkiTicket = Nothing

		If FindTicketByLeftRightCode(iCompanyID, iSDLeftCode, iSDRightCode, ACSkiCustomerType, ACSkiValidity, ACSkiTicket, ACSkiDomain) = False Then
			Return False
		End If
		' Labels follow the form "label (code)"; the domain label uses the domain code found for
		' the ticket.
		oDomainLabel = ACSkiDomain.SDLabel + " (" + ACSkiDomain.SDDomainCode.ToString + ")"


		ACSkiDomainEmit = New GACSkiDomain
		' A missing domain for the company ID does not fail the decode; the label falls back to
		' "(id)".
		If ACSkiDomainEmit.FindByCompanyID(iCompanyID) = False Then
			oCompanyLabel = "(" + iCompanyID.ToString + ")"
		Else
			oCompanyLabel = ACSkiDomainEmit.SDLabel + " (" + iCompanyID.ToString + ")"
		End If

		' The link is looked up by customer-type reference first and validity reference second,
		' matching FindG7Link's parameter order.
		FindG7LinkAnswer = FindG7Link(ACSkiCustomerType.SDInternalRef, ACSkiValidity.SDInternalRef)
		If FindG7LinkAnswer.Success = True Then
			oTicketCode = FindG7LinkAnswer.Tickets(0).Code + FindG7LinkAnswer.Tickets(0).Usage.ToString
			oTicketLabel = oTicketCode + " (" + ACSkiCustomerType.SDLabel.Value + " " + ACSkiValidity.SDLabel.Value + ")"
		Else
			oTicketCode = ACSkiCustomerType.SDCode.Value + "-" + ACSkiValidity.SDCode.Value
			oTicketLabel = ACSkiCustomerType.SDLabel.Value + " " + ACSkiValidity.SDLabel.Value
		End If

		Return True
	End Function

	''' <summary>
	''' Only the first entry of Tickets is read by the callers in this class.
	''' </summary>
	Public Function FindG7Link(CustomerTypeRef As Integer, ValidityRef As Integer) As FindG7LinkAnswer
		Return MACSki.FindG7Link(CustomerTypeRef, ValidityRef)
	End Function

	''' <summary>
	''' Looks up the company's domain first and then asks that domain for the ticket matching the
	''' left and right codes.
	''' </summary>
	Public Function FindTicketByLeftRightCode(iCompanyID As Integer, iSDLeftCode As Integer, iSDRightCode As Integer, ByRef oACSkiCustomerType As GACSkiCustomerType, ByRef oACSkiValidity As GACSkiValidity,
		Optional ByRef oAcSkiTicket As GACSkiTicket = Nothing, Optional ByRef oACSkiDomain As GACSkiDomain = Nothing) As Boolean

		Dim ACSkiDomain As New GACSkiDomain

		' CShort raises OverflowException for IDs outside the Short range instead of returning
		' False.
		If ACSkiDomain.FindByCompanyID(CShort(iCompanyID)) = False Then
			Return False
		End If

		Return ACSkiDomain.FindTicketByLeftRightCode(iSDLeftCode, iSDRightCode, oACSkiCustomerType, oACSkiValidity, oAcSkiTicket, oACSkiDomain)
	End Function

	''' <summary>
	''' True for hour, free-time, no-consumption time, point and multi credit law controls; every
	''' other mask number gives False.
	''' </summary>
	Public Function IsLawControlReloadable(MaskNumber As Integer) As Boolean
		Select Case MaskNumber
			Case ELawControl.ELCHourCredit, ELawControl.ELCFreeTimeCredit, ELawControl.ELCNoConsTimeCredit, ELawControl.ELCPointCredit, ELawControl.ELCMultiCredit
				Return True
			Case Else
				Return False
		End Select
	End Function

	''' <summary>
	''' Decides whether a ticket can be reloaded given the emitting domain and the left/right codes
	''' read from the medium. Standard-code tickets must pass each enabled check in turn; free-time
	''' tickets always pass.
	''' </summary>
	Public Function IsReloadCompatible(ACSkiTicket As GACSkiTicket, ACSkiValidity As GACSkiValidity, ACSkiCustomerType As GACSkiCustomerType,
	  SDEmiterDomain As Short, iSDLeftCode As Integer, iSDRightCode As Integer, iCheckExpandNotValidTicketFlag As Boolean) As Boolean

		Dim ACSkiTicketCodeStandard As GACSkiTicketCodeStandard
		Dim answer As Boolean

		' The emitting domain must match unless the validity is multi-credit, which is accepted
		' from any emitter.
		If Not (ACSkiTicket.SDEmiterDomain = SDEmiterDomain Or ACSkiValidity.SDLawControl = ELawControl.ELCMultiCredit) Then
			Return False
		End If

		' Code types other than standard and free time are never compatible.
		Select Case ACSkiTicket.GCodeType
			Case EGCodeType.EGCTStandard
				ACSkiTicketCodeStandard = New GACSkiTicketCodeStandard
				answer = ACSkiTicketCodeStandard.Find((ACSkiTicket.SDInternalRef))
				If answer Then
					' The ticket's standard-code record must have the ESCTExpand bit set in its
					' CodeType flags.
					answer = (ACSkiTicketCodeStandard.CodeType And GACSkiTicketCodeStandard.EStandardCodeType.ESCTExpand) <> 0
				End If
				If answer Then
					' When the caller asks for the not-valid-ticket check, the ticket's
					' CheckNotValidTicket must be set; otherwise this step passes.
					answer = Not iCheckExpandNotValidTicketFlag Or ACSkiTicketCodeStandard.CheckNotValidTicket.Value
				End If
				If answer Then
					' With CheckCustomerCategory set, the customer type's right code must equal
					' the medium's right code.
					answer = Not ACSkiTicketCodeStandard.CheckCustomerCategory.Value Or ACSkiCustomerType.SDRightCode = iSDRightCode
				End If
				If Not answer Then Return False
				' With CheckValidity set, the validity's left code must equal the medium's left
				' code; this last check alone decides the result.
				answer = Not ACSkiTicketCodeStandard.CheckValidity.Value Or ACSkiValidity.SDLeftCode = iSDLeftCode
			Case EGCodeType.EGCTFreeTime
				Return True
			Case Else
				Return False
		End Select

		Return answer
	End Function

	''' <summary>
	''' A standard ticket is reloadable unless its standard-code record is missing or marks it
	''' NoExpandable.
	''' </summary>
	Public Function IsTicketReloadable(ACSkiTicket As GACSkiTicket) As Boolean
		Dim ACSkiTicketCodeStandard As GACSkiTicketCodeStandard

		Select Case ACSkiTicket.GCodeType
			Case EGCodeType.EGCTStandard
				ACSkiTicketCodeStandard = New GACSkiTicketCodeStandard
				If ACSkiTicketCodeStandard.Find(ACSkiTicket.SDInternalRef) = False Then Return False
				Return Not ACSkiTicketCodeStandard.NoExpandable.Value
			' This case tests EGCTFreetimeCreation, which is a different member from the
			' EGCTFreeTime accepted by IsReloadCompatible.
			Case EGCodeType.EGCTFreetimeCreation
				Return True
			Case Else
				Return False
		End Select
	End Function

	Public Function GetCredit(ByRef CompanyID As Integer, ByRef SDLeftCode As Integer, ByRef SDRightCode As Integer, ByRef HourAccount As Short,
		ByRef CreditTicketCode As GBString, ByRef CreditAmount As GBasic.GBDouble) As Boolean

		Return False
	End Function

	''' <summary>
	''' Runs once per process; after a success later calls return True at once, while a failed run
	''' leaves InitOk False, so the next call repeats every step.
	''' </summary>
	Public Function Init() As Boolean
		Dim DsnEntry As New GBasic.GDsn
		Dim bSuccess As Boolean
		Dim DSNName As String = ""
		Dim bFound As Boolean
		Dim Company As New GData.GCompany
		Dim GConfig As New GBasic.GConfig
		Dim bDTAControl As Boolean

		' InitOk is not declared in this class and keeps its value across calls.
		If InitOk Then Return True

		bSuccess = GBasicGBGlobal_definst.GB.Init(True)
		If bSuccess Then
			bSuccess = GHandShake.GGHandShake.Init
		End If
		If bSuccess Then
			bSuccess = GDataGDGlobal_definst.GD.Init
		End If
		' Captured after the three initializations, so Error reflects whichever of them ran last.
		[Error] = GBasicGBGlobal_definst.GB.Error

		If bSuccess Then
			GConfig.Init(GBasicGBGlobal_definst.GB.ConcatDirectoryFile(GBasicGBGlobal_definst.GB.GPath, "ini\GSDControl.ini"))
			bSDControl = False
			bHS2Control = False
			' Each flag becomes True as soon as any company allows the matching permission and
			' stays True, so the flags are an OR over all companies.
			bFound = GDataGDGlobal_definst.GD.FindFirstCompany(Company)
			Do While bFound
				If bSDControl = False Then
					If Company.Allow("SCDCompany") Then
						bSDControl = True
					End If
				End If

				If bHS2Control = False Then
					If Company.Allow("SHS2Config") Then
						bHS2Control = True
					End If
				End If

				If bDTAControl = False Then
					If Company.Allow("SDTAControl") Then
						bDTAControl = True
					End If
				End If
				bFound = GDataGDGlobal_definst.GD.FindNextCompany(Company)
			Loop
		End If

		' The message DSN file is resolved under G7Path, while the ini and the fallback database
		' live under GPath.
		If bSuccess Then
			bSuccess = GConfig.ReadString("Database", "Message", "", DSNName)
			If bSuccess Then
				bSuccess = MMessage.Init(GBasicGBGlobal_definst.GB.ConcatDirectoryFile(GBasicGBGlobal_definst.GB.G7Path, DSNName))
			End If
		End If

		' These settings are read even when an earlier step failed, with defaults of 30 seconds,
		' "sa", False and False.
		GConfig.ReadLong("Handshake", "RetryDelay", 30, GHandShake.GHS2TaskRequest._RetryDelayFailedInSeconds)

		GConfig.ReadString("SD370", "Login", "sa", GCConfig.SD370_Login)
		GConfig.ReadBoolean("SD370", "OpenBitmapsV3", False, GCConfig.OpenBitmapsV3)
		GConfig.ReadBoolean("SD370", "QRCodePF4", False, GCConfig.QRCodePF4)

		If bSuccess Then
			bSuccess = GConfig.ReadString("Database", "GSDControl", "", DSNName)
			If bSuccess Then
				DSN = DSNName
				' When the DSN entry does not exist yet, one is created for the Access database
				' file under the program path before connecting.
				bSuccess = DsnEntry.Find(DSNName, BaseType)
				If bSuccess = False Then
					DsnEntry.InitAccess(DSNName, GBasicGBGlobal_definst.GB.ConcatDirectoryFile(GBasicGBGlobal_definst.GB.GPath, "DB\GSDControl.MDB"))
					bSuccess = DsnEntry.AddNew()
				End If

				If bSuccess Then
					bSuccess = ConnectDB()
				End If
				If bSuccess = False Then
					GBasicGBGlobal_definst.GB.ErrorInitMessage(MessageForInit(EInitMessages.EIMDB) + " GSDControl", Me.GetType().Name, System.Reflection.MethodBase.GetCurrentMethod().Name)
				End If
			End If
		End If

		If bSuccess Then
			bSuccess = CommonConfig.Find
			If bSuccess = False Then
				GBasicGBGlobal_definst.GB.ErrorInitMessage(MessageForInit(EInitMessages.EIMDB) + " CommonConfig.Find", Me.GetType().Name, System.Reflection.MethodBase.GetCurrentMethod().Name)
			End If
		End If

		' Serial-number-only handshake mode follows the GenericCdf bit of CommonConfig's
		' HandshakeFlags and is set whatever the earlier outcome.
		GHandShake.GGlobal.SetModeSerialNumberOnly((CommonConfig.HandshakeFlags And HandshakeFlagEnum.GenericCdf) <> 0)

		If bSuccess Then
			MyGlobalACSkiCompany.Find(GDataGDGlobal_definst.GD.CompanyCode)
		End If

		' Only one backend is created: DTA takes precedence over HS2, and HS2 over Ski370. With no
		' flag set none is created and Init still succeeds.
		If bSuccess Then
			If bDTAControl Then
				bSuccess = GAccessControl.CreateAccessControl(GAccessControl.AccessControlTypeEnum.DTA)
			Else
				If bHS2Control Then
					bSuccess = GSDHS2I.Init
					If bSuccess Then _
						bSuccess = GAccessControl.CreateAccessControl(GAccessControl.AccessControlTypeEnum.HSH2)
				ElseIf bSDControl Then
					bSuccess = GAccessControl.CreateAccessControl(GAccessControl.AccessControlTypeEnum.Ski370)
				End If
			End If
		End If

		' InitOk records the outcome, so only a fully successful run short-circuits later calls.
		InitOk = bSuccess
		Return InitOk
	End Function

	''' <summary>
	''' Writes the two SD370 switches to the ini; SD370_Login is not written back. The return value
	''' is CommonConfig.Update's result alone.
	''' </summary>
	Public Function SaveConfig() As Boolean
		Dim GConfig As New GBasic.GConfig
		GConfig.Init(GBasicGBGlobal_definst.GB.ConcatDirectoryFile(GBasicGBGlobal_definst.GB.GPath, "ini\GSDControl.ini"))
		GConfig.WriteBoolean("SD370", "OpenBitmapsV3", GCConfig.OpenBitmapsV3)
		GConfig.WriteBoolean("SD370", "QRCodePF4", GCConfig.QRCodePF4)
		Return CommonConfig.Update
	End Function

	''' <summary>
	''' Any previous connection is disposed before a new one opens on DSN, so callers holding result
	''' sets from the old connection must finish with them first.
	''' </summary>
	Public Function ConnectDB() As Boolean
		If Not MDB Is Nothing Then MDB.Dispose()
		MDB = New GBasic.GMDB
		Return MDB.Init(DSN)
	End Function

	''' <summary>
	''' After this MDB is Nothing, so the query helpers and FindSBC need ConnectDB before they are
	''' used again.
	''' </summary>
	Public Sub DisconnectDB()
		If Not MDB Is Nothing Then
			MDB.Dispose()
			MDB = Nothing
		End If
	End Sub

	''' <summary>
	''' Reconnects this class's database first and then the active access-control backend's,
	''' stopping at the first failure.
	''' </summary>
	Public Function ConnectDBAll() As Boolean
		If Not ConnectDB() Then
			Return False
		End If

		' With no backend created by Init, only the local connection is made.
		If Not GAccessControl.CurrentAccessControl Is Nothing Then
			If Not GAccessControl.CurrentAccessControl.ConnectDB() Then
				Return False
			End If
		End If

		Return True
	End Function

	Public Sub DisconnectDBAll()
		DisconnectDB()
		If Not GAccessControl.CurrentAccessControl Is Nothing Then _
			GAccessControl.CurrentAccessControl.DisconnectDB()
	End Sub

	Public Sub DisconnectSD370()
		GSD370I.DisconnectSD370()
	End Sub

	''' <summary>
	''' Fills Field with barcode placement for the request's printer. The lookup falls back from
	''' printer type plus paper source, to printer type with any paper, to any printer with any
	''' paper.
	''' </summary>
	Public Shared Function SDBCPosition(Request As GRequest, Field As GRField) As Boolean
		Dim Printer As GPrinter

		Printer = GPrinter.GetPrinter(Request.LocalPrinterCode)
		If Printer Is Nothing Then
			SDBCPosition = False
			Return False
		End If
		' The first row found wins, so a specific printer/paper row overrides the generic ones.
		If FindSBC(Printer.PrinterTypeCode, Request.PaperSource, Field) Then
			Return True
		End If

		If FindSBC(Printer.PrinterTypeCode, GDevice.GDeclaration.EPaperSource.EPSAny, Field) Then
			Return True
		End If

		If FindSBC(GDevice.GDeclaration.EPrinterType.EPTAny, GDevice.GDeclaration.EPaperSource.EPSAny, Field) Then
			Return True
		Else
			Return False
		End If
	End Function

	''' <summary>
	''' Reads geometry and style from ACSkiBarCode for one printer type and paper source pair. Field
	''' is changed only when a row exists.
	''' </summary>
	Private Shared Function FindSBC(printerTypeCode As GDevice.GDeclaration.EPrinterType, paperSource As GDevice.GDeclaration.EPaperSource, Field As GRField) As Boolean
		Dim Query As String
		Dim Nbr As Integer
		Dim Result As GMDBResultSet = Nothing

		Query = "Select * from ACSkiBarCode"
		' CStr of an enum gives its numeric value, so the filter compares the stored integer
		' codes.
		Query += " where GPrinterType=" & CStr(printerTypeCode)
		Query += "   and GPaperSource=" & CStr(paperSource)

		If MDB.ExecuteQueryWithResult(Query, Result, Nbr) = False Then
			Return False
		End If

		If Nbr = 0 Then
			Result.Close()
			Return False
		End If

		' Values are read from the row the result set is currently positioned on; CShort raises an
		' exception if a stored value exceeds the Short range.
		Field.XPos = CShort(Result.rdoColumns("GXPos").Value)
		Field.YPos = CShort(Result.rdoColumns("GYPos").Value)
		Field.XDim = CShort(Result.rdoColumns("GXDim").Value)
		Field.YDim = CShort(Result.rdoColumns("GYDim").Value)
		Field.WritingDirection = CShort(Result.rdoColumns("GWritingDirection").Value)
		Field.Style = CInt(Result.rdoColumns("GStyle").Value)

		Result.Close()
		Return True
	End Function

	''' <summary>
	''' The right reference is passed as the customer-type reference and the left as the validity
	''' reference. TicketCode and Usage are changed only on success.
	''' </summary>
	<Obsolete("Use FindG7Link instead.")>
	Public Function FindTicketFromSDRef(i_SDRefLeft As Integer, i_SDRefRight As Integer, ByRef TicketCode As GBasic.GBString, ByRef Usage As Short) As Boolean
		Dim FindG7LinkAnswer As GDeclaration.FindG7LinkAnswer

		FindG7LinkAnswer = FindG7Link(i_SDRefRight, i_SDRefLeft)
		If FindG7LinkAnswer.Success Then
			TicketCode.Value = FindG7LinkAnswer.Tickets(0).Code
			Usage = FindG7LinkAnswer.Tickets(0).Usage
		End If

		Return FindG7LinkAnswer.Success
	End Function

	Public Function BeginTransaction() As Boolean
		Return BeginTransactionGGSDC()
	End Function

	Public Function EndTransaction(ByRef Result As Boolean) As Boolean
		Return EndTransactionGGSDC(Result)
	End Function

	Public Function ExecuteQueryWithResult(ByRef Query As String, ByRef Result As GMDBResultSet, ByRef Nbr As Integer) As Boolean
		Return MDB.ExecuteQueryWithResult(Query, Result, Nbr)
	End Function

	Public Function ExecuteQueryWithResultNoNbr(ByRef Query As String, ByRef Result As GMDBResultSet) As Boolean
		Return MDB.ExecuteQueryWithResultNoNbr(Query, Result)
	End Function

	''' <summary>
	''' SDCompanys is replaced only when the pool returns at least one emitting domain; otherwise it
	''' keeps its old value and False is returned.
	''' </summary>
	Public Function FindCompanySD(ByRef GCompanyCode As GBasic.GBString, ByRef SDCompanys() As Short) As Boolean
		Dim tab() As Short
		tab = GACSkiPool.GetAllEmitDomain(GCompanyCode.Value)
		If tab.Length > 0 Then
			SDCompanys = tab
			Return True
		End If

		Return False
	End Function

	Public Function FindCustomerType(ByRef SDInternalRef As Integer, ByRef ACSkiCustomerType As GACSkiCustomerType) As Boolean
		Return MACSki.FindCustomerType(SDInternalRef, ACSkiCustomerType)
	End Function

	Public Function FindFirstCustomerType(ByRef SDDomainCode As Short, ByRef ACSkiCustomerType As GACSkiCustomerType) As Boolean
		Return MACSki.FindFirstCustomerType(SDDomainCode, ACSkiCustomerType)
	End Function

	Public Function FindNextCustomerType(ByRef ACSkiCustomerType As GACSkiCustomerType) As Boolean
		Return MACSki.FindNextCustomerType(ACSkiCustomerType)
	End Function

	Public Function FindValidity(ByRef SDInternalRef As Integer, ByRef ACSkiValidity As GACSkiValidity) As Boolean
		Return MACSki.FindValidity(SDInternalRef, ACSkiValidity)
	End Function

	Public Function FindFirstValidity(ACSkiValidity As GACSkiValidity, Optional SDDomainCode As Short = 0, Optional SDLawControl As ELawControl = ELawControl.ELCEmpty) As Boolean
		Return MACSki.FindFirstValidity(ACSkiValidity, SDDomainCode, SDLawControl)
	End Function

	Public Function FindNextValidity(ByRef ACSkiValidity As GACSkiValidity) As Boolean
		Return MACSki.FindNextValidity(ACSkiValidity)
	End Function

	Public Function FindCustomerTypeLink(ByRef InternalRef As Double, ByRef ACSkiCustomerTypeLink As GACSkiCustomerTypeLink) As Boolean
		Return MACSki.FindCustomerTypeLink(InternalRef, ACSkiCustomerTypeLink)
	End Function

	Public Function FindFirstCustomerTypeLink(SDDomainCode As Short, ByRef ACSkiCustomerTypeLink As GACSkiCustomerTypeLink) As Boolean
		Return MACSki.FindFirstCustomerTypeLink(SDDomainCode, ACSkiCustomerTypeLink)
	End Function

	Public Function FindNextCustomerTypeLink(ByRef ACSkiCustomerTypeLink As GACSkiCustomerTypeLink) As Boolean
		Return MACSki.FindNextCustomerTypeLink(ACSkiCustomerTypeLink)
	End Function

	Public Function FindValidityLink(ByRef InternalRef As Double, ByRef ACSkiValidityLink As GACSkiValidityLink) As Boolean
		Return MACSki.FindValidityLink(InternalRef, ACSkiValidityLink)
	End Function

	Public Function IsExistValidityLink(SDDomainCode As Short, ACSkiValidityLink As GACSkiValidityLink) As Boolean
		Return MACSki.IsExistValidityLink(SDDomainCode, ACSkiValidityLink)
	End Function

	Public Function FindFirstValidityLink(SDDomainCode As Short, ByRef ACSkiValidityLink As GACSkiValidityLink) As Boolean
		Return MACSki.FindFirstValidityLink(SDDomainCode, ACSkiValidityLink)
	End Function

	Public Function FindNextValidityLink(ByRef ACSkiValidityLink As GACSkiValidityLink) As Boolean
		Return MACSki.FindNextValidityLink(ACSkiValidityLink)
	End Function

	Public Function FindTimeCredit(ByRef ACSkiValidity_SDInternalRef As Integer, ByRef ACSkiTimeCredit As GACSkiTimeCredit) As Boolean
		Return MACSki.FindTimeCredit(ACSkiValidity_SDInternalRef, ACSkiTimeCredit)
	End Function

	Public Function FindNoConsTimeCredit(ByRef ACSkiValidity_SDInternalRef As Integer, ByRef ACSkiNoConsTimeCredit As GACSkiNoConsTimeCredit) As Boolean
		Return MACSki.FindNoConsTimeCredit(ACSkiValidity_SDInternalRef, ACSkiNoConsTimeCredit)
	End Function

	Public Function FindPointCredit(ByRef ACSkiValidity_SDInternalRef As Integer, ByRef ACSkiPointCredit As GACSkiPointCredit) As Boolean
		Return MACSki.FindPointCredit(ACSkiValidity_SDInternalRef, ACSkiPointCredit)
	End Function

	Public Function FindHourCredit(ByRef ACSkiValidity_SDInternalRef As Integer, ByRef ACSkiHourCredit As GACSkiHourCredit) As Boolean
		Return MACSki.FindHourCredit(ACSkiValidity_SDInternalRef, ACSkiHourCredit)
	End Function

	Public Function FindSectionCredit(ByRef ACSkiValidity_SDInternalRef As Integer, ByRef ACSkiSectionCredit As GACSkiSectionCredit) As Boolean
		Return MACSki.FindSectionCredit(ACSkiValidity_SDInternalRef, ACSkiSectionCredit)
	End Function

	Public Function FindMultiCredit(ByRef ACSkiValidity_SDInternalRef As Integer, ByRef ACSkiMultiCredit As GACSkiMultiCredit) As Boolean
		Return MACSki.FindMultiCredit(ACSkiValidity_SDInternalRef, ACSkiMultiCredit)
	End Function

	Public Function FindFreeTimeCredit(ByRef ACSkiValidity_SDInternalRef As Integer, ByRef ACSkiFreeTimeCredit As GACSkiFreetimeCredit) As Boolean
		Return MACSki.FindFreeTimeCredit(ACSkiValidity_SDInternalRef, ACSkiFreeTimeCredit)
	End Function

	Public Function FindTicket(SDInternalRef As Integer, ByRef ACSkiTicket As GACSkiTicket) As Boolean
		Return MACSki.FindTicket(SDInternalRef, ACSkiTicket)
	End Function

	Public Function FindLabelTicket(ByRef ACSkiCT_SDInternalRef As Integer, ByRef ACSkiV_SDInternalRef As Integer) As String
		Return (MACSki.FindLabelTicket(ACSkiCT_SDInternalRef, ACSkiV_SDInternalRef))
	End Function

	Public Function FindFirstTicket(ByRef ACSkiTicket As GACSkiTicket) As Boolean
		Return MACSki.FindFirstTicket(ACSkiTicket)
	End Function

	Public Function FindNextTicket(ByRef ACSkiTicket As GACSkiTicket) As Boolean
		Return MACSki.FindNextTicket(ACSkiTicket)
	End Function

	Public Function FindFirstBarCode(ByRef ACSkiBarCode As GACSkiBarCode) As Boolean
		Return MACSki.FindFirstBarCode(ACSkiBarCode)
	End Function

	Public Function FindNextBarCode(ByRef ACSkiBarCode As GACSkiBarCode) As Boolean
		Return MACSki.FindNextBarCode(ACSkiBarCode)
	End Function

	Public Function DeleteAllBarCode(ByRef GCommit As Boolean) As Boolean
		Return MACSki.DeleteAllBarCode(GCommit)
	End Function

	Public Function DeleteAllSection(ByRef GCommit As Boolean) As Boolean
		Return MACSki.DeleteAllSection(GCommit)
	End Function

	Public Function DeleteAllDatabase() As Boolean
		Return MACSki.DeleteAllDatabase
	End Function

	Public Function FindChipTypeByCompany(CompanyCode As String, ByRef ListChipType As GCollectionGChipTypes) As Boolean
		Return MACSki.FindChipTypeByCompany(CompanyCode, ListChipType)
	End Function


	''' <summary>
	''' Goes from an ACSki ticket reference to its customer-type/validity pair, then through the
	''' first G7 link to the company's G7 ticket of that code and usage.
	''' </summary>
	Public Function GetG7TicketFromACSkiTicket(CompanyCode As GBString, SDInternalRef As Integer, ByRef Ticket As GData.GTicket, ByRef Usage As Short) As Boolean
		Dim ACSkiTicket As New GACSkiTicket

		If FindTicket(SDInternalRef, ACSkiTicket) = False Then
			Return False
		Else
			Dim FindG7LinkAnswer = FindG7Link(ACSkiTicket.ACSkiCustomerType_SDInternalRef, ACSkiTicket.ACSkiValidity_SDInternalRef)
			If Not FindG7LinkAnswer.Success Then
				Return False
			Else
				' Usage is set before the ticket lookup, so it holds the link's usage even if
				' FindTicketWithoutKey fails.
				Usage = FindG7LinkAnswer.Tickets(0).Usage
				Return GDataGDGlobal_definst.GD.FindTicketWithoutKey(CompanyCode, New GBString(FindG7LinkAnswer.Tickets(0).Code), Usage, Ticket)
			End If
		End If
	End Function

	''' <summary>
	''' Splits a serial number into chip ID, serial and Luhn key after removing spaces. The dash
	''' count decides the form: two dashes give chip ID, serial and key; one dash at position 4 or
	''' lower gives chip ID and serial; one later dash gives serial and key; no dash gives the
	''' serial alone.
	''' </summary>
	Public Shared Function CheckSerialNumber(SerialNumber As String, ByRef ChipID As String, ByRef SerialNr As String, ByRef LuhnKey As Integer) As Boolean
		Dim Pos1 As Integer
		Dim Pos2 As Integer
		Dim Storage1 As String = ""
		Dim Storage2 As String = ""
		Dim GSerialNumber As New GBString
		Dim LuhnKeyProvided As Integer
		Dim answer As Boolean

		answer = False

		GSerialNumber.Value = SerialNumber

		ChipID = ""
		SerialNr = ""
		' Outputs are reset first, so a failed parse always returns empty strings and -1.
		LuhnKey = -1

		' *** verifier si le sn contient un nr d'index apres "_"
		GSerialNumber.Value = GSerialNumber.Value.Replace(" ", "")
		Pos1 = GSerialNumber.Position("-")
		Pos2 = GSerialNumber.LastPosition("_")
		' Anything up to an underscore is stripped when that underscore lies before the first dash
		' or when there is no dash, keeping only the second part of the cut.
		If (Pos2 > 0 And Pos1 > 0 And Pos2 < Pos1) Or (Pos2 > 0 And Pos1 = 0) Then ' *** permettre le sn avec le finnish code avec "_" et sans chipId ni snr
			GSerialNumber.Cut(Pos2, Storage1, Storage2)
			GSerialNumber.Value = Storage2
		End If

		' Positions are 1-based with 0 meaning not found, as the > 0 tests and the Mid(…, Pos - 1)
		' truncations rely on.
		Pos1 = GSerialNumber.Position("-")
		Pos2 = GSerialNumber.Position("-", 2)

		If Pos1 > 0 And Pos2 > 0 Then
			GSerialNumber.Cut(Pos1, Storage1, Storage2)
			Storage1 = Mid(Storage1, 1, Pos1 - 1)
			answer = IsNumeric(Storage1)

			If answer Then
				ChipID = Storage1
				GSerialNumber.Value = Storage2
				' *** serial number with Luhn key
				GSerialNumber.Cut(Pos2 - Pos1, Storage1, Storage2)
				Storage1 = Mid(Storage1, 1, Pos2 - Pos1 - 1)
				answer = IsNumeric(Storage1)

				If answer Then
					SerialNr = Storage1
					answer = IsNumeric(Storage2)
					If answer Then LuhnKey = CShort(Storage2)
				End If
			End If
		ElseIf Pos1 > 0 And Pos2 = 0 Then
			' A first dash within the first four characters is read as a short chip ID followed by
			' a serial with no key.
			If Pos1 <= 4 Then ' *** only id
				GSerialNumber.Cut(Pos1, Storage1, Storage2)
				Storage1 = Mid(Storage1, 1, Pos1 - 1)
				answer = IsNumeric(Storage1)

				If answer Then
					ChipID = Storage1
					answer = IsNumeric(Storage2)
					If answer Then
						SerialNr = Storage2
					End If
				End If
			Else
				ChipID = "8" ' *** finish code
				GSerialNumber.Cut(Pos1, Storage1, Storage2)
				Storage1 = Mid(Storage1, 1, Pos1 - 1)
				answer = IsNumeric(Storage1)

				If answer Then
					SerialNr = Storage1
					answer = IsNumeric(Storage2)
					If answer Then LuhnKey = CShort(Storage2)
				End If
			End If
		ElseIf Pos1 = 0 And Pos2 = 0 Then
			ChipID = "8"
			answer = IsNumeric(GSerialNumber.Value)
			If answer Then
				SerialNr = GSerialNumber.Value
				LuhnKey = -1
			End If
		End If

		' On success LuhnKey always returns the computed key; a supplied key (anything but -1)
		' must equal it, otherwise the number is rejected.
		If answer Then
			LuhnKeyProvided = LuhnKey
			LuhnKey = LuhnCheck(ChipID, SerialNr)
			If LuhnKeyProvided <> -1 Then
				answer = LuhnKeyProvided = LuhnKey
			End If
		End If

		Return answer
	End Function

	''' <summary>
	''' Builds the ride-history request address on WebServerName. The lsnr parameter is always sent,
	''' defaulting to "*", while empty optional values are left out.
	''' </summary>
	Public Function MakeReqWebRideHistory(ChipSerialNumber As String, Optional ControlNum As String = "*", Optional CashdeskNum As String = "",
	  Optional StartDate As String = "", Optional EndDate As String = "") As String

		Dim answer As String

		answer = "http://" & WebServerName & "/" & DirReport & "/kartenverfolgung.asp?DS=" & ChipSerialNumber
		answer = answer & "&lsnr=" & ControlNum
		If CashdeskNum <> "" Then answer = answer & "&kanr=" & CashdeskNum
		If StartDate <> "" Then answer = answer & "&startdate=" & StartDate
		If EndDate <> "" Then answer = answer & "&enddate=" & EndDate
		answer = answer & "&token=0&user=GUSER&udwp=0;YOUR_WEB_PASSWORD"

		Return answer
	End Function

	Public Function FindOccTicket(ticketId As Integer, depot As Boolean, ByRef oACSkiCustomerType As GACSkiCustomerType,
		ByRef oACSkiValidity As GACSkiValidity, ByRef oAcSkiTicket As GACSkiTicket, ByRef oACSkiDomain As GACSkiDomain) As Boolean

		Return MACSki.FindOccTicket(ticketId, depot, oACSkiCustomerType, oACSkiValidity, oAcSkiTicket, oACSkiDomain)
	End Function

	Public Function IsOccIdAlreadyInUse(ticketId As Integer, excludedInternalref As Integer) As Boolean
		Return MACSki.IsOccIdAlreadyInUse(ticketId, excludedInternalref)
	End Function

	''' <summary>
	''' Composes a four-part number from the prefix of ctnum ("prefix-x") and the three underscore
	''' parts of upid. For example, ctnum "12-345" and upid "7_0042_99" give "12-7-42-99"; upid must
	''' not be Nothing.
	''' </summary>
	Public Function MakePSNR(upid As String, ctnum As String) As String
		If String.IsNullOrEmpty(ctnum) Then Return String.Empty
		Dim ctParts() As String = ctnum.Split("-"c)
		Dim prefix As Integer = 0
		' Any malformed input yields an empty string rather than an exception: a ctnum without
		' exactly two parts, a non-integer prefix, an upid without three parts, or a non-integer
		' middle part.
		If ctParts.Length <> 2 OrElse Not Integer.TryParse(ctParts(0), prefix) Then Return String.Empty
		Dim parts() As String = upid.Split("_"c)
		If parts.Length <> 3 Then Return String.Empty
		Dim midfix As Integer = 0
		' Parsing the middle part as an integer drops its leading zeros, so "0042" becomes 42.
		If Not Integer.TryParse(parts(1), midfix) Then Return String.Empty
		' When OCC is allowed and the first upid part equals CommonConfig.RegionId, the ctnum
		' prefix is left out, giving "7-42-99" in the example above.
		If UseOcc And parts(0) = CStr(CommonConfig.RegionId) Then
			Return parts(0) & "-" & midfix.ToString & "-" & parts(2)
		Else
			Return prefix.ToString & "-" & parts(0) & "-" & midfix.ToString & "-" & parts(2)
		End If
	End Function

End Class
