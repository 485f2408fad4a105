' Reads, inserts and updates the credit rows attached to one validity in four tables (point, hour,
' section and multi credits), all keyed by ACSkiValidity_SDInternalRef. Each statement is built by
' joining literal values into SQL text and then run through MDB. The Find methods run a SELECT,
' copy the current row into the ByRef structure when the returned row count is nonzero, and close
' the result set. The Add and Update methods can wrap their single statement in
' BeginTransactionGGSDC/EndTransactionGGSDC when GCommit is True. Every failure path records a
' method-specific code through GSDControlI.Error.Init before the method returns False. Option
' Strict Off is needed here: it lets an Integer row count serve as a condition and lets column
' values be assigned to typed fields without casts.
Option Strict Off
Option Explicit On

Imports GSDControl.GDeclaration
Imports GBasic.GSQLUtility
Imports GBasic.GDeclaration

Partial Friend Class GMACSki

    ''' <summary>
    ''' Loads the point credit of one validity into ACSkiPointCredit. It returns False both when the
    ''' query fails and when it finds no row, and in those cases the structure's fields are left as
    ''' the caller passed them.
    ''' </summary>
    Public Function FindPointCredit(ByRef ACSkiValidity_SDInternalRef As Integer, ByRef ACSkiPointCredit As GACSkiPointCredit) As Boolean
        Dim Req As String
        '* 04/05/2005 New
        Dim rdoResultset As GMDBResultSet = Nothing
        ' Filled by ExecuteQueryWithResult and read below only as a found/not-found test.
        Dim LineCounter As Integer

        ' This initial True is always overwritten by the query result, which becomes the return
        ' value.
        FindPointCredit = True

        Req = "SELECT ACSkiValidity_SDInternalRef,SDRefUnit,SDNumberOfUnit,SDNumberOfPoint,"
        Req = Req & "SDEndValidity"
        Req = Req & " FROM ACSkiPointCredit"
        ' The Integer key is inlined as plain decimal text, so a key of 42 ends the statement with
        ' "WHERE ACSkiValidity_SDInternalRef=42".
        Req = Req & " WHERE ACSkiValidity_SDInternalRef=" & CStr(ACSkiValidity_SDInternalRef)

        FindPointCredit = MDB.ExecuteQueryWithResult(Req, rdoResultset, LineCounter) '* 04/05/2005 - Param Correction

        If FindPointCredit Then
            ' Any nonzero count counts as found. Only the row the result set is positioned on is
            ' read, so any further rows with the same key are ignored.
            If LineCounter Then
                ' Unlike the SDNumSection fields in FindSectionCredit, none of these columns is
                ' tested with IsDBNull before assignment.
                ACSkiPointCredit.ACSkiValidity_SDInternalRef = rdoResultset.rdoColumns("ACSkiValidity_SDInternalRef").Value
                ACSkiPointCredit.SDRefUnit = rdoResultset.rdoColumns("SDRefUnit").Value
                ACSkiPointCredit.SDNumberOfUnit = rdoResultset.rdoColumns("SDNumberOfUnit").Value
                ACSkiPointCredit.SDNumberOfPoint = rdoResultset.rdoColumns("SDNumberOfPoint").Value
                ACSkiPointCredit.SDEndValidity = rdoResultset.rdoColumns("SDEndValidity").Value
            Else
                ' An empty result is turned into failure, so callers cannot tell "no row" apart
                ' from a failed query except through the logged error.
                FindPointCredit = False
            End If
        End If
        ' This single check logs both failure cases under the same error code.
        If Not FindPointCredit Then
            GSDControlI.Error.Init(MMessage, MyDomain, Error_Renamed.EFindPointCredit, EErrorLevel.ElError, "GMACSki", "FindPointCredit", "", "", 0, "")
        End If
        ' Closing runs whether or not a row was found; the Nothing test covers the case where the
        ' query call never set the result set.
        If Not rdoResultset Is Nothing Then rdoResultset.Close()
    End Function

    ''' <summary>
    ''' Inserts one hour-credit row. When GCommit is True this call opens and ends its own
    ''' transaction; when False, the statement runs inside whatever transaction the caller already
    ''' holds. GCommit is ByRef but is never reassigned here.
    ''' </summary>
    Public Function AddNewHourCredit(ByRef ACSkiHourCredit As GACSkiHourCredit, ByRef GCommit As Boolean) As Boolean
        Dim Req As String

        AddNewHourCredit = True

        ' The column list and the VALUES list below must stay in the same order. Adding a column
        ' means touching both.
        Req = " INSERT INTO ACSkiHourCredit (ACSkiValidity_SDInternalRef,SDRefUnit,SDNumberOfUnit,"
        Req = Req & "SDNumberOfHour)"
        Req = Req & " VALUES (" & CStr(ACSkiHourCredit.ACSkiValidity_SDInternalRef)
        Req = Req & "," & CStr(ACSkiHourCredit.SDRefUnit)
        Req = Req & "," & CStr(ACSkiHourCredit.SDNumberOfUnit)
        Req = Req & "," & CStr(ACSkiHourCredit.SDNumberOfHour)
        Req = Req & ")"

        ' With GCommit False the result stays True, so only ExecuteQuery decides success. If
        ' BeginTransactionGGSDC fails, the insert is skipped.
        If GCommit Then AddNewHourCredit = BeginTransactionGGSDC()
        If AddNewHourCredit Then AddNewHourCredit = MDB.ExecuteQuery(Req)
        ' EndTransactionGGSDC receives the outcome. For example, Begin True followed by
        ' ExecuteQuery False passes False here, and the method then logs EAddNewHourCredit and
        ' returns False.
        If GCommit Then EndTransactionGGSDC(AddNewHourCredit)

        If Not AddNewHourCredit Then
            GSDControlI.Error.Init(MMessage, MyDomain, Error_Renamed.EAddNewHourCredit, EErrorLevel.ElError, "GMACSki", "AddNewHourCredit", "", "", 0, "")
        End If
    End Function

    ''' <summary>
    ''' Rewrites the unit and hour values of the hour-credit row matching the structure's validity
    ''' key. The key itself is only used in WHERE and is never changed.
    ''' </summary>
    Public Function UpdateHourCredit(ByRef ACSkiHourCredit As GACSkiHourCredit, ByRef GCommit As Boolean) As Boolean
        Dim Req As String

        UpdateHourCredit = True

        Req = " UPDATE ACSkiHourCredit SET " & " SDRefUnit = " & CStr(ACSkiHourCredit.SDRefUnit)
        Req = Req & ", SDNumberOfUnit = " & CStr(ACSkiHourCredit.SDNumberOfUnit)
        Req = Req & ", SDNumberOfHour = " & CStr(ACSkiHourCredit.SDNumberOfHour)
        ' Only the validity key selects the row, so every row sharing that key receives the same
        ' values.
        Req = Req & " WHERE ACSkiValidity_SDInternalRef = " & CStr(ACSkiHourCredit.ACSkiValidity_SDInternalRef)

        If GCommit Then UpdateHourCredit = BeginTransactionGGSDC()
        If UpdateHourCredit Then UpdateHourCredit = MDB.ExecuteQuery(Req)
        If GCommit Then EndTransactionGGSDC(UpdateHourCredit)

        If Not UpdateHourCredit Then
            GSDControlI.Error.Init(MMessage, MyDomain, Error_Renamed.EUpdateHourCredit, EErrorLevel.ElError, "GMACSki", "UpdateHourCredit", "", "", 0, "")
        End If
    End Function

    ''' <summary>
    ''' Same lookup pattern as FindPointCredit, for the hour-credit table, which has no
    ''' SDEndValidity column.
    ''' </summary>
    Public Function FindHourCredit(ByRef ACSkiValidity_SDInternalRef As Integer, ByRef ACSkiHourCredit As GACSkiHourCredit) As Boolean
        Dim Req As String
        '* 04/05/2005 New
        Dim rdoResultset As GMDBResultSet = Nothing
        Dim LineCounter As Integer

        FindHourCredit = True

        ' Columns are read back by name below, so the order of this SELECT list does not affect
        ' the copying.
        Req = "SELECT ACSkiValidity_SDInternalRef,SDRefUnit,SDNumberOfUnit,SDNumberOfHour"
        Req = Req & " FROM ACSkiHourCredit"
        Req = Req & " WHERE ACSkiValidity_SDInternalRef=" & CStr(ACSkiValidity_SDInternalRef)

        FindHourCredit = MDB.ExecuteQueryWithResult(Req, rdoResultset, LineCounter) '* 04/05/2005 - Param Correction

        If FindHourCredit Then
            ' Nonzero count means found; otherwise the method fails with EFindHourCredit.
            If LineCounter Then
                ACSkiHourCredit.ACSkiValidity_SDInternalRef = rdoResultset.rdoColumns("ACSkiValidity_SDInternalRef").Value
                ACSkiHourCredit.SDRefUnit = rdoResultset.rdoColumns("SDRefUnit").Value
                ACSkiHourCredit.SDNumberOfUnit = rdoResultset.rdoColumns("SDNumberOfUnit").Value
                ACSkiHourCredit.SDNumberOfHour = rdoResultset.rdoColumns("SDNumberOfHour").Value
            Else
                FindHourCredit = False
            End If
        End If
        If Not FindHourCredit Then
            GSDControlI.Error.Init(MMessage, MyDomain, Error_Renamed.EFindHourCredit, EErrorLevel.ElError, "GMACSki", "FindHourCredit", "", "", 0, "")
        End If
        ' Released on every path, as in FindPointCredit.
        If Not rdoResultset Is Nothing Then rdoResultset.Close()
    End Function

    ''' <summary>
    ''' Inserts one section-credit row holding seven section/count pairs plus two validity values,
    ''' using the same optional transaction wrapper as AddNewHourCredit.
    ''' </summary>
    Public Function AddNewSectionCredit(ByRef ACSkiSectionCredit As GACSkiSectionCredit, ByRef GCommit As Boolean) As Boolean
        Dim Req As String

        AddNewSectionCredit = True

        Req = " INSERT INTO ACSkiSectionCredit (ACSkiValidity_SDInternalRef,SDRefUnit,SDNumberOfUnit,"
        ' Pairs are listed as SDSectionN then SDNumSectionN for N = 1..7. The VALUES lines below
        ' interleave them the same way, so moving one pair requires moving its value lines too.
        Req = Req & "SDSection1,SDNumSection1,SDSection2,SDNumSection2,SDSection3,SDNumSection3,"
        Req = Req & "SDSection4,SDNumSection4,SDSection5,SDNumSection5,SDSection6,SDNumSection6,"
        Req = Req & "SDSection7,SDNumSection7,SDEndValidity,SDUntilValidity)"
        Req = Req & " VALUES (" & CStr(ACSkiSectionCredit.ACSkiValidity_SDInternalRef)
        Req = Req & "," & CStr(ACSkiSectionCredit.SDRefUnit)
        Req = Req & "," & CStr(ACSkiSectionCredit.SDNumberOfUnit)
        Req = Req & "," & CStr(ACSkiSectionCredit.SDSection1)
        Req = Req & "," & CStr(ACSkiSectionCredit.SDNumSection1)
        Req = Req & "," & CStr(ACSkiSectionCredit.SDSection2)
        Req = Req & "," & CStr(ACSkiSectionCredit.SDNumSection2)
        Req = Req & "," & CStr(ACSkiSectionCredit.SDSection3)
        Req = Req & "," & CStr(ACSkiSectionCredit.SDNumSection3)
        Req = Req & "," & CStr(ACSkiSectionCredit.SDSection4)
        Req = Req & "," & CStr(ACSkiSectionCredit.SDNumSection4)
        Req = Req & "," & CStr(ACSkiSectionCredit.SDSection5)
        Req = Req & "," & CStr(ACSkiSectionCredit.SDNumSection5)
        Req = Req & "," & CStr(ACSkiSectionCredit.SDSection6)
        Req = Req & "," & CStr(ACSkiSectionCredit.SDNumSection6)
        Req = Req & "," & CStr(ACSkiSectionCredit.SDSection7)
        Req = Req & "," & CStr(ACSkiSectionCredit.SDNumSection7)
        ' The two validity fields are appended through CStr without quotes, exactly like the
        ' numeric fields.
        Req = Req & "," & CStr(ACSkiSectionCredit.SDEndValidity)
        Req = Req & "," & CStr(ACSkiSectionCredit.SDUntilValidity)
        Req = Req & ")"

        ' Begin, execute and end follow the same sequence, and the same failure propagation, as
        ' AddNewHourCredit.
        If GCommit Then AddNewSectionCredit = BeginTransactionGGSDC()
        If AddNewSectionCredit Then AddNewSectionCredit = MDB.ExecuteQuery(Req)
        If GCommit Then EndTransactionGGSDC(AddNewSectionCredit)

        If Not AddNewSectionCredit Then
            GSDControlI.Error.Init(MMessage, MyDomain, Error_Renamed.EAddNewSectionCredit, EErrorLevel.ElError, "GMACSki", "AddNewSectionCredit", "", "", 0, "")
        End If
    End Function

    ''' <summary>
    ''' Overwrites every non-key column of the section-credit row for the structure's validity key,
    ''' including all seven pairs. Callers must therefore fill the whole structure, not just the
    ''' fields they changed.
    ''' </summary>
    Public Function UpdateSectionCredit(ByRef ACSkiSectionCredit As GACSkiSectionCredit, ByRef GCommit As Boolean) As Boolean
        Dim Req As String

        UpdateSectionCredit = True

        ' "SET" is followed by " SDRefUnit", giving exactly one space. Each later clause starts
        ' with a comma so that the list stays valid.
        Req = " UPDATE ACSkiSectionCredit SET" & " SDRefUnit = " & CStr(ACSkiSectionCredit.SDRefUnit)
        Req = Req & ", SDNumberOfUnit = " & CStr(ACSkiSectionCredit.SDNumberOfUnit)
        Req = Req & ", SDSection1 = " & CStr(ACSkiSectionCredit.SDSection1)
        Req = Req & ", SDNumSection1 = " & CStr(ACSkiSectionCredit.SDNumSection1)
        Req = Req & ", SDSection2 = " & CStr(ACSkiSectionCredit.SDSection2)
        Req = Req & ", SDNumSection2 = " & CStr(ACSkiSectionCredit.SDNumSection2)
        Req = Req & ", SDSection3 = " & CStr(ACSkiSectionCredit.SDSection3)
        Req = Req & ", SDNumSection3 = " & CStr(ACSkiSectionCredit.SDNumSection3)
        Req = Req & ", SDSection4 = " & CStr(ACSkiSectionCredit.SDSection4)
        Req = Req & ", SDNumSection4 = " & CStr(ACSkiSectionCredit.SDNumSection4)
        Req = Req & ", SDSection5 = " & CStr(ACSkiSectionCredit.SDSection5)
        Req = Req & ", SDNumSection5 = " & CStr(ACSkiSectionCredit.SDNumSection5)
        Req = Req & ", SDSection6 = " & CStr(ACSkiSectionCredit.SDSection6)
        Req = Req & ", SDNumSection6 = " & CStr(ACSkiSectionCredit.SDNumSection6)
        Req = Req & ", SDSection7 = " & CStr(ACSkiSectionCredit.SDSection7)
        Req = Req & ", SDNumSection7 = " & CStr(ACSkiSectionCredit.SDNumSection7)
        Req = Req & ", SDEndValidity = " & CStr(ACSkiSectionCredit.SDEndValidity)
        Req = Req & ", SDUntilValidity = " & CStr(ACSkiSectionCredit.SDUntilValidity)
        ' The key is matched but not updated, as in UpdateHourCredit.
        Req = Req & " WHERE ACSkiValidity_SDInternalRef = " & CStr(ACSkiSectionCredit.ACSkiValidity_SDInternalRef)

        If GCommit Then UpdateSectionCredit = BeginTransactionGGSDC()
        If UpdateSectionCredit Then UpdateSectionCredit = MDB.ExecuteQuery(Req)
        If GCommit Then EndTransactionGGSDC(UpdateSectionCredit)

        If Not UpdateSectionCredit Then
            GSDControlI.Error.Init(MMessage, MyDomain, Error_Renamed.EUpdateSectionCredit, EErrorLevel.ElError, "GMACSki", "UpdateSectionCredit", "", "", 0, "")
        End If
    End Function

    ''' <summary>
    ''' Loads a section-credit row. Here the SELECT lists all sections before all counts, which is
    ''' harmless because every column is fetched by name.
    ''' </summary>
    Public Function FindSectionCredit(ByRef ACSkiValidity_SDInternalRef As Integer, ByRef ACSkiSectionCredit As GACSkiSectionCredit) As Boolean
        Dim Req As String
        '* 04/05/2005 New
        Dim rdoResultset As GMDBResultSet = Nothing
        Dim LineCounter As Integer

        FindSectionCredit = True

        Req = "SELECT ACSkiValidity_SDInternalRef,SDRefUnit,SDNumberOfUnit,SDSection1,SDSection2,"
        Req = Req & "SDSection3,SDSection4,SDSection5,SDSection6,SDSection7,SDNumSection1,"
        Req = Req & "SDNumSection2,SDNumSection3,SDNumSection4,SDNumSection5,SDNumSection6,"
        Req = Req & "SDNumSection7,SDEndValidity,SDUntilValidity"
        Req = Req & " FROM ACSkiSectionCredit"
        Req = Req & " WHERE ACSkiValidity_SDInternalRef=" & CStr(ACSkiValidity_SDInternalRef)

        FindSectionCredit = MDB.ExecuteQueryWithResult(Req, rdoResultset, LineCounter) '* 04/05/2005 - Param Correction

        If FindSectionCredit Then
            ' Nonzero count means a row was found; zero makes the method return False and log
            ' EFindSectionCredit.
            If LineCounter Then
                ACSkiSectionCredit.ACSkiValidity_SDInternalRef = rdoResultset.rdoColumns("ACSkiValidity_SDInternalRef").Value
                ACSkiSectionCredit.SDRefUnit = rdoResultset.rdoColumns("SDRefUnit").Value
                ACSkiSectionCredit.SDNumberOfUnit = rdoResultset.rdoColumns("SDNumberOfUnit").Value
                ACSkiSectionCredit.SDSection1 = rdoResultset.rdoColumns("SDSection1").Value
                ' Only the SDNumSection columns are guarded: a NULL count becomes 0, so a NULL
                ' SDNumSection1 loads as 0. IIf evaluates both branches, but reading Value twice
                ' has no side effect. The SDSection columns are assigned without such a test.
                ACSkiSectionCredit.SDNumSection1 = IIf(IsDBNull(rdoResultset.rdoColumns("SDNumSection1").Value), 0, rdoResultset.rdoColumns("SDNumSection1").Value)
                ACSkiSectionCredit.SDSection2 = rdoResultset.rdoColumns("SDSection2").Value
                ACSkiSectionCredit.SDNumSection2 = IIf(IsDBNull(rdoResultset.rdoColumns("SDNumSection2").Value), 0, rdoResultset.rdoColumns("SDNumSection2").Value)
                ACSkiSectionCredit.SDSection3 = rdoResultset.rdoColumns("SDSection3").Value
                ACSkiSectionCredit.SDNumSection3 = IIf(IsDBNull(rdoResultset.rdoColumns("SDNumSection3").Value), 0, rdoResultset.rdoColumns("SDNumSection3").Value)
                ACSkiSectionCredit.SDSection4 = rdoResultset.rdoColumns("SDSection4").Value
                ACSkiSectionCredit.SDNumSection4 = IIf(IsDBNull(rdoResultset.rdoColumns("SDNumSection4").Value), 0, rdoResultset.rdoColumns("SDNumSection4").Value)
                ACSkiSectionCredit.SDSection5 = rdoResultset.rdoColumns("SDSection5").Value
                ACSkiSectionCredit.SDNumSection5 = IIf(IsDBNull(rdoResultset.rdoColumns("SDNumSection5").Value), 0, rdoResultset.rdoColumns("SDNumSection5").Value)
                ACSkiSectionCredit.SDSection6 = rdoResultset.rdoColumns("SDSection6").Value
                ACSkiSectionCredit.SDNumSection6 = IIf(IsDBNull(rdoResultset.rdoColumns("SDNumSection6").Value), 0, rdoResultset.rdoColumns("SDNumSection6").Value)
                ACSkiSectionCredit.SDSection7 = rdoResultset.rdoColumns("SDSection7").Value
                ACSkiSectionCredit.SDNumSection7 = IIf(IsDBNull(rdoResultset.rdoColumns("SDNumSection7").Value), 0, rdoResultset.rdoColumns("SDNumSection7").Value)
                ' The two validity columns are copied without a NULL test, like the SDSection
                ' columns.
                ACSkiSectionCredit.SDEndValidity = rdoResultset.rdoColumns("SDEndValidity").Value
                ACSkiSectionCredit.SDUntilValidity = rdoResultset.rdoColumns("SDUntilValidity").Value
            Else
                FindSectionCredit = False
            End If
        End If
        If Not FindSectionCredit Then
            GSDControlI.Error.Init(MMessage, MyDomain, Error_Renamed.EFindSectionCredit, EErrorLevel.ElError, "GMACSki", "FindSectionCredit", "", "", 0, "")
        End If
        ' Closed whether the lookup succeeded or not.
        If Not rdoResultset Is Nothing Then rdoResultset.Close()
    End Function

    ''' <summary>
    ''' Inserts one multi-credit row: unit data, a zone-extension value, five groups of
    ''' SDLen/SDPool/SDDays/SDInitDays, the two validity values and a daily invoicing rate. The
    ''' optional transaction works as in the other Add methods.
    ''' </summary>
    Public Function AddNewMultiCredit(ByRef ACSkiMultiCredit As GACSkiMultiCredit, ByRef GCommit As Boolean) As Boolean
        Dim Req As String

        AddNewMultiCredit = True

        Req = " INSERT INTO ACSkiMultiCredit (ACSkiValidity_SDInternalRef,SDRefUnit,SDNumberOfUnit,"
        ' The groups run SDLen, SDPool, SDDays, SDInitDays for groups 1..5. The value lines below
        ' repeat that order and must match it.
        Req = Req & "SDNumZoneExtension,SDLen1,SDPool1,SDDays1,SDInitDays1,SDLen2,SDPool2,SDDays2,SDInitDays2,SDLen3,SDPool3,"
        Req = Req & "SDDays3,SDInitDays3,SDLen4,SDPool4,SDDays4,SDInitDays4,SDLen5,SDPool5,SDDays5,SDInitDays5,SDEndValidity,SDUntilValidity,GDailyInvoicingRate)"
        Req = Req & " VALUES (" & CStr(ACSkiMultiCredit.ACSkiValidity_SDInternalRef)
        Req = Req & "," & CStr(ACSkiMultiCredit.SDRefUnit)
        Req = Req & "," & CStr(ACSkiMultiCredit.SDNumberOfUnit)
        Req = Req & "," & CStr(ACSkiMultiCredit.SDNumZoneExtension)

        Req = Req & "," & CStr(ACSkiMultiCredit.SDLen1)
        Req = Req & "," & CStr(ACSkiMultiCredit.SDPool1)
        Req = Req & "," & CStr(ACSkiMultiCredit.SDDays1)
        Req = Req & "," & CStr(ACSkiMultiCredit.SDInitDays1)
        Req = Req & "," & CStr(ACSkiMultiCredit.SDLen2)
        Req = Req & "," & CStr(ACSkiMultiCredit.SDPool2)
        Req = Req & "," & CStr(ACSkiMultiCredit.SDDays2)
        Req = Req & "," & CStr(ACSkiMultiCredit.SDInitDays2)
        Req = Req & "," & CStr(ACSkiMultiCredit.SDLen3)
        Req = Req & "," & CStr(ACSkiMultiCredit.SDPool3)
        Req = Req & "," & CStr(ACSkiMultiCredit.SDDays3)
        Req = Req & "," & CStr(ACSkiMultiCredit.SDInitDays3)
        Req = Req & "," & CStr(ACSkiMultiCredit.SDLen4)
        Req = Req & "," & CStr(ACSkiMultiCredit.SDPool4)
        Req = Req & "," & CStr(ACSkiMultiCredit.SDDays4)
        Req = Req & "," & CStr(ACSkiMultiCredit.SDInitDays4)
        Req = Req & "," & CStr(ACSkiMultiCredit.SDLen5)
        Req = Req & "," & CStr(ACSkiMultiCredit.SDPool5)
        Req = Req & "," & CStr(ACSkiMultiCredit.SDDays5)
        Req = Req & "," & CStr(ACSkiMultiCredit.SDInitDays5)
        Req = Req & "," & CStr(ACSkiMultiCredit.SDEndValidity)
        Req = Req & "," & CStr(ACSkiMultiCredit.SDUntilValidity)
        ' This is the only value not converted with CStr; its SQL text comes from the rate
        ' object's own VBtoSQL method.
        Req = Req & "," & ACSkiMultiCredit.GDailyInvoicingRate.VBtoSQL()
        Req = Req & ")"

        If GCommit Then AddNewMultiCredit = BeginTransactionGGSDC()
        ' Skipped when a transaction this call was asked to open could not be started.
        If AddNewMultiCredit Then AddNewMultiCredit = MDB.ExecuteQuery(Req)
        If GCommit Then EndTransactionGGSDC(AddNewMultiCredit)

        ' Any failure, whether at begin or at insert, is logged as EAddNewMultiCredit.
        If Not AddNewMultiCredit Then
            GSDControlI.Error.Init(MMessage, MyDomain, Error_Renamed.EAddNewMultiCredit, EErrorLevel.ElError, "GMACSki", "AddNewMultiCredit", "", "", 0, "")
        End If
    End Function

End Class
