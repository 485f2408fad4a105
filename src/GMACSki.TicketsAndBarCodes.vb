' Reads ski tickets and bar code layout rows from the database, writes and deletes bar code layout
' rows, and matches ticket codes against the customer-type and validity link tables. Tickets and
' bar codes are listed with a first/next pattern: FindFirstTicket and FindFirstBarCode open a
' result set kept in the class fields TicketResult and BarCodeResult, and the matching FindNext
' method advances it and closes it at the end. The write methods start and end their own
' transaction only when GCommit is True. Most failures are reported as a warning through
' GSDControlI.Error.Init under MyDomain, and row values are copied into the caller's objects by
' InitACSkiTicket and InitBarCode.
Option Strict Off
Option Explicit On

Imports GBasic
Imports GData

Partial Friend Class GMACSki
	' MsgBox Domain code :
	' ACSki : 11

	Public Function FindTicket(ByRef SDInternalRef As Integer, ByRef ACSkiTicket As GACSkiTicket) As Boolean
		' Loads the ticket whose SDInternalRef matches into ACSkiTicket and returns True. It
		' returns False and logs a warning when the query fails or when no row matches.
		Dim SQLQuery As String
		Dim MyResult As GMDBResultSet = Nothing
		Dim Nbr As Integer
		Dim FindOK As Boolean = True

		' request
		SQLQuery = "SELECT * FROM ACSkiTicket" & " WHERE SDInternalRef=" & SDInternalRef
		' Nbr is treated as a row count by the test below, and MyResult is left positioned on the
		' first row for InitACSkiTicket.
		FindOK = GGlobal.MDB.ExecuteQueryWithResult(SQLQuery, MyResult, Nbr)

		' Under Option Strict Off any nonzero Nbr counts as True. Only the current row is copied,
		' so if several rows matched, the rest are ignored.
		If Nbr Then
			' one only !!!
			InitACSkiTicket(ACSkiTicket, MyResult)
		Else
			' An empty result is treated like a failed query, so a missing ticket and a database
			' error produce the same warning.
			FindOK = False
		End If

		If Not FindOK Then
			' The warning only records the error. The caller still has to act on the False return
			' value.
			Call GGlobal.GSDControlI.Error.Init(GGlobal.MMessage, MyDomain, Error_Renamed.EFindTicket, GBasic.GDeclaration.EErrorLevel.ElWarning, "GMACSki", "FindTicket")
		End If

		' The result set is closed in every case. ACSkiTicket keeps the values already copied into
		' it.
		If Not (MyResult Is Nothing) Then MyResult.Close()
		FindTicket = FindOK
	End Function

	''' <summary>
	''' Builds a display label from a customer type label and a validity label, joined by one space,
	''' for example "Adult" and "Day" give "Adult Day". The label is returned only when some
	''' ACSkiTicket row uses that exact pair, otherwise an empty string is returned. Neither
	''' argument is changed.
	''' </summary>
	Function FindLabelTicket(ByRef ACSkiCT_SDInternalRef As Integer, ByRef ACSkiV_SDInternalRef As Integer) As String
		Dim SQLQuery As String
		Dim MyResult As GMDBResultSet = Nothing
		Dim Nbr As Integer
		Dim FindOK As Boolean

		' Columns are aliased because both tables name their label SDLabel.
		SQLQuery = "SELECT CT.SDLabel AS CTLabel,V.SDLabel AS VLabel"
		SQLQuery = SQLQuery & " FROM ACSkiCustomerType AS CT, ACSkiValidity AS V, ACSkiTicket AS T"
		SQLQuery = SQLQuery & " WHERE CT.SDInternalRef=" & ACSkiCT_SDInternalRef
		SQLQuery = SQLQuery & " AND V.SDInternalRef=" & ACSkiV_SDInternalRef
		' Joining ACSkiTicket limits the result to pairs that a ticket actually uses. Several
		' tickets with the same pair give repeated rows, but only the first is read.
		SQLQuery = SQLQuery & " AND T.ACSkiCustomerType_SDInternalRef=CT.SDInternalRef"
		SQLQuery = SQLQuery & " AND T.ACSkiValidity_SDInternalRef=V.SDInternalRef"
		'UPGRADE_WARNING: Couldn't resolve default property of object MyResult(...).rdoColumns. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
		' request
		FindOK = GGlobal.MDB.ExecuteQueryWithResult(SQLQuery, MyResult, Nbr)
		'UPGRADE_WARNING: Couldn't resolve default property of object MyResult(...).rdoColumns. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
		If Nbr Then
			' Trim removes padding from each label before they are joined, so stored trailing
			' spaces do not double the separator.
			FindLabelTicket = Trim(MyResult.rdoColumns("CTLabel").Value) & " " & Trim(MyResult.rdoColumns("VLabel").Value)
		Else
			FindLabelTicket = ""
		End If

		' Only a failed query is logged here. A query that runs but matches nothing returns ""
		' without a warning.
		If Not FindOK Then
			GGlobal.GSDControlI.Error.Init(GGlobal.MMessage, MyDomain, Error_Renamed.EFindLabelTicket, GBasic.GDeclaration.EErrorLevel.ElWarning, "GMACSki", "FindLabelTicket")
		End If

		If Not (MyResult Is Nothing) Then MyResult.Close()
	End Function


	''' <summary>
	''' Opens the shared TicketResult cursor over every ticket in SDInternalRef order and copies the
	''' first row. FindNextTicket depends on this cursor, so it may only be called after this method
	''' returned True.
	''' </summary>
	Public Function FindFirstTicket(ByRef ACSkiTicket As GACSkiTicket) As Boolean
		Dim Nbr As Integer
		Dim SQLQuery As String
		Dim FindOK As Boolean

		' Ordering by SDInternalRef makes the first/next walk visit tickets in ascending reference
		' order.
		SQLQuery = "SELECT * FROM ACSkiTicket ORDER BY SDInternalRef"

		'-> request
		FindOK = GGlobal.MDB.ExecuteQueryWithResult(SQLQuery, TicketResult, Nbr)

		'UPGRADE_WARNING: Couldn't resolve default property of object TicketResult. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
		If (Nbr = 0) And Not (TicketResult Is Nothing) Then
			' With no rows, the cursor is closed at once and False is returned, so callers never
			' start a FindNextTicket loop on an empty set.
			TicketResult.Close()
			FindOK = False
		End If

		' On success TicketResult stays open until FindNextTicket reaches the end and closes it.
		If FindOK Then
			' get first record
			InitACSkiTicket(ACSkiTicket, TicketResult)
		End If

		If Not FindOK Then
			' An empty table is logged as a warning just like a failed query.
			GGlobal.GSDControlI.Error.Init(GGlobal.MMessage, MyDomain, Error_Renamed.EFindFirstTicket, GBasic.GDeclaration.EErrorLevel.ElWarning, "GMACSki", "FindFirstTicket")
		End If
		Return FindOK
	End Function

	''' <summary>
	''' Moves the shared TicketResult cursor to the next ticket and copies it. Returns False,
	''' without logging, when the end is reached. For example, with three tickets, FindFirstTicket
	''' returns the first one, two calls here return the second and third, and the next call returns
	''' False.
	''' </summary>
	Public Function FindNextTicket(ByRef ACSkiTicket As GACSkiTicket) As Boolean
		Dim FindOK As Boolean

		FindOK = True
		' The cursor is moved before anything is read, because the current row was already handed
		' out by the previous First or Next call.
		TicketResult.MoveNext()
		If TicketResult.EOF = True Then
			FindOK = False
			' Once the end is reached the cursor is closed, so the loop must stop at the first
			' False. A further call would move a closed result set.
			TicketResult.Close()
		End If

		If FindOK Then
			' get result
			InitACSkiTicket(ACSkiTicket, TicketResult)
		End If

		FindNextTicket = FindOK

	End Function


	''' <summary>
	''' Copies the row that Result is currently positioned on into ACSkiTicket. Plain columns go
	''' through CInt or CShort, which do not accept a database null, so those columns are expected
	''' to hold values. Period group and the three Id columns go through SQLToVB, which takes
	''' nullable values.
	''' </summary>
	Private Sub InitACSkiTicket(ByRef ACSkiTicket As GACSkiTicket, ByVal Result As GMDBResultSet)
		'UPGRADE_WARNING: Couldn't resolve default property of object Result(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
		ACSkiTicket.SDInternalRef = CInt(Result.rdoColumns("SDInternalRef").Value)
		'UPGRADE_WARNING: Couldn't resolve default property of object Result(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
		ACSkiTicket.ACSkiCustomerType_SDInternalRef = CInt(Result.rdoColumns("ACSkiCustomerType_SDInternalRef").Value)
		'UPGRADE_WARNING: Couldn't resolve default property of object Result(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
		ACSkiTicket.ACSkiValidity_SDInternalRef = CInt(Result.rdoColumns("ACSkiValidity_SDInternalRef").Value)
		'UPGRADE_WARNING: Couldn't resolve default property of object Result(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
		ACSkiTicket.SDEmiterDomain = CShort(Result.rdoColumns("SDEmiterDomain").Value)
		'UPGRADE_WARNING: Couldn't resolve default property of object Result(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
		ACSkiTicket.GCodeType = CInt(Result.rdoColumns("GCodeType").Value)
		'UPGRADE_WARNING: Couldn't resolve default property of object Result(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
		ACSkiTicket.ACSkiPeriodGroup_SDInternalRef.SQLToVB(Result.rdoColumns("ACSkiPeriodGroup_SDInternalRef").Value)
		'UPGRADE_WARNING: Couldn't resolve default property of object Result(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
		ACSkiTicket.TicketId = GBIntNullable.SQLToVB(Result.rdoColumns("TicketId").Value)
		'UPGRADE_WARNING: Couldn't resolve default property of object Result(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
		ACSkiTicket.DepotTicketId = GBIntNullable.SQLToVB(Result.rdoColumns("DepotTicketId").Value)
		'UPGRADE_WARNING: Couldn't resolve default property of object Result(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
		ACSkiTicket.RestrictionId = GBIntNullable.SQLToVB(Result.rdoColumns("RestrictionId").Value)
	End Sub

	''' <summary>
	''' Inserts one bar code layout row from the eight fields of ACSkiBarCode. When GCommit is True
	''' the call brackets the insert in its own transaction. When it is False the insert runs inside
	''' whatever transaction the caller has open, if any.
	''' </summary>
	Public Function AddNewBarCode(ByRef ACSkiBarCode As GACSkiBarCode, ByRef GCommit As Boolean) As Boolean
		Dim SQLQuery As String
		Dim AddOK As Boolean = True

		' writing SQL query
		SQLQuery = " INSERT INTO ACSkiBarCode (GPrinterType,GPaperSource,GXPos,GYPos,GXDim,GYDim,"
		SQLQuery = SQLQuery & "GWritingDirection,GStyle)"
		' Values are written as literal numbers in the SQL text. GPaperSource goes through CStr
		' directly, while the other fields are passed through CInt first.
		SQLQuery = SQLQuery & " VALUES (" & CStr(CInt(ACSkiBarCode.GPrinterType))
		SQLQuery = SQLQuery & "," & CStr(ACSkiBarCode.GPaperSource)
		SQLQuery = SQLQuery & "," & CStr(CInt(ACSkiBarCode.GXPos))
		SQLQuery = SQLQuery & "," & CStr(CInt(ACSkiBarCode.GYPos))
		SQLQuery = SQLQuery & "," & CStr(CInt(ACSkiBarCode.GXDim))
		SQLQuery = SQLQuery & "," & CStr(CInt(ACSkiBarCode.GYDim))
		SQLQuery = SQLQuery & "," & CStr(CInt(ACSkiBarCode.GWritingDirection))
		SQLQuery = SQLQuery & "," & CStr(CInt(ACSkiBarCode.GStyle))
		SQLQuery = SQLQuery & ")"

		' begin transaction
		If GCommit Then
			' If the transaction cannot be started, AddOK becomes False, the insert is skipped,
			' and the failure is still passed on to EndTransactionGGSDC below.
			AddOK = GGlobal.BeginTransactionGGSDC()
		End If

		' write in base
		If AddOK Then
			' The insert runs only when no transaction was requested or the transaction started
			' successfully.
			AddOK = GGlobal.MDB.ExecuteQuery(SQLQuery)
		End If

		' commit transaction
		If GCommit Then
			' EndTransactionGGSDC receives the outcome, so a failed insert reaches it as False. It
			' is called only when this method opened the transaction.
			Call GGlobal.EndTransactionGGSDC(AddOK)
		End If

		' any error ?
		If Not AddOK Then
			Call GGlobal.GSDControlI.Error.Init(GGlobal.MMessage, MyDomain, Error_Renamed.EAddNewBarCode, GBasic.GDeclaration.EErrorLevel.ElWarning, "GMACSki", "AddNewBarCode")
		End If

		AddNewBarCode = AddOK
	End Function

	''' <summary>
	''' Rewrites the position, size, writing direction and style of the layout row or rows
	''' identified by printer type and paper source. The transaction handling with GCommit is the
	''' same as in AddNewBarCode.
	''' </summary>
	Public Function UpdateBarCode(ByRef ACSkiBarCode As GACSkiBarCode, ByRef GCommit As Boolean) As Boolean
		Dim SQLQuery As String
		Dim UpdOK As Boolean = True

		' writing SQL query
		SQLQuery = " UPDATE ACSkiBarCode SET GXPos=" & CStr(CInt(ACSkiBarCode.GXPos))
		SQLQuery = SQLQuery & ",GYPos=" & CStr(CInt(ACSkiBarCode.GYPos))
		SQLQuery = SQLQuery & ",GXDim=" & CStr(CInt(ACSkiBarCode.GXDim))
		SQLQuery = SQLQuery & ",GYDim=" & CStr(CInt(ACSkiBarCode.GYDim))
		SQLQuery = SQLQuery & ",GWritingDirection=" & CStr(CInt(ACSkiBarCode.GWritingDirection))


		SQLQuery = SQLQuery & ",GStyle=" & CStr(CInt(ACSkiBarCode.GStyle))
		' GPrinterType and GPaperSource form the key in the WHERE clause. Changing them on the
		' object does not update those columns; it makes the update target different rows.
		SQLQuery = SQLQuery & " WHERE GPrinterType=" & CStr(CInt(ACSkiBarCode.GPrinterType))
		SQLQuery = SQLQuery & " AND GPaperSource=" & CStr(ACSkiBarCode.GPaperSource)

		' begin transaction
		If GCommit Then
			' A failed begin skips the update, and EndTransactionGGSDC still receives False.
			UpdOK = GGlobal.BeginTransactionGGSDC()
		End If

		' write in base
		If UpdOK Then
			UpdOK = GGlobal.MDB.ExecuteQuery(SQLQuery)
		End If

		' commit transaction
		If GCommit Then
			Call GGlobal.EndTransactionGGSDC(UpdOK)
		End If

		' any error ?
		If Not UpdOK Then
			Call GGlobal.GSDControlI.Error.Init(GGlobal.MMessage, MyDomain, Error_Renamed.EUpdateBarCode, GBasic.GDeclaration.EErrorLevel.ElWarning, "GMACSki", "UpdateBarCode")
		End If

		UpdateBarCode = UpdOK
	End Function

	''' <summary>
	''' Deletes every layout row with the same printer type and paper source as ACSkiBarCode. None
	''' of the other fields are used.
	''' </summary>
	Public Function DeleteBarCode(ByRef ACSkiBarCode As GACSkiBarCode, ByRef GCommit As Boolean) As Boolean
		Dim SQLQuery As String
		Dim DelOK As Boolean = True

		' writing SQL query
		SQLQuery = " DELETE FROM ACSkiBarCode"
		SQLQuery = SQLQuery & " WHERE GPrinterType=" & CStr(CInt(ACSkiBarCode.GPrinterType))
		SQLQuery = SQLQuery & " AND GPaperSource=" & CStr(ACSkiBarCode.GPaperSource)

		' begin transaction
		If GCommit Then
			' Same transaction pattern as the insert and update: begin only when GCommit is True,
			' then pass the outcome to EndTransactionGGSDC.
			DelOK = GGlobal.BeginTransactionGGSDC()
		End If

		' write in base
		If DelOK Then
			DelOK = GGlobal.MDB.ExecuteQuery(SQLQuery)
		End If

		' commit transaction
		If GCommit Then
			Call GGlobal.EndTransactionGGSDC(DelOK)
		End If

		' any error ?
		If Not DelOK Then
			Call GGlobal.GSDControlI.Error.Init(GGlobal.MMessage, MyDomain, Error_Renamed.EDeleteBarCode, GBasic.GDeclaration.EErrorLevel.ElWarning, "GMACSki", "DeleteBarCode")
		End If

		DeleteBarCode = DelOK
	End Function

	''' <summary>
	''' Opens the shared BarCodeResult cursor over all layout rows and copies the first one.
	''' FindNextBarCode continues from it. The query has no ORDER BY, so rows come back in whatever
	''' order the database returns them.
	''' </summary>
	Public Function FindFirstBarCode(ByRef ACSkiBarCode As GACSkiBarCode) As Boolean
		Dim SQLQuery As String
		Dim Nbr As Integer
		Dim FindOK As Boolean

		FindOK = True
		SQLQuery = "SELECT GPrinterType,GPaperSource,GXPos,GYPos,GXDim,GYDim,GWritingDirection,GStyle"
		SQLQuery = SQLQuery & " FROM ACSkiBarCode"

		'-> request
		FindOK = GGlobal.MDB.ExecuteQueryWithResult(SQLQuery, BarCodeResult, Nbr)

		'UPGRADE_WARNING: Couldn't resolve default property of object BarCodeResult. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
		If (Nbr = 0) And Not (BarCodeResult Is Nothing) Then
			' An empty table closes the cursor and returns False, which is also logged as a
			' warning.
			BarCodeResult.Close()
			FindOK = False
		End If

		If FindOK Then
			' get first record
			InitBarCode(ACSkiBarCode)
		End If

		If Not FindOK Then
			GGlobal.GSDControlI.Error.Init(GGlobal.MMessage, MyDomain, Error_Renamed.EFindFirstBarCode, GBasic.GDeclaration.EErrorLevel.ElWarning, "GMACSki", "FindFirstBarCode")
		End If
		FindFirstBarCode = FindOK
	End Function

	''' <summary>
	''' Advances BarCodeResult and copies the next layout row. At the end it closes the cursor and
	''' returns False without logging, which is the signal to stop looping.
	''' </summary>
	Public Function FindNextBarCode(ByRef ACSkiBarCode As GACSkiBarCode) As Boolean
		Dim FindOK As Boolean


		FindOK = True
		' The cursor is moved before reading, because the current row was already handed out.
		BarCodeResult.MoveNext()
		If BarCodeResult.EOF = True Then
			FindOK = False
			BarCodeResult.Close()
		End If

		If FindOK Then
			' get result
			InitBarCode(ACSkiBarCode)
		End If

		FindNextBarCode = FindOK

	End Function

	' given a result moves its values into the given barcode parameter
	Private Sub InitBarCode(ByRef ACSkiBarCode As GACSkiBarCode) 'UPGRADE_WARNING: Couldn't resolve default property of object BarCodeResult(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
		' The source is the class field BarCodeResult, so this is only meaningful between a
		' successful FindFirstBarCode and the False that ends FindNextBarCode.
		ACSkiBarCode.GPrinterType = CInt(BarCodeResult.rdoColumns("GPrinterType").Value)
		'UPGRADE_WARNING: Couldn't resolve default property of object BarCodeResult(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
		ACSkiBarCode.GPaperSource = CInt(BarCodeResult.rdoColumns("GPaperSource").Value)
		'UPGRADE_WARNING: Couldn't resolve default property of object BarCodeResult(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
		ACSkiBarCode.GXPos = CShort(BarCodeResult.rdoColumns("GXPos").Value)
		'UPGRADE_WARNING: Couldn't resolve default property of object BarCodeResult(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
		ACSkiBarCode.GYPos = CShort(BarCodeResult.rdoColumns("GYPos").Value)
		'UPGRADE_WARNING: Couldn't resolve default property of object BarCodeResult(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
		ACSkiBarCode.GXDim = CShort(BarCodeResult.rdoColumns("GXDim").Value)
		'UPGRADE_WARNING: Couldn't resolve default property of object BarCodeResult(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
		ACSkiBarCode.GYDim = CShort(BarCodeResult.rdoColumns("GYDim").Value)
		'UPGRADE_WARNING: Couldn't resolve default property of object BarCodeResult(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
		ACSkiBarCode.GWritingDirection = CInt(BarCodeResult.rdoColumns("GWritingDirection").Value)
		'UPGRADE_WARNING: Couldn't resolve default property of object BarCodeResult(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
		ACSkiBarCode.GStyle = CInt(BarCodeResult.rdoColumns("GStyle").Value)
	End Sub

	''' <summary>
	''' Splits sTicketCode into a product type code and a usage, and checks through GDataProxy that
	''' such a ticket exists. It then collects every customer-type link and validity link row that
	''' matches that ticket's customer type, unit, usage and product type. It returns False, with no
	''' warning, when the ticket is unknown or the query fails. A successful query with no matching
	''' rows returns True with an empty collection.
	''' </summary>
	Public Function FindDataFromG7TicketCode(ByVal CompanyCode As GBString, ByVal sTicketCode As String, ByRef ACSkiDatas As GCollectionGACSkiFindData) As Boolean
		Dim ACSkiUnitUsage As New GBInteger
		Dim SQLQuery As String
		Dim MyResult As GMDBResultSet = Nothing
		Dim BSProductTypeCode As New GBString
		Dim Ticket As GTicket

		' GTicketCodeUsage splits the ticket code for this company. Only its Code and Usage are
		' used afterwards.
		Dim G7TicketAlternateCodeUsage As GTicketCodeUsage = New GTicketCodeUsage(CompanyCode.Value, sTicketCode)
		BSProductTypeCode.Value = G7TicketAlternateCodeUsage.Code
		ACSkiUnitUsage.Value = G7TicketAlternateCodeUsage.Usage
		G7TicketAlternateCodeUsage = Nothing

		'Find Ticket
		Ticket = GDataProxy.GetTicket(CompanyCode, BSProductTypeCode, ACSkiUnitUsage.Value)

		'Does not exist EV Ticket
		If Ticket Is Nothing Then
			' ACSkiDatas is left exactly as the caller passed it when no ticket is found.
			Return False
		End If

		'set collection
		ACSkiDatas = New GCollectionGACSkiFindData

		SQLQuery = "SELECT CTL.InternalRef as CTL_InternalRef, CTL.ACSkiCustomerType_SDInternalRef, CTL.GProductType_Code as CTL_GProductType_Code, CTL.GProductType_CompanyCode as CTL_GProductType_CompanyCode,"
		SQLQuery = SQLQuery & "CTL.GCustomerType_Code, CTL.GCustomerType_CompanyCode, CTL.GContractCustomer_Code, CTL.GContractCustomer_CompanyCode, CTL.GPriceGroup_Code, CTL.GPriceGroup_CompanyCode, "
		SQLQuery = SQLQuery & " CTL.GMoreInfo_Code, CTL.GMoreInfo_CompanyCode, CTL.GMoreInfo_Value,"
		SQLQuery = SQLQuery & "VL.InternalRef as VL_InternalRef, VL.ACSkiValidity_SDInternalRef, VL.GProductType_Code as VL_GProductType_Code, VL.GProductType_CompanyCode as VL_GProductType_CompanyCode, VL.GUnit_Code, VL.GUnit_CompanyCode, VL.GUsage"
		SQLQuery = SQLQuery & " FROM ACSkiCustomerTypeLink CTL, ACSkiCustomerType CT, ACSkiValidityLink VL, ACSkiValidity V, ACSkiTicket T"
		' VBtoSQLEgal supplies the whole comparison, operator included, since no "=" is written
		' after the column name.
		SQLQuery = SQLQuery & " WHERE CTL.GCustomerType_Code" & Ticket.CustomerType_Code.VBtoSQLEgal
		SQLQuery = SQLQuery & " AND CTL.GCustomerType_CompanyCode" & Ticket.CustomerType_CompanyCode.VBtoSQLEgal
		SQLQuery = SQLQuery & " AND VL.GUnit_Code" & Ticket.Unit_Code.VBtoSQLEgal
		SQLQuery = SQLQuery & " AND VL.GUnit_CompanyCode" & Ticket.Unit_CompanyCode.VBtoSQLEgal
		SQLQuery = SQLQuery & " AND VL.GUsage=" & ACSkiUnitUsage.VBtoSQL
		' A row matches on product type in one of two ways. First, the customer-type link names
		' the ticket's product type and the validity link names the same one or none. Second, the
		' customer-type link names none and the validity link names the ticket's product type.
		' Example: a customer-type link with a null product type and a validity link with the
		' ticket's product type is kept.
		SQLQuery = SQLQuery & " AND((CTL.GProductType_Code" & Ticket.ProductType_Code.VBtoSQLEgal
		SQLQuery = SQLQuery & " AND CTL.GProductType_CompanyCode" & Ticket.ProductType_CompanyCode.VBtoSQLEgal
		SQLQuery = SQLQuery & " AND ((VL.GProductType_Code=CTL.GProductType_Code AND VL.GProductType_CompanyCode=CTL.GProductType_CompanyCode) OR VL.GProductType_Code IS NULL))"
		SQLQuery = SQLQuery & "OR (CTL.GProductType_Code IS NULL AND VL.GProductType_Code" & Ticket.ProductType_Code.VBtoSQLEgal
		SQLQuery = SQLQuery & " AND VL.GProductType_CompanyCode" & Ticket.ProductType_CompanyCode.VBtoSQLEgal & "))"
		' These joins tie each link to its parent rows and require an ACSkiTicket that uses both
		' parents.
		SQLQuery = SQLQuery & " AND CTL.ACSkiCustomerType_SDinternalRef=CT.SDInternalRef"
		SQLQuery = SQLQuery & " AND VL.ACSkiValidity_SDInternalRef=V.SDInternalRef"
		SQLQuery = SQLQuery & " AND T.ACSkiCustomerType_SDInternalRef=CT.SDInternalRef"
		SQLQuery = SQLQuery & " AND T.ACSkiValidity_SDInternalRef=V.SDInternalRef"
		If GGlobal.MDB.ExecuteQueryWithResultNoNbr(SQLQuery, MyResult) = False Then
			Return False
		End If
		' The loop reads every row until EOF and builds a fresh GACSkiFindData for each one, so
		' every row becomes a separate entry in the collection.
		While MyResult.EOF = False
'UPGRADE_WARNING: Couldn't resolve default property of object MyResult(...).rdoColumns. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
'UPGRADE_WARNING: Couldn't resolve default property of object MyResult(...).rdoColumns. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
			Dim NewFindData As New GACSkiFindData
			' Product type columns are read through their CTL_ aliases, because both link tables
			' have product type columns.
			With NewFindData.ACSkiCustomerTypeLink
				.InternalRef = MyResult.rdoColumns("CTL_InternalRef").Value
				.ACSkiCustomerType_SDInternalRef = MyResult.rdoColumns("ACSkiCustomerType_SDInternalRef").Value
				.GProductType_Code.SQLToVB(MyResult.rdoColumns("CTL_GProductType_Code").Value)
				.GCustomerType_Code.SQLToVB(MyResult.rdoColumns("GCustomerType_Code").Value)
				.GContractCustomer_Code.SQLToVB(MyResult.rdoColumns("GContractCustomer_Code").Value)
				.GPriceGroup_Code.SQLToVB(MyResult.rdoColumns("GPriceGroup_Code").Value)
				.GMoreInfo_Code.SQLToVB(MyResult.rdoColumns("GMoreInfo_Code").Value)
				.GMoreInfo_Value.SQLToVB(MyResult.rdoColumns("GMoreInfo_Value").Value)
				.GContractCustomer_CompanyCode.SQLToVB(MyResult.rdoColumns("GContractCustomer_CompanyCode"))
				.GPriceGroup_CompanyCode.SQLToVB(MyResult.rdoColumns("GPriceGroup_CompanyCode"))
				.GProductType_CompanyCode.SQLToVB(MyResult.rdoColumns("CTL_GProductType_CompanyCode"))
				.GCustomerType_CompanyCode.SQLToVB(MyResult.rdoColumns("GCustomerType_CompanyCode"))
				.GMoreInfo_CompanyCode.SQLToVB(MyResult.rdoColumns("GMoreInfo_CompanyCode"))

			End With
			' The VL_ aliases keep the validity link's product type apart from the customer-type
			' link's.
			With NewFindData.ACSkiValidityLink
				.InternalRef = MyResult.rdoColumns("VL_InternalRef").Value
				.ACSkiValidity_SDInternalRef = MyResult.rdoColumns("ACSkiValidity_SDInternalRef").Value
				.GProductType_Code.SQLToVB(MyResult.rdoColumns("VL_GProductType_Code"))
				.GUnit_Code.SQLToVB(MyResult.rdoColumns("GUnit_Code"))
				.GUsage = MyResult.rdoColumns("GUsage").Value
				.GUnit_CompanyCode.SQLToVB(MyResult.rdoColumns("GUnit_CompanyCode"))
				.GProductType_CompanyCode.SQLToVB(MyResult.rdoColumns("VL_GProductType_CompanyCode"))
			End With
			ACSkiDatas.Add(NewFindData)
			MyResult.MoveNext()
		End While


		MyResult.Close()
		Return True

	End Function

    ''' <summary>
    ''' Returns Nothing when the query fails or finds no links for this customer type and validity
    ''' pair. Otherwise it returns an answer whose Tickets list holds each distinct ticket that
    ''' IsExistTicket confirms. Success is set to True only when at least one ticket was confirmed.
    ''' </summary>
    Public Function FindG7Link(ByVal CustomerTypeRef As Integer, ByVal ValidityRef As Integer) As GDeclaration.FindG7LinkAnswer

        Dim sSQL As String = ""
        'SELECT link tickets (s lines due to in grouped column like) 
        sSQL &= "SELECT DISTINCTROW CTL.GProductType_Code AS CTL_PT, CTL.GProductType_CompanyCode AS CTL_PTComp,"
        sSQL &= "CTL.GCustomerType_Code, CTL.GCustomerType_CompanyCode, VL.GUnit_Code, VL.GUnit_CompanyCode, VL.GUsage,"
        sSQL &= "VL.GProductType_Code AS VL_PT, VL.GProductType_CompanyCode AS VL_PTComp,"
        sSQL &= "CTL.GContractCustomer_Code, CTL.GContractCustomer_CompanyCode, CTL.GPriceGroup_Code, CTL.GPriceGroup_CompanyCode"
        sSQL &= " FROM ACSkiCustomerTypeLink AS CTL, ACSkiValidityLink AS VL"
        sSQL = sSQL & " WHERE VL.ACSkiValidity_SDInternalRef=" + ValidityRef.ToString
        sSQL = sSQL & " AND CTL.ACSkiCustomerType_SDInternalRef=" + CustomerTypeRef.ToString
        ' Same product type rule as FindDataFromG7TicketCode, with one difference: links where
        ' both product types are null are left out.
        sSQL = sSQL & " AND (" _
             & "    (" _
             & "         CTL.GProductType_Code  IS NOT NULL AND" _
             & "         (" _
             & "              (VL.GProductType_Code = CTL.GProductType_Code AND VL.GProductType_CompanyCode =  CTL.GProductType_CompanyCode)" _
             & "              OR VL.GProductType_Code IS  NULL" _
             & "         )" _
             & "    )" _
             & "    OR   " _
             & "    (CTL.GProductType_Code IS NULL AND VL.GProductType_Code IS NOT NULL)" _
           & " )"
        ' Sorting on every key column puts rows with the same key next to each other. Comparing
        ' each row with the previous one then skips consecutive duplicates without running a
        ' lookup for them.
        sSQL = sSQL & " ORDER BY CTL.GCustomerType_CompanyCode, CTL.GCustomerType_Code,VL.GUnit_CompanyCode, VL.GUnit_Code,VL.GUsage,CTL.GProductType_CompanyCode,CTL.GProductType_Code,VL.GProductType_CompanyCode,VL.GProductType_Code"
        Dim mms As GBasic.GMDBResultSet = Nothing
        Dim icount As Integer
        If Not GGlobal.MDB.ExecuteQueryWithResult(sSQL, mms, icount) Then
            Return Nothing
        End If
        ' The result set is closed before returning Nothing, so nothing stays open on the empty
        ' path.
        If icount = 0 Then
            mms.Close()
            Return Nothing
        End If

        Dim mres As GDeclaration.FindG7LinkAnswer
        mres = New GDeclaration.FindG7LinkAnswer
        ' Keys are compared with GTicketCodeUsage's own equality, which keeps a ticket reached
        ' through different link rows from being added twice.
        Dim found As New Dictionary(Of GBasic.GTicketCodeUsage, GBasic.GTicketCodeUsage)
        'build result for GPayment
        Dim previous As STicketKey
        ' previous starts as a default structure, so the first row is compared against empty
        ' values.
        Dim current As STicketKey
        Dim gs As GBasic.GTicketCodeUsage
        While mms.EOF = False
            current.ProductType_Code = GBasic.GBString.ConvertFromSQL(mms.rdoColumns("CTL_PT").Value)
            ' The customer-type link's product type is preferred. When it is empty, the validity
            ' link's product type and company are used instead.
            If current.ProductType_Code <> "" Then
                current.ProductType_CompanyCode = GBasic.GBString.ConvertFromSQL(mms.rdoColumns("CTL_PTComp").Value)
            Else
                current.ProductType_Code = GBasic.GBString.ConvertFromSQL(mms.rdoColumns("VL_PT").Value)
                current.ProductType_CompanyCode = GBasic.GBString.ConvertFromSQL(mms.rdoColumns("VL_PTComp").Value)
            End If
            current.CustomerType_Code = GBasic.GBString.ConvertFromSQL(mms.rdoColumns("GCustomerType_Code").Value)
            current.CustomerType_CompanyCode = GBasic.GBString.ConvertFromSQL(mms.rdoColumns("GCustomerType_CompanyCode").Value)
            current.Unit_Code = GBasic.GBString.ConvertFromSQL(mms.rdoColumns("GUnit_Code").Value)
            current.Unit_CompanyCode = GBasic.GBString.ConvertFromSQL(mms.rdoColumns("GUnit_CompanyCode").Value)
            current.Usage = mms.rdoColumns("GUsage").Value
            ' Rows whose key equals the previous row's key, for example rows that differ only in
            ' contract customer or price group, are skipped.
            If Not current.IsEqualTo(previous) Then
                previous = current
                gs = New GBasic.GTicketCodeUsage
                gs.Usage = current.Usage
                ' gs has only its Usage set before this call. Its CompanyCode and Code are handed
                ' to IsExistTicket, which is the only place here where they can receive values
                ' before gs is stored.
                If UpgradeSupport.GDataGDGlobal_definst.GD.IsExistTicket(current.ProductType_CompanyCode, _
                                            current.ProductType_Code, _
                                            current.CustomerType_CompanyCode, _
                                            current.CustomerType_Code, _
                                            current.Unit_CompanyCode, _
                                            current.Unit_Code, _
                                            current.Usage, gs.CompanyCode, gs.Code) AndAlso found.ContainsKey(gs) = False Then
                    found.Add(gs, gs)
                    ' icount is the number of rows the query returned, not the number of tickets
                    ' found. The B2B and price group fields are filled only for a single-row
                    ' result and otherwise keep their defaults.
                    If icount = 1 Then
                        'All columns have the same data for each ticket 
                        'When a same ticket is linked several times
                        'Any row is OK
                        mres.B2BCode = GBasic.GBString.ConvertFromSQL(mms.rdoColumns("GContractCustomer_Code").Value)
                        mres.B2BCompanyCode = GBasic.GBString.ConvertFromSQL(mms.rdoColumns("GContractCustomer_CompanyCode").Value)
                        mres.PriceGroupCode = GBasic.GBString.ConvertFromSQL(mms.rdoColumns("GPriceGroup_Code").Value)
                        mres.PriceGroupCompanyCode = GBasic.GBString.ConvertFromSQL(mms.rdoColumns("GPriceGroup_CompanyCode").Value)
                    End If
                End If
            End If
            mms.MoveNext()
        End While
        mms.Close()

        ' When no ticket was confirmed, the answer is still returned, but Success and Tickets are
        ' left as the constructor set them.
        If found.Count > 0 Then
            mres.Success = True
            mres.Tickets = New GBasic.GTicketCodeUsageCollection
            For Each xel As GBasic.GTicketCodeUsage In found.Values
                mres.Tickets.Add(xel)
            Next
        End If

        Return mres
	End Function

	''' <summary>
	''' Returns True when a validity link in the given domain has the same unit, usage and product
	''' type as ACSkiValidityLink. It returns False on no match or on a failed query, without
	''' logging a warning.
	''' </summary>
	Public Function IsExistValidityLink(ByVal SDDomainCode As Short, ByVal ACSkiValidityLink As GACSkiValidityLink) As Boolean
		Dim SQLQuery As String
		Dim MyResult As GMDBResultSet = Nothing
		Dim Nbr As Integer

		SQLQuery = "SELECT InternalRef"
		SQLQuery = SQLQuery & " FROM ACSkiValidityLink,ACSkiValidity"
		' The unqualified column names are resolved across the two joined tables, so the domain
		' code is filtered through the joined validity row.
		SQLQuery = SQLQuery & " WHERE ACSkiValidity_SDInternalRef=SDInternalRef"
		SQLQuery = SQLQuery & " AND SDDomainCode=" & CStr(SDDomainCode)
		SQLQuery = SQLQuery & " AND GUnit_Code" & ACSkiValidityLink.GUnit_Code.VBtoSQLEgal
		SQLQuery = SQLQuery & " AND GUnit_CompanyCode" & ACSkiValidityLink.GUnit_CompanyCode.VBtoSQLEgal
		SQLQuery = SQLQuery & " AND GUsage=" & CStr(ACSkiValidityLink.GUsage)
		SQLQuery = SQLQuery & " AND GProductType_Code" & ACSkiValidityLink.GProductType_Code.VBtoSQLEgal
		SQLQuery = SQLQuery & " AND GProductType_CompanyCode" & ACSkiValidityLink.GProductType_CompanyCode.VBtoSQLEgal
		' request
		IsExistValidityLink = GGlobal.MDB.ExecuteQueryWithResult(SQLQuery, MyResult, Nbr) And (Nbr > 0)

		If Not (MyResult Is Nothing) Then MyResult.Close()
	End Function

	''' <summary>
	''' Loads the first ticket found for a customer type and validity pair. It returns False,
	''' without logging, when nothing matches or the query fails.
	''' </summary>
	Public Function FindSkiTicket(ByVal ACSkiCustomerType_SDInternalRef As Integer, ByVal ACSkiValidity_SDInternalRef As Integer, ByRef ACSkiTicket As GACSkiTicket) As Boolean
		Dim SQLQuery As String
		Dim MyResult As GMDBResultSet = Nothing
		Dim Nbr As Integer

		SQLQuery = "SELECT *"
		SQLQuery = SQLQuery & " FROM ACSkiTicket"
		SQLQuery = SQLQuery & " WHERE ACSkiCustomerType_SDInternalRef=" & CStr(ACSkiCustomerType_SDInternalRef)
		SQLQuery = SQLQuery & " AND ACSkiValidity_SDInternalRef=" & CStr(ACSkiValidity_SDInternalRef)
		' request
		FindSkiTicket = GGlobal.MDB.ExecuteQueryWithResult(SQLQuery, MyResult, Nbr) And (Nbr > 0)

		' The ticket is copied only on a positive result, so ACSkiTicket is left untouched
		' otherwise.
		If FindSkiTicket Then
			' get result
			InitACSkiTicket(ACSkiTicket, MyResult)
		End If

		If Not (MyResult Is Nothing) Then MyResult.Close()
	End Function

	''' <summary>
	''' Removes every bar code layout row, using the same optional transaction and warning pattern
	''' as DeleteBarCode.
	''' </summary>
	Public Function DeleteAllBarCode(ByRef GCommit As Boolean) As Boolean
		Dim SQLQuery As String
		Dim DelOK As Boolean = True

		SQLQuery = "DELETE FROM ACSkiBarCode"

		If GCommit Then
			DelOK = GGlobal.BeginTransactionGGSDC()
		End If

		If DelOK Then
			DelOK = GGlobal.MDB.ExecuteQuery(SQLQuery)
		End If

		If GCommit Then
			Call GGlobal.EndTransactionGGSDC(DelOK)
		End If

		If Not DelOK Then
			Call GGlobal.GSDControlI.Error.Init(GGlobal.MMessage, MyDomain, Error_Renamed.EDeleteAllBarCode, GBasic.GDeclaration.EErrorLevel.ElWarning, "GMACSki", "DeleteAllBarCode")
		End If

		DeleteAllBarCode = DelOK
	End Function


End Class
