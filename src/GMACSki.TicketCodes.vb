' Stores and removes ski ticket data (customer types, validities and their credit detail rows,
' free-time credits, and the standard, TempoSki and free-time ticket code parameters) by building
' SQL text and running it through GGlobal.MDB. Most write methods follow one pattern: build the
' statement, open a transaction only when GCommit is True, execute only while the running result
' is still True, end the transaction with that result, report a failure through
' GSDControlI.Error.Init, and return the Boolean. When GCommit is False nothing here opens or ends
' a transaction, so the caller decides how the statement is grouped with others. The Find methods
' fill a caller-supplied object from the query's current row and close the result set on every
' path. DeleteAllDatabase resets the data by copying a model database file over the working one
' between a disconnect and a reconnect.
Option Strict Off
Option Explicit On

Imports GSDControl.GGlobal
Imports GSDControl.GDeclaration
Imports GBasic.GDeclarationCS
Imports GBasic.GConstBasicCS

Partial Class GMACSki

	''' <summary>
	''' Removes a customer type together with its link rows, running the steps as a chain in which
	''' each step runs only if every earlier one returned True. Unlike the single-table methods
	''' further down, no error is reported through Error.Init here, so a False return is the only
	''' signal of failure.
	''' </summary>
	Public Function DeleteWithLinkCustomerType(ByRef ACSkiCustomerType As GACSkiCustomerType, ByVal GCommit As Boolean) As Boolean
		Dim SQLQuery As String
		Dim SQLLink As String
		SQLQuery = ""
		SQLLink = ""
		DeleteWithLinkCustomerType = True
		
		' If the transaction cannot be opened the function is already False, so no statement runs,
		' but EndTransactionGGSDC is still called below with False.
		If GCommit Then
			DeleteWithLinkCustomerType = GGlobal.BeginTransactionGGSDC()
		End If

		' The link rows, which point at the customer type through ACSkiCustomerType_SDInternalRef,
		' are deleted before the customer type row itself, so no link row is left referring to a
		' removed parent.
		If DeleteWithLinkCustomerType Then
			SQLLink = " DELETE FROM ACSkiCustomerTypeLink"
			SQLLink = SQLLink & " WHERE ACSkiCustomerType_SDInternalRef=" & ACSkiCustomerType.SDInternalRef
		End If

		If DeleteWithLinkCustomerType Then
			DeleteWithLinkCustomerType = (GGlobal.MDB.ExecuteQuery(SQLLink))
		End If

		If DeleteWithLinkCustomerType Then
			SQLQuery = " DELETE FROM ACSkiCustomerType "
			SQLQuery = SQLQuery & " WHERE SDInternalRef=" & ACSkiCustomerType.SDInternalRef
		End If

		If DeleteWithLinkCustomerType Then
			DeleteWithLinkCustomerType = (GGlobal.MDB.ExecuteQuery(SQLQuery))
		End If

		' Runs on every path when GCommit is True, including after a failed begin or a failed
		' delete, and passes the final outcome on.
		If GCommit Then
			GGlobal.EndTransactionGGSDC(DeleteWithLinkCustomerType)
		End If
	End Function

	''' <summary>
	''' Removes a validity in three steps: its link rows, then its credit detail row from the table
	''' that matches its law-control kind, then the validity row. The first failure stops all later
	''' steps, and with GCommit True the outcome is handed to EndTransactionGGSDC.
	''' </summary>
	Public Function DeleteWithLinkValidity(ByRef ACSkiValidity As GACSkiValidity, ByVal GCommit As Boolean) As Boolean
		Dim SQLQuery As String
		Dim SQLLink As String
		SQLQuery = ""
		SQLLink = ""
		DeleteWithLinkValidity = True

		If GCommit Then
			DeleteWithLinkValidity = GGlobal.BeginTransactionGGSDC()
		End If
		
		If DeleteWithLinkValidity Then
			SQLLink = " DELETE FROM ACSkiValidityLink"
			SQLLink = SQLLink & " WHERE ACSkiValidity_SDInternalRef=" & ACSkiValidity.SDInternalRef
		End If

		If DeleteWithLinkValidity Then
			DeleteWithLinkValidity = (GGlobal.MDB.ExecuteQuery(SQLLink))
		End If
		
		' SQLLink is reused here as the name of the detail table. For example, SDLawControl =
		' ELCHourCredit selects ACSkiHourCredit and yields DELETE FROM ACSkiHourCredit WHERE
		' ACSkiValidity_SDInternalRef=<ref>. A value outside the seven cases leaves SQLLink empty,
		' so the detail step is skipped and the validity row is still deleted.
		If DeleteWithLinkValidity Then
			SQLLink = ""
			Select Case ACSkiValidity.SDLawControl
				Case ELawControl.ELCTimeCredit
					SQLLink = "ACSkiTimeCredit"
				Case ELawControl.ELCNoConsTimeCredit
					SQLLink = "ACSkiNoConsecutiveTimeCredit"
				Case ELawControl.ELCPointCredit
					SQLLink = "ACSkiPointCredit"
				Case ELawControl.ELCHourCredit
					SQLLink = "ACSkiHourCredit"
				Case ELawControl.ELCMultiCredit
					SQLLink = "ACSkiMultiCredit"
				Case ELawControl.ELCSectionCredit
					SQLLink = "ACSkiSectionCredit"
				Case ELawControl.ELCFreeTimeCredit
					SQLLink = "ACSkiFreeTimeCredit"
			End Select
			If SQLLink <> "" Then
				SQLLink = " DELETE FROM " & SQLLink
				SQLLink = SQLLink & " WHERE ACSkiValidity_SDInternalRef=" & ACSkiValidity.SDInternalRef
				If DeleteWithLinkValidity Then
					DeleteWithLinkValidity = GGlobal.MDB.ExecuteQuery(SQLLink)
				End If
			End If
		End If

		' The validity row goes last, after every row that refers to it through
		' ACSkiValidity_SDInternalRef.
		If DeleteWithLinkValidity Then
			SQLQuery = " DELETE FROM ACSkiValidity"
			SQLQuery = SQLQuery & " WHERE SDInternalRef=" & ACSkiValidity.SDInternalRef
		End If

		If DeleteWithLinkValidity Then
			DeleteWithLinkValidity = (GGlobal.MDB.ExecuteQuery(SQLQuery))
		End If

		If GCommit Then
			GGlobal.EndTransactionGGSDC(DeleteWithLinkValidity)
		End If
	End Function

#Region "TOOLS"
	''' <summary>
	''' Replaces the working database file with a copy of the model database and reconnects. The
	''' connection is dropped first so the working file is not in use while it is overwritten.
	''' </summary>
	Public Function DeleteAllDatabase() As Boolean
		GGlobal.GSDControlI.DisconnectDB()
		Dim ModelDB As String
		Dim WorkingDB As String
		' The model file is read from under the G7Path folder, and the working file under the
		' GPath folder is the one that gets replaced.
		ModelDB = UpgradeSupport.GBasicGBGlobal_definst.GB.G7Path & "\MODELDB\GSDControl.mdb"
		WorkingDB = UpgradeSupport.GBasicGBGlobal_definst.GB.GPath & "\DB\GSDControl.mdb"
		DeleteAllDatabase = UpgradeSupport.GBasicGBGlobal_definst.GB.CopyFile(ModelDB, WorkingDB, False)
		' When the copy fails the function returns False at once and ConnectDB is not called, so
		' the database stays disconnected after the call.
		If Not DeleteAllDatabase Then
			DeleteAllDatabase = False
			Exit Function
		End If
		DeleteAllDatabase = GGlobal.GSDControlI.ConnectDB()
	End Function
#End Region

#Region "ACSkiFreeTimeCredit"

    ''' <summary>
    ''' Inserts one free-time credit row keyed by its validity reference. Every value is appended in
    ''' its default string form with no quoting or conversion, so the text each field produces must
    ''' already be something the database accepts in that position.
    ''' </summary>
    Public Function AddNewFreeTimeCredit(ByRef ACSkiFreeTimeCredit As GACSkiFreeTimeCredit, ByRef GCommit As Boolean) As Boolean

        Dim SQLQuery As String
        Dim Result As Boolean

        Result = True

        SQLQuery = " INSERT INTO ACSkiFreeTimeCredit (ACSkiValidity_SDInternalRef,SDRefUnit,"
        SQLQuery = SQLQuery & "SDNumberOfUnit,SDInsuranceCredit,SDWithInsurance,SDEndValidity)"
        SQLQuery = SQLQuery & " VALUES (" & ACSkiFreeTimeCredit.ACSkiValidity_SDInternalRef
        SQLQuery = SQLQuery & "," & ACSkiFreeTimeCredit.SDRefUnit
        SQLQuery = SQLQuery & "," & ACSkiFreeTimeCredit.SDNumberOfUnit
        SQLQuery = SQLQuery & "," & ACSkiFreeTimeCredit.SDInsuranceCredit
        SQLQuery = SQLQuery & "," & ACSkiFreeTimeCredit.SDWithInsurance
        SQLQuery = SQLQuery & "," & ACSkiFreeTimeCredit.SDEndValidity
        SQLQuery = SQLQuery & ")"

        ' Same transaction pattern as elsewhere: a failed begin sets Result False, which skips the
        ' execute and leads to the error report below.
        If GCommit Then
            Result = GGlobal.BeginTransactionGGSDC()
        End If

        If Result Then
            Result = GGlobal.MDB.ExecuteQuery(SQLQuery)
        End If

        If GCommit Then
            GGlobal.EndTransactionGGSDC(Result)
        End If

        ' The error is recorded after the transaction has already been ended, and it carries this
        ' method's own error code and name so callers can tell which step failed.
        If Not Result Then
            GGlobal.GSDControlI.Error.Init(MMessage, MyDomain,
                     Error_Renamed.EAddNewFreeTimeCredit,
                     GBasic.GDeclaration.EErrorLevel.ElError,
                     "GMACSki",
                     "AddNewFreeTimeCredit", "", "", 0, "")
        End If

        AddNewFreeTimeCredit = Result

    End Function

    ''' <summary>
    ''' Rewrites every field of the free-time credit except its key. The WHERE clause matches on
    ''' ACSkiValidity_SDInternalRef, so every row with that validity reference receives the same
    ''' values.
    ''' </summary>
    Public Function UpdateFreeTimeCredit(ByRef ACSkiFreeTimeCredit As GACSkiFreeTimeCredit, ByRef GCommit As Boolean) As Boolean

        Dim SQLQuery As String
        Dim Result As Boolean

        Result = True

        SQLQuery = " UPDATE ACSkiFreeTimeCredit SET " & _
                   " SDRefUnit = " & ACSkiFreeTimeCredit.SDRefUnit & _
                   ", SDNumberOfUnit = " & ACSkiFreeTimeCredit.SDNumberOfUnit & _
                   ", SDInsuranceCredit = " & ACSkiFreeTimeCredit.SDInsuranceCredit & _
                   ", SDWithInsurance = " & ACSkiFreeTimeCredit.SDWithInsurance & _
                   ", SDEndValidity = " & ACSkiFreeTimeCredit.SDEndValidity & _
                   " WHERE ACSkiValidity_SDInternalRef = " & ACSkiFreeTimeCredit.ACSkiValidity_SDInternalRef

        If GCommit Then
            Result = GGlobal.BeginTransactionGGSDC()
        End If

        If Result Then
            Result = GGlobal.MDB.ExecuteQuery(SQLQuery)
        End If

        If GCommit Then
            GGlobal.EndTransactionGGSDC(Result)
        End If

        If Not Result Then
            GGlobal.GSDControlI.Error.Init(MMessage, MyDomain,
                     Error_Renamed.EUpdateFreeTimeCredit,
                     GBasic.GDeclaration.EErrorLevel.ElError,
                     "GMACSki",
                     "UpdateFreeTimeCredit", "", "", 0, "")
        End If

        UpdateFreeTimeCredit = Result

    End Function

    ''' <summary>
    ''' Loads the free-time credit for one validity into the caller's object and returns True only
    ''' if the query succeeds and returns at least one row.
    ''' </summary>
    Public Function FindFreeTimeCredit(ByRef ACSkiValidity_SDInternalRef As Integer, ByRef ACSkiFreeTimeCredit As GACSkiFreeTimeCredit) As Boolean

        Dim SQLQuery As String
        Dim rdoResult As GBasic.GMDBResultSet = Nothing
        Dim nbRows As Integer
        Dim Result As Boolean

        Result = True

        SQLQuery = "SELECT ACSkiValidity_SDInternalRef,SDRefUnit,SDNumberOfUnit,"
        SQLQuery = SQLQuery & "SDInsuranceCredit,SDWithInsurance,SDEndValidity"
        SQLQuery = SQLQuery & " FROM ACSkiFreeTimeCredit"
        SQLQuery = SQLQuery & " WHERE ACSkiValidity_SDInternalRef=" & ACSkiValidity_SDInternalRef
        ' The Boolean from the query call is overwritten here, so the True set above matters only
        ' as a starting value.
        Result = GGlobal.MDB.ExecuteQueryWithResult(SQLQuery, rdoResult, nbRows)

        If Result Then
            ' Only the result set's current row is read. A zero-row result is turned into a
            ' failure, so "not found" and "query failed" both return False and both report
            ' EFindFreeTimeCredit.
            If nbRows <> 0 Then
                ACSkiFreeTimeCredit.ACSkiValidity_SDInternalRef = rdoResult.rdoColumns("ACSkiValidity_SDInternalRef").Value
                ACSkiFreeTimeCredit.SDRefUnit = rdoResult.rdoColumns("SDRefUnit").Value
                ACSkiFreeTimeCredit.SDNumberOfUnit = rdoResult.rdoColumns("SDNumberOfUnit").Value
                ACSkiFreeTimeCredit.SDInsuranceCredit = rdoResult.rdoColumns("SDInsuranceCredit").Value
                ACSkiFreeTimeCredit.SDWithInsurance = rdoResult.rdoColumns("SDWithInsurance").Value
                ACSkiFreeTimeCredit.SDEndValidity = rdoResult.rdoColumns("SDEndValidity").Value
            Else
                Result = False
            End If
        End If

        If Not Result Then
            GGlobal.GSDControlI.Error.Init(MMessage, MyDomain,
                     Error_Renamed.EFindFreeTimeCredit,
                     GBasic.GDeclaration.EErrorLevel.ElError,
                     "GMACSki",
                     "FindFreeTimeCredit", "", "", 0, "")
        End If

        ' The result set may exist even when no row matched, so it is closed whenever it is set,
        ' independent of Result.
        If Not rdoResult Is Nothing Then
            rdoResult.Close()
        End If

        FindFreeTimeCredit = Result
    End Function

#End Region

#Region "ACSkiTicket"

    ''' <summary>
    ''' Clears every code parameter row of a ticket by deleting the standard, TempoSki and free-time
    ''' entries in that order through each object's own Delete, sharing the ticket's SDInternalRef
    ''' as the key. The first failure stops the rest. GCommit is passed unchanged to each Delete,
    ''' and this method opens no transaction of its own.
    ''' </summary>
    Public Function DeleteTicketAllCodeParameters(ByRef ACSkiTicket As GACSkiTicket, ByRef GCommit As Boolean) As Boolean
        Dim Result As Boolean
        Dim ACSkiTicketCodeFreeTime As GACSkiTicketCodeFreetime
        Dim ACSkiTicketCodeTemposki As GACSkiTicketCodeTempoSki
        Dim ACSkiTicketCodeStandard As GACSkiTicketCodeStandard

        ACSkiTicketCodeFreeTime = New GACSkiTicketCodeFreetime
        ACSkiTicketCodeTemposki = New GACSkiTicketCodeTempoSki
        ACSkiTicketCodeStandard = New GACSkiTicketCodeStandard

        ACSkiTicketCodeStandard.SDInternalRef = ACSkiTicket.SDInternalRef
        Result = ACSkiTicketCodeStandard.Delete(GCommit)

        If Result Then
            ACSkiTicketCodeTemposki.SDInternalRef = ACSkiTicket.SDInternalRef
            Result = ACSkiTicketCodeTemposki.Delete(GCommit)
        End If

        If Result Then
            ACSkiTicketCodeFreeTime.SDInternalRef = ACSkiTicket.SDInternalRef
            Result = ACSkiTicketCodeFreeTime.Delete(GCommit)
        End If

        DeleteTicketAllCodeParameters = Result
    End Function

#Region "ACSkiTicketCodeFreeTime"

    ''' <summary>
    ''' Inserts the free-time code row for a ticket. SDPointCredit is written through its own
    ''' VBtoSQL, so that object decides the SQL literal it becomes.
    ''' </summary>
    Public Function AddNewTicketCodeFreetime(ByRef ACSkiTicketCodeFreetime As GACSkiTicketCodeFreetime, ByRef GCommit As Boolean) As Boolean

        Dim SQLQuery As String
        Dim Result As Boolean

        Result = True

        SQLQuery = " INSERT INTO ACSkiTicketCodeFreetime (SDInternalRef, SDPointCredit)"
        SQLQuery = SQLQuery & " VALUES (" & ACSkiTicketCodeFreetime.SDInternalRef
        SQLQuery = SQLQuery & "," & ACSkiTicketCodeFreetime.SDPointCredit.VBtoSQL
        SQLQuery = SQLQuery & ")"

        If GCommit Then
            Result = GGlobal.BeginTransactionGGSDC()
        End If

        If Result Then
            Result = GGlobal.MDB.ExecuteQuery(SQLQuery)
        End If

        If GCommit Then
            GGlobal.EndTransactionGGSDC(Result)
        End If

        If Not Result Then
            GGlobal.GSDControlI.Error.Init(MMessage, MyDomain,
                     Error_Renamed.EAddNewTicketCodeFreetime,
                     GBasic.GDeclaration.EErrorLevel.ElError,
                     "GMACSki",
                     "AddNewTicketCodeFreetime", "", "", 0, "")
        End If

        AddNewTicketCodeFreetime = Result

    End Function

    ''' <summary>
    ''' Changes only SDPointCredit for the row whose SDInternalRef matches, and leaves the key as it
    ''' is.
    ''' </summary>
    Public Function UpdateTicketCodeFreetime(ByRef ACSkiTicketCodeFreetime As GACSkiTicketCodeFreetime, ByRef GCommit As Boolean) As Boolean

        Dim SQLQuery As String
        Dim Result As Boolean

        Result = True

        SQLQuery = " UPDATE ACSkiTicketCodeFreetime SET SDPointCredit=" & ACSkiTicketCodeFreetime.SDPointCredit.VBtoSQL
        SQLQuery = SQLQuery & " WHERE SDInternalRef = " & ACSkiTicketCodeFreetime.SDInternalRef

        If GCommit Then
            Result = GGlobal.BeginTransactionGGSDC()
        End If

        If Result Then
            Result = GGlobal.MDB.ExecuteQuery(SQLQuery)
        End If

        If GCommit Then
            GGlobal.EndTransactionGGSDC(Result)
        End If

        If Not Result Then
            GGlobal.GSDControlI.Error.Init(MMessage, MyDomain,
                     Error_Renamed.EUpdateTicketCodeFreetime,
                     GBasic.GDeclaration.EErrorLevel.ElError,
                     "GMACSki",
                     "UpdateTicketCodeFreetime", "", "", 0, "")
        End If

        UpdateTicketCodeFreetime = Result

    End Function

    ''' <summary>
    ''' Deletes the free-time code row for one SDInternalRef and follows the same transaction and
    ''' error-report pattern as the insert and update.
    ''' </summary>
    Public Function DeleteTicketCodeFreetime(ByRef ACSkiTicketCodeFreetime As GACSkiTicketCodeFreetime, ByRef GCommit As Boolean) As Boolean
        Dim SQLQuery As String
        Dim Result As Boolean
        Result = True

        SQLQuery = " DELETE FROM ACSkiTicketCodeFreetime"
        SQLQuery = SQLQuery & " WHERE SDInternalRef=" & ACSkiTicketCodeFreetime.SDInternalRef

        If GCommit Then
            Result = GGlobal.BeginTransactionGGSDC()
        End If

        If Result Then
            Result = GGlobal.MDB.ExecuteQuery(SQLQuery)
        End If

        If GCommit Then
            GGlobal.EndTransactionGGSDC(Result)
        End If
        If Not Result Then
            GGlobal.GSDControlI.Error.Init(MMessage, MyDomain,
                    Error_Renamed.EDeleteTicketCodeFreetime,
                    GBasic.GDeclaration.EErrorLevel.ElError,
                    "GMACSki",
                    "DeleteTicketCodeFreetime", "", "", 0, "")
        End If

        DeleteTicketCodeFreetime = Result
    End Function

    ''' <summary>
    ''' Loads a ticket's free-time code row. The object's SDInternalRef is taken from the argument,
    ''' not from the column, and SDPointCredit is set either from the value or to its null state.
    ''' </summary>
    Public Function FindTicketCodeFreetime(ByRef SDInternalRef As Integer, ByRef ACSkiTicketCodeFreetime As GACSkiTicketCodeFreetime) As Boolean
        Dim SQLQuery As String
        Dim rdoResult As GBasic.GMDBResultSet = Nothing
        Dim nbRows As Integer
        Dim Result As Boolean

        SQLQuery = "SELECT SDInternalRef, SDPointCredit"
        SQLQuery = SQLQuery & " FROM ACSkiTicketCodeFreetime"
        SQLQuery = SQLQuery & " WHERE SDInternalRef=" & SDInternalRef
        ' VB's And is not short-circuiting and evaluates its operands left to right, so nbRows is
        ' compared only after ExecuteQueryWithResult has set it. For example, a successful query
        ' with nbRows = 0 gives True And False, which is False.
        Result = GGlobal.MDB.ExecuteQueryWithResult(SQLQuery, rdoResult, nbRows) And (nbRows > 0)

        If Result Then
            ACSkiTicketCodeFreetime.SDInternalRef = SDInternalRef

            ' A DBNull column is mapped to SetNull instead of being converted. Otherwise the value
            ' is converted with CInt before SQLToVB, so a non-integer stored value is rounded by
            ' CInt.
            If Not IsDBNull(rdoResult.rdoColumns("SDPointCredit").Value) Then
                ACSkiTicketCodeFreetime.SDPointCredit.SQLToVB(CInt(rdoResult.rdoColumns("SDPointCredit").Value))
            Else
                ACSkiTicketCodeFreetime.SDPointCredit.SetNull()
            End If
        End If

        If Not Result Then
            GGlobal.GSDControlI.Error.Init(MMessage, MyDomain,
                     Error_Renamed.EFindTicketCodeFreetime,
                     GBasic.GDeclaration.EErrorLevel.ElError,
                     "GMACSki",
                     "FindTicketCodeFreetime", "", "", 0, "")
        End If

        If Not rdoResult Is Nothing Then
            rdoResult.Close()
        End If

        FindTicketCodeFreetime = Result
    End Function
#End Region

#Region "ACSkiTicketCodeTemposki"

    ''' <summary>
    ''' Inserts the TempoSki code row. GHourValue and GMinAmount each produce their own SQL literal
    ''' through VBtoSQL, in the same order as the column list.
    ''' </summary>
    Public Function AddNewTicketCodeTemposki(ByRef ACSkiTicketCodeTemposki As GACSkiTicketCodeTempoSki, ByRef GCommit As Boolean) As Boolean

        Dim SQLQuery As String
        Dim Result As Boolean

        Result = True

        SQLQuery = " INSERT INTO ACSkiTicketCodeTemposki (SDInternalRef, GHourValue, GMinAmount)"
        SQLQuery = SQLQuery & " VALUES (" & ACSkiTicketCodeTemposki.SDInternalRef
        SQLQuery = SQLQuery & "," & ACSkiTicketCodeTemposki.GHourValue.VBtoSQL
        SQLQuery = SQLQuery & "," & ACSkiTicketCodeTemposki.GMinAmount.VBtoSQL
        SQLQuery = SQLQuery & ")"

        If GCommit Then
            Result = GGlobal.BeginTransactionGGSDC()
        End If

        If Result Then
            Result = GGlobal.MDB.ExecuteQuery(SQLQuery)
        End If

        If GCommit Then
            GGlobal.EndTransactionGGSDC(Result)
        End If

        If Not Result Then
            GGlobal.GSDControlI.Error.Init(MMessage, MyDomain,
                     Error_Renamed.EAddNewTicketCodeTemposki,
                     GBasic.GDeclaration.EErrorLevel.ElError,
                     "GMACSki",
                     "AddNewTicketCodeTemposki", "", "", 0, "")
        End If

        AddNewTicketCodeTemposki = Result

    End Function

    ''' <summary>
    ''' Updates both TempoSki values for the matching SDInternalRef. The same VBtoSQL conversion as
    ''' the insert keeps the written literals consistent.
    ''' </summary>
    Public Function UpdateTicketCodeTemposki(ByRef ACSkiTicketCodeTemposki As GACSkiTicketCodeTempoSki, ByRef GCommit As Boolean) As Boolean

        Dim SQLQuery As String
        Dim Result As Boolean

        Result = True

        SQLQuery = " UPDATE ACSkiTicketCodeTemposki SET GHourValue=" & ACSkiTicketCodeTemposki.GHourValue.VBtoSQL
        SQLQuery = SQLQuery & ", GMinAmount=" & ACSkiTicketCodeTemposki.GMinAmount.VBtoSQL
        SQLQuery = SQLQuery & " WHERE SDInternalRef = " & ACSkiTicketCodeTemposki.SDInternalRef

        If GCommit Then
            Result = GGlobal.BeginTransactionGGSDC()
        End If

        If Result Then
            Result = GGlobal.MDB.ExecuteQuery(SQLQuery)
        End If

        If GCommit Then
            GGlobal.EndTransactionGGSDC(Result)
        End If

        If Not Result Then
            GGlobal.GSDControlI.Error.Init(MMessage, MyDomain,
                     Error_Renamed.EUpdateTicketCodeTemposki,
                     GBasic.GDeclaration.EErrorLevel.ElError,
                     "GMACSki",
                     "UpdateTicketCodeTemposki", "", "", 0, "")
        End If

        UpdateTicketCodeTemposki = Result

    End Function

    ''' <summary>
    ''' Deletes the TempoSki code row for one SDInternalRef, with the shared transaction and
    ''' error-report pattern.
    ''' </summary>
    Public Function DeleteTicketCodeTemposki(ByRef ACSkiTicketCodeTemposki As GACSkiTicketCodeTempoSki, ByRef GCommit As Boolean) As Boolean
        Dim SQLQuery As String
        Dim Result As Boolean
        Result = True

        SQLQuery = " DELETE FROM ACSkiTicketCodeTemposki"
        SQLQuery = SQLQuery & " WHERE SDInternalRef=" & ACSkiTicketCodeTemposki.SDInternalRef

        If GCommit Then
            Result = GGlobal.BeginTransactionGGSDC()
        End If

        If Result Then
            Result = GGlobal.MDB.ExecuteQuery(SQLQuery)
        End If

        If GCommit Then
            GGlobal.EndTransactionGGSDC(Result)
        End If
        If Not Result Then
            GGlobal.GSDControlI.Error.Init(MMessage, MyDomain,
                    Error_Renamed.EDeleteTicketCodeTemposki,
                    GBasic.GDeclaration.EErrorLevel.ElError,
                    "GMACSki",
                    "DeleteTicketCodeTemposki", "", "", 0, "")
        End If

        DeleteTicketCodeTemposki = Result
    End Function

    ''' <summary>
    ''' Loads a ticket's TempoSki code row and returns False, with EFindTicketCodeTemposki reported,
    ''' when the query fails or finds no row.
    ''' </summary>
    Public Function FindTicketCodeTemposki(ByRef SDInternalRef As Integer, ByRef ACSkiTicketCodeTemposki As GACSkiTicketCodeTempoSki) As Boolean
        Dim SQLQuery As String
        Dim rdoResult As GBasic.GMDBResultSet = Nothing
        Dim nbRows As Integer
        Dim Result As Boolean

        SQLQuery = "SELECT SDInternalRef, GHourValue, GMinAmount"
        SQLQuery = SQLQuery & " FROM ACSkiTicketCodeTemposki"
        SQLQuery = SQLQuery & " WHERE SDInternalRef=" & SDInternalRef
        Result = GGlobal.MDB.ExecuteQueryWithResult(SQLQuery, rdoResult, nbRows) And (nbRows > 0)

        If Result Then
            ACSkiTicketCodeTemposki.SDInternalRef = SDInternalRef

            ' A DBNull column leaves GHourValue as it was before the call. The check after it then
            ' replaces a value that is still null with 0, so the caller gets 0 rather than a null
            ' hour value.
            If Not IsDBNull(rdoResult.rdoColumns("GHourValue").Value) Then
                ACSkiTicketCodeTemposki.GHourValue.Value = rdoResult.rdoColumns("GHourValue").Value
            End If

            If ACSkiTicketCodeTemposki.GHourValue.DoubleIsNull Then
                ACSkiTicketCodeTemposki.GHourValue.Value = 0
            End If

            ' Same handling for GMinAmount: assign when the column holds a value, then default a
            ' remaining null to 0.
            If Not IsDBNull(rdoResult.rdoColumns("GMinAmount").Value) Then
                ACSkiTicketCodeTemposki.GMinAmount.Value = rdoResult.rdoColumns("GMinAmount").Value
            End If

            If ACSkiTicketCodeTemposki.GMinAmount.DoubleIsNull Then
                ACSkiTicketCodeTemposki.GMinAmount.Value = 0
            End If

        End If

        If Not Result Then
            GGlobal.GSDControlI.Error.Init(MMessage, MyDomain,
                     Error_Renamed.EFindTicketCodeTemposki,
                     GBasic.GDeclaration.EErrorLevel.ElError,
                     "GMACSki",
                     "FindTicketCodeTemposki", "", "", 0, "")
        End If

        If Not rdoResult Is Nothing Then
            rdoResult.Close()
        End If

        FindTicketCodeTemposki = Result
    End Function
#End Region

#Region "ACSkiTicketCodeStandard"

    ''' <summary>
    ''' Inserts the standard code row. The enum fields are stored as their integer values through
    ''' CInt, while the flag-like fields are rendered by VBtoSQL for GGlobal.MDB.BaseType, so their
    ''' literal form depends on the database type in use. The VALUES order must match the column
    ''' list one for one, because the statement is positional.
    ''' </summary>
    Public Function AddNewTicketCodeStandard(ByRef ACSkiTicketCodeStandard As GACSkiTicketCodeStandard, ByRef GCommit As Boolean) As Boolean

        Dim SQLQuery As String
        Dim Result As Boolean

        Result = True

        SQLQuery = "INSERT INTO ACSkiTicketCodeStandard (SDInternalRef, CodeType, NoExpandable, CheckCustomerCategory"
        SQLQuery = SQLQuery & ", CheckValidity, CheckNotValidTicket, KeepOriginalTicketCode"
        SQLQuery = SQLQuery & ", EndValidity, CreditType, CreditRatio, DeleteIfEmpty)"
        SQLQuery = SQLQuery & " VALUES (" & ACSkiTicketCodeStandard.SDInternalRef
        SQLQuery = SQLQuery & ", " & CInt(ACSkiTicketCodeStandard.CodeType)
        SQLQuery = SQLQuery & ", " & ACSkiTicketCodeStandard.NoExpandable.VBtoSQL(GGlobal.MDB.BaseType)
        SQLQuery = SQLQuery & ", " & ACSkiTicketCodeStandard.CheckCustomerCategory.VBtoSQL(GGlobal.MDB.BaseType)
        SQLQuery = SQLQuery & ", " & ACSkiTicketCodeStandard.CheckValidity.VBtoSQL(GGlobal.MDB.BaseType)
        SQLQuery = SQLQuery & ", " & ACSkiTicketCodeStandard.CheckNotValidTicket.VBtoSQL(GGlobal.MDB.BaseType)
        SQLQuery = SQLQuery & ", " & ACSkiTicketCodeStandard.KeepOriginalTicketCode.VBtoSQL(GGlobal.MDB.BaseType)
        SQLQuery = SQLQuery & ", " & CInt(ACSkiTicketCodeStandard.EndValidity)
        SQLQuery = SQLQuery & ", " & CInt(ACSkiTicketCodeStandard.CreditType)
        ' CreditRatio is the only value object here converted without the base type argument.
        SQLQuery = SQLQuery & ", " & ACSkiTicketCodeStandard.CreditRatio.VBtoSQL
        SQLQuery = SQLQuery & ", " & ACSkiTicketCodeStandard.DeleteIfEmpty.VBtoSQL(GGlobal.MDB.BaseType)
		SQLQuery = SQLQuery & ")"

		If GCommit Then
			Result = GGlobal.BeginTransactionGGSDC()
		End If

		If Result Then
			Result = GGlobal.MDB.ExecuteQuery(SQLQuery)
		End If

		If GCommit Then
			GGlobal.EndTransactionGGSDC(Result)
		End If

		If Not Result Then
			GGlobal.GSDControlI.Error.Init(MMessage, MyDomain,
					 Error_Renamed.EAddNewTicketCodeStandard,
					 GBasic.GDeclaration.EErrorLevel.ElError,
					 "GMACSki",
					 "AddNewTicketCodeStandard", "", "", 0, "")
		End If

		AddNewTicketCodeStandard = Result

	End Function

    ''' <summary>
    ''' Rewrites every standard code field except SDInternalRef, using the same per-field
    ''' conversions as the insert so an updated row reads back the same way as an inserted one.
    ''' </summary>
    Public Function UpdateTicketCodeStandard(ByRef ACSkiTicketCodeStandard As GACSkiTicketCodeStandard, ByRef GCommit As Boolean) As Boolean

        Dim SQLQuery As String
        Dim Result As Boolean

        Result = True

        SQLQuery = " UPDATE ACSkiTicketCodeStandard SET CodeType=" & CInt(ACSkiTicketCodeStandard.CodeType)
        SQLQuery = SQLQuery & ", NoExpandable=" & ACSkiTicketCodeStandard.NoExpandable.VBtoSQL(GGlobal.MDB.BaseType)
        SQLQuery = SQLQuery & ", CheckCustomerCategory=" & ACSkiTicketCodeStandard.CheckCustomerCategory.VBtoSQL(GGlobal.MDB.BaseType)
        SQLQuery = SQLQuery & ", CheckValidity=" & ACSkiTicketCodeStandard.CheckValidity.VBtoSQL(GGlobal.MDB.BaseType)
        SQLQuery = SQLQuery & ", CheckNotValidTicket=" & ACSkiTicketCodeStandard.CheckNotValidTicket.VBtoSQL(GGlobal.MDB.BaseType)
        SQLQuery = SQLQuery & ", KeepOriginalTicketCode=" & ACSkiTicketCodeStandard.KeepOriginalTicketCode.VBtoSQL(GGlobal.MDB.BaseType)
        SQLQuery = SQLQuery & ", EndValidity=" & CInt(ACSkiTicketCodeStandard.EndValidity)
        SQLQuery = SQLQuery & ", CreditType=" & CInt(ACSkiTicketCodeStandard.CreditType)
        SQLQuery = SQLQuery & ", CreditRatio=" & ACSkiTicketCodeStandard.CreditRatio.VBtoSQL
        SQLQuery = SQLQuery & ", DeleteIfEmpty=" & ACSkiTicketCodeStandard.DeleteIfEmpty.VBtoSQL(GGlobal.MDB.BaseType)
        SQLQuery = SQLQuery & " WHERE SDInternalRef = " & ACSkiTicketCodeStandard.SDInternalRef

        If GCommit Then
			Result = GGlobal.BeginTransactionGGSDC()
		End If

		If Result Then
			Result = GGlobal.MDB.ExecuteQuery(SQLQuery)
		End If

		If GCommit Then
			GGlobal.EndTransactionGGSDC(Result)
		End If

		If Not Result Then
			GGlobal.GSDControlI.Error.Init(MMessage, MyDomain,
					 Error_Renamed.EUpdateTicketCodeStandard,
					 GBasic.GDeclaration.EErrorLevel.ElError,
					 "GMACSki",
					 "UpdateTicketCodeStandard", "", "", 0, "")
		End If

		UpdateTicketCodeStandard = Result

	End Function

    ''' <summary>
    ''' Deletes the standard code row for one SDInternalRef, with the shared transaction and
    ''' error-report pattern.
    ''' </summary>
    Public Function DeleteTicketCodeStandard(ByRef ACSkiTicketCodeStandard As GACSkiTicketCodeStandard, ByRef GCommit As Boolean) As Boolean
        Dim SQLQuery As String
        Dim Result As Boolean
		Result = True

		SQLQuery = " DELETE FROM ACSkiTicketCodeStandard"
		SQLQuery = SQLQuery & " WHERE SDInternalRef=" & ACSkiTicketCodeStandard.SDInternalRef

		If GCommit Then
			Result = GGlobal.BeginTransactionGGSDC()
		End If

		If Result Then
			Result = GGlobal.MDB.ExecuteQuery(SQLQuery)
		End If

		If GCommit Then
			GGlobal.EndTransactionGGSDC(Result)
		End If
		If Not Result Then
			GGlobal.GSDControlI.Error.Init(MMessage, MyDomain,
					Error_Renamed.EDeleteTicketCodeStandard,
					GBasic.GDeclaration.EErrorLevel.ElError,
					"GMACSki",
                    "DeleteTicketCodeStandard", "", "", 0, "")
		End If

        DeleteTicketCodeStandard = Result
    End Function

#End Region
#End Region

End Class
