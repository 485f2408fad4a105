Option Strict Off
Option Explicit On
Imports GBasic
Imports GSDControl.GDeclaration
''' <summary>
''' The library's access to the SD370 central database, through the connection GGSD370 holds
''' (GSD370I), so that a lost connection is flagged there. The tables are named as the local ones
''' where SD370 holds the same thing; the values go as parameters @p0, @p1, … in the order given.
''' GCommit True: the member runs in its own transaction; False: inside the caller's.
''' </summary>
Public Class GMSD370

#Region "Dim"
    ''' <summary>
    ''' Holds the open cursor of the customer-type walk from FindFirstCustomerType until
    ''' FindNextCustomerType reaches the end and closes it. There is one field per kind of walk, so
    ''' each kind can have only one walk open at a time on an instance.
    ''' </summary>
    Dim CustomerTypeResult As GMDBResultSet
    ''' <summary>
    ''' Holds the cursor of the validity walk between FindFirstValidity and the FindNextValidity
    ''' call that returns False and closes it.
    ''' </summary>
    Dim ValidityResult As GMDBResultSet
    ''' <summary>
    ''' Holds the cursor of the ticket walk. FindTicket does not use it; it reads into its own local
    ''' result set, so a single-ticket lookup leaves an open walk where it is.
    ''' </summary>
    Dim TicketResult As GMDBResultSet
    ''' <summary>
    ''' Holds the cursor of the section walk between FindFirstSection and the FindNextSection call
    ''' that returns False.
    ''' </summary>
    Dim SectionResult As GMDBResultSet
#End Region

#Region "Common"
    ''' <summary>
    ''' Runs the statements in turn, each with all the values, and stops at the first that fails.
    ''' With GCommit they run in one transaction, ended with the outcome.
    ''' </summary>
    Private Function Execute(ByVal GCommit As Boolean, ByVal Queries() As String, ByVal ParamArray Values() As Object) As Boolean
        ' Starts True so that without GCommit the loop runs at once. With GCommit, a failed
        ' BeginTransaction leaves it False, so no statement runs.
        Dim Result As Boolean = True
        If GCommit Then Result = GGlobal.GSD370I.BeginTransaction()
        For Each Query As String In Queries
            ' After the first failure, the remaining statements are skipped but the loop still
            ' completes. Every statement gets the same value array, so a statement that uses only
            ' @p0 ignores the rest. Without GCommit, statements that already ran are not undone
            ' here; that is left to the caller's transaction.
            If Result Then Result = GGlobal.GSD370I.ExecuteQuery(Query, Values)
        Next
        ' EndTransaction is also called when BeginTransaction itself failed, and it then receives
        ' False.
        If GCommit Then GGlobal.GSD370I.EndTransaction(Result)
        Return Result
    End Function

    Private Function Execute(ByVal GCommit As Boolean, ByVal Query As String, ByVal ParamArray Values() As Object) As Boolean
        ' Values is already an Object array, so VB passes it as the ParamArray itself rather than
        ' wrapping it again. The @pN numbering therefore stays the same for the single statement.
        Return Execute(GCommit, New String() {Query}, Values)
    End Function

    ''' <summary>
    ''' "INSERT INTO Table (Columns) VALUES (@p0, …)", one parameter a column.
    ''' </summary>
    Private Shared Function InsertQuery(ByVal Table As String, ByVal Columns As String) As String
        ' The split only counts the columns; the names themselves go into the statement unchanged.
        ' For example, "A,B,C" gives three entries, which become @p0, @p1 and @p2.
        Dim Names() As String = Columns.Split(","c)
        For i As Integer = 0 To Names.Length - 1
            Names(i) = "@p" & i
        Next
        ' For table T and columns "A,B,C" this builds "INSERT INTO T (A,B,C) VALUES
        ' (@p0,@p1,@p2)". Callers must pass their values in exactly the column order, because the
        ' Nth value binds to @p(N-1).
        Return "INSERT INTO " & Table & " (" & Columns & ") VALUES (" & String.Join(",", Names) & ")"
    End Function

    ''' <summary>
    ''' A credit row of a validity written anew: SD370 has no separate add for credits, so an
    ''' update replaces the row (or adds it when the validity had none). Values start with the
    ''' validity's SDInternalRef, the first column.
    ''' </summary>
    Private Function ReplaceCredit(ByVal GCommit As Boolean, ByVal Table As String, ByVal Columns As String, ByVal ParamArray Values() As Object) As Boolean
        ' Both statements receive the same Values. The DELETE reads only @p0, and the INSERT binds
        ' every value to a column, so Values(0) has to be the validity's SDInternalRef in both.
        ' With GCommit the two statements share one transaction, so a failed INSERT is ended
        ' together with its DELETE.
        Dim Result As Boolean = Execute(GCommit, New String() {"DELETE FROM " & Table & " WHERE ACSkiValidity_SDInternalRef=@p0", InsertQuery(Table, Columns)}, Values)
        ' The report is named after the table, e.g. "UpdateACSkiTimeCredit", and is keyed by the
        ' validity reference.
        If Not Result Then NotDone("Update" & Table, Values(0))
        Return Result
    End Function

    ''' <summary>
    ''' Runs a query; the number of rows, or -1 when it failed.
    ''' </summary>
    Private Function Read(ByVal Query As String, ByRef Result As GMDBResultSet, ByVal ParamArray Values() As Object) As Integer
        Dim Nbr As Integer
        ' On success, the result set is handed back through the caller's ByRef variable and the
        ' caller closes it. A failure gives -1, so the callers' "> 0" tests treat failure the same
        ' as an empty result.
        If Not GGlobal.GSD370I.ExecuteQueryWithResult(Query, Result, Nbr, Values) Then Return -1
        Return Nbr
    End Function

    ''' <summary>
    ''' The first column of the first row (DBNull when there is no row or the value is NULL);
    ''' Nothing when the query failed.
    ''' </summary>
    Private Function ReadValue(ByVal Query As String, ByVal ParamArray Values() As Object) As Object
        Dim Result As GMDBResultSet = Nothing
        Dim Nbr As Integer = Read(Query, Result, Values)
        If Nbr < 0 Then Return Nothing
        ' Every query given to ReadValue must alias its column as Value, as each caller does with
        ' "AS Value". With a UNION, the first SELECT's alias names the column. Nothing, DBNull and
        ' a real value let callers tell a failed read, an absent value and a found value apart.
        ReadValue = If(Nbr = 0, DBNull.Value, Result.rdoColumns("Value").Value)
        Result.Close()
    End Function

    Private Shared Function Text(ByVal Value As GBString) As Object
        ' An unset or empty string goes as Nothing rather than as "", so that writes and
        ' comparisons on these columns get no text at all.
        If String.IsNullOrEmpty(Value.Value) Then Return Nothing
        Return Value.Value
    End Function

    Private Shared Function Number(ByVal Value As GBDouble) As Object
        ' An unset double goes as Nothing, not as a number, so nullable columns such as
        ' GDailyInvoicingRate stay empty.
        If Value.DoubleIsNull Then Return Nothing
        Return Value.Value
    End Function

    Private Shared Function Number(ByVal Value As GBLong) As Object
        ' The unset state is detected by the SQL text the type would write: "NULL" means it has no
        ' value.
        If Value.VBtoSQL() = "NULL" Then Return Nothing
        Return Value.Value
    End Function

    Private Shared Function DateOf(ByVal Value As GBDate) As Object
        If Value.IsNull Then Return Nothing
        Return Value.Value
    End Function

    Private Shared Sub ReadDate(ByVal Value As Object, ByVal Target As GBDate)
        ' A NULL column resets the target to its null date instead of converting it, because CDate
        ' cannot convert DBNull.
        If IsDBNull(Value) Then Target.SetDateTimeNull() Else Target.Value = CDate(Value)
    End Sub

    ''' <summary>
    ''' Reports what was not found (or not written) on SD370 for the given key.
    ''' </summary>
    Private Shared Sub NotDone(ByVal Method As String, ByVal Key As Object)
        ' Only reports the problem at ElError level, with "GMSD370" as source and the key as text.
        ' It does not throw, so each caller still returns its own False, -1 or Nothing.
        GGlobal.GSDControlI.Error.InitWithString("SD370: " & Method & " failed", GBasic.GDeclaration.EErrorLevel.ElError, "GMSD370", Method, CStr(Key))
    End Sub
#End Region

#Region "Customer types"
    Public Function AddNewCustomerType(ByRef ACSkiCustomerType As GACSkiCustomerType, ByRef GCommit As Boolean) As Boolean
        With ACSkiCustomerType
            ' SDCode and SDLabel go through Text, so empty strings are stored as no text; the
            ' other four columns are written as they are.
            Return Execute(GCommit, InsertQuery("ACSkiCustomerType", "SDInternalRef,SDDomainCode,SDCode,SDRightCode,SDLabel,UserType"),
                           .SDInternalRef, .SDDomainCode, Text(.SDCode), .SDRightCode, Text(.SDLabel), .UserType)
        End With
    End Function

    ''' <summary>
    ''' SDInternalRef identifies the row and is not changed.
    ''' </summary>
    Public Function UpdateCustomerType(ByRef ACSkiCustomerType As GACSkiCustomerType, ByRef GCommit As Boolean) As Boolean
        With ACSkiCustomerType
            ' SDInternalRef is the first value, so it binds to @p0 in the WHERE; the changed
            ' columns are @p1 to @p5, in the same value order as AddNewCustomerType uses.
            Return Execute(GCommit, "UPDATE ACSkiCustomerType SET SDDomainCode=@p1, SDCode=@p2, SDRightCode=@p3, SDLabel=@p4, UserType=@p5 WHERE SDInternalRef=@p0",
                           .SDInternalRef, .SDDomainCode, Text(.SDCode), .SDRightCode, Text(.SDLabel), .UserType)
        End With
    End Function

    Public Function DeleteCustomerType(ByRef SDInternalRef As Integer, ByRef GCommit As Boolean) As Boolean
        ' Removes only the customer-type row; tickets that reference this SDInternalRef are not
        ' touched here.
        Return Execute(GCommit, "DELETE FROM ACSkiCustomerType WHERE SDInternalRef=@p0", SDInternalRef)
    End Function

    ''' <summary>
    ''' Opens the walk over the customer types of a domain (0: of every domain) in SDInternalRef
    ''' order and fills the first. False when there is none; FindNextCustomerType must not follow.
    ''' </summary>
    Public Function FindFirstCustomerType(ByRef ACSkiCustomerType As GACSkiCustomerType, Optional ByRef SDDomainCode As Short = 0) As Boolean
        Dim Query As String = "SELECT * FROM ACSkiCustomerType"
        ' SDDomainCode is passed to Read even when it is 0 and the query has no @p0; the value is
        ' then simply unused.
        If SDDomainCode <> 0 Then Query &= " WHERE SDDomainCode=@p0"
        ' A failed read (-1) and an empty result (0) both give False and are both reported below.
        FindFirstCustomerType = Read(Query & " ORDER BY SDInternalRef", CustomerTypeResult, SDDomainCode) > 0
        If FindFirstCustomerType Then
            InitCustomerType(ACSkiCustomerType)
        Else
            NotDone("FindFirstCustomerType", SDDomainCode)
        End If
    End Function

    ''' <summary>
    ''' The next customer type of the walk; False at its end, where the cursor is closed.
    ''' </summary>
    Public Function FindNextCustomerType(ByRef ACSkiCustomerType As GACSkiCustomerType) As Boolean
        ' Valid only after a FindFirstCustomerType that returned True and before a call here
        ' returned False, because the cursor is closed at the end.
        CustomerTypeResult.MoveNext()
        FindNextCustomerType = Not CustomerTypeResult.EOF
        ' The cursor is closed as soon as the end is reached. A caller that stops early leaves it
        ' open until the next FindFirstCustomerType replaces the field.
        If FindNextCustomerType Then InitCustomerType(ACSkiCustomerType) Else CustomerTypeResult.Close()
    End Function

    Private Sub InitCustomerType(ByVal ACSkiCustomerType As GACSkiCustomerType)
        ACSkiCustomerType.SDInternalRef = CustomerTypeResult.rdoColumns("SDInternalRef").Value
        ACSkiCustomerType.SDDomainCode = CustomerTypeResult.rdoColumns("SDDomainCode").Value
        ' The string fields read through SQLToVB on the column object, so that their type handles
        ' NULL. UserType goes through GBIntNullable for the same reason.
        ACSkiCustomerType.SDCode.SQLToVB(CustomerTypeResult.rdoColumns("SDCode"))
        ACSkiCustomerType.SDRightCode = CustomerTypeResult.rdoColumns("SDRightCode").Value
        ACSkiCustomerType.SDLabel.SQLToVB(CustomerTypeResult.rdoColumns("SDLabel"))
        ACSkiCustomerType.UserType = GBIntNullable.SQLToVB(CustomerTypeResult.rdoColumns("UserType"))
    End Sub
#End Region

#Region "Validities"
    ''' <summary>
    ''' As the local validity, plus its SDTempo.
    ''' </summary>
    Public Function AddNewValidity(ByRef ACSkiValidity As GACSkiValidity, ByRef GCommit As Boolean) As Boolean
        With ACSkiValidity
            ' Enum fields are written as their Integer values with CInt, and InitValidity reads
            ' them back from the same columns. SDTempo is the tenth column, the one the local
            ' table does not have.
            Return Execute(GCommit, InsertQuery("ACSkiValidity", "SDInternalRef,SDDomainCode,SDCode,SDCodeBis,SDLeftCode,SDLabel,SDLawControl,SDDeposit,SDHourPeriod,SDTempo"),
                           .SDInternalRef, .SDDomainCode, Text(.SDCode), Text(.SDCodeBis), .SDLeftCode, Text(.SDLabel),
                           CInt(.SDLawControl), CInt(.SDDeposit), CInt(.SDHourPeriod), CInt(.SDTempo))
        End With
    End Function

    Public Function UpdateValidity(ByRef ACSkiValidity As GACSkiValidity, ByRef GCommit As Boolean) As Boolean
        With ACSkiValidity
            ' @p0 is SDInternalRef in the WHERE, and @p1 to @p9 follow the value order of
            ' AddNewValidity.
            Return Execute(GCommit, "UPDATE ACSkiValidity SET SDDomainCode=@p1, SDCode=@p2, SDCodeBis=@p3, SDLeftCode=@p4, SDLabel=@p5, SDLawControl=@p6, SDDeposit=@p7, SDHourPeriod=@p8, SDTempo=@p9 WHERE SDInternalRef=@p0",
                           .SDInternalRef, .SDDomainCode, Text(.SDCode), Text(.SDCodeBis), .SDLeftCode, Text(.SDLabel),
                           CInt(.SDLawControl), CInt(.SDDeposit), CInt(.SDHourPeriod), CInt(.SDTempo))
        End With
    End Function

    ''' <summary>
    ''' Deletes the validity and its credit row, whatever its kind, in one transaction when GCommit.
    ''' </summary>
    Public Function DeleteValidity(ByRef SDInternalRef As Integer, ByRef GCommit As Boolean) As Boolean
        Dim Queries As New List(Of String)
        ' Deletes from all seven credit tables rather than working out which one holds the row, so
        ' the caller does not need to know the validity's credit kind. Tables without a row for
        ' this validity are unaffected.
        For Each Table As String In CreditTables
            Queries.Add("DELETE FROM " & Table & " WHERE ACSkiValidity_SDInternalRef=@p0")
        Next
        ' The validity row is deleted last, after every row that points to it. With one
        ' SDInternalRef the statement list holds eight DELETEs, all bound to @p0.
        Queries.Add("DELETE FROM ACSkiValidity WHERE SDInternalRef=@p0")
        Return Execute(GCommit, Queries.ToArray(), SDInternalRef)
    End Function

    ''' <summary>
    ''' DeleteValidity and DeleteAllDatabase both use this list, so a new credit table must be added
    ''' here for both deletes to cover it.
    ''' </summary>
    Private Shared ReadOnly CreditTables() As String = {"ACSkiTimeCredit", "ACSkiNoConsecutiveTimeCredit", "ACSkiPointCredit", "ACSkiHourCredit",
                                                        "ACSkiSectionCredit", "ACSkiMultiCredit", "ACSkiFreeTimeCredit"}

    ''' <summary>
    ''' Opens the walk over the validities of a domain (0: of every domain) in SDInternalRef order
    ''' and fills the first. False when there is none; FindNextValidity must not follow.
    ''' </summary>
    Public Function FindFirstValidity(ByRef ACSkiValidity As GACSkiValidity, Optional ByRef SDDomainCode As Short = 0) As Boolean
        Dim Query As String = "SELECT * FROM ACSkiValidity"
        ' As with customer types, a domain of 0 selects every domain and leaves the passed @p0
        ' unused.
        If SDDomainCode <> 0 Then Query &= " WHERE SDDomainCode=@p0"
        FindFirstValidity = Read(Query & " ORDER BY SDInternalRef", ValidityResult, SDDomainCode) > 0
        If FindFirstValidity Then
            InitValidity(ACSkiValidity)
        Else
            NotDone("FindFirstValidity", SDDomainCode)
        End If
    End Function

    Public Function FindNextValidity(ByRef ACSkiValidity As GACSkiValidity) As Boolean
        ' Must follow a successful FindFirstValidity; after this returns False, the cursor is
        ' closed and must not be moved again.
        ValidityResult.MoveNext()
        FindNextValidity = Not ValidityResult.EOF
        If FindNextValidity Then InitValidity(ACSkiValidity) Else ValidityResult.Close()
    End Function

    Private Sub InitValidity(ByVal ACSkiValidity As GACSkiValidity)
        ACSkiValidity.SDInternalRef = ValidityResult.rdoColumns("SDInternalRef").Value
        ACSkiValidity.SDDomainCode = ValidityResult.rdoColumns("SDDomainCode").Value
        ACSkiValidity.SDCode.SQLToVB(ValidityResult.rdoColumns("SDCode"))
        ACSkiValidity.SDCodeBis.SQLToVB(ValidityResult.rdoColumns("SDCodeBis"))
        ACSkiValidity.SDLeftCode = ValidityResult.rdoColumns("SDLeftCode").Value
        ACSkiValidity.SDLabel.SQLToVB(ValidityResult.rdoColumns("SDLabel"))
        ACSkiValidity.SDLawControl = ValidityResult.rdoColumns("SDLawControl").Value
        ' Any nonzero stored value reads as ESDDPermit and only 0 reads as ESDDNoPermit, whatever
        ' number the enum itself has.
        ACSkiValidity.SDDeposit = IIf(ValidityResult.rdoColumns("SDDeposit").Value = 0, ESDDeposit.ESDDNoPermit, ESDDeposit.ESDDPermit)
        ACSkiValidity.SDHourPeriod = ValidityResult.rdoColumns("SDHourPeriod").Value
        ' SDTempo is read here directly, so a full walk does not need a FindTempo call per
        ' validity.
        ACSkiValidity.SDTempo = ValidityResult.rdoColumns("SDTempo").Value
    End Sub

    ''' <summary>
    ''' The validity's SDTempo, which the local table lacks.
    ''' </summary>
    Public Function FindTempo(ByRef ACSkiValidity_SDInternalRef As Integer, ByRef Tempo As GDeclaration.ESDTempo) As Boolean
        Dim Value As Object = ReadValue("SELECT SDTempo AS Value FROM ACSkiValidity WHERE SDInternalRef=@p0", ACSkiValidity_SDInternalRef)
        ' Nothing (failed read) and DBNull (no such validity, or NULL tempo) both give False. On
        ' False, Tempo keeps whatever the caller passed in.
        FindTempo = Value IsNot Nothing AndAlso Not IsDBNull(Value)
        If FindTempo Then Tempo = CInt(Value) Else NotDone("FindTempo", ACSkiValidity_SDInternalRef)
    End Function

    ''' <summary>
    ''' The SDOverhaul of the validity's point or free-time credit, which the local tables lack.
    ''' </summary>
    Public Function FindOverhaul(ByRef ACSkiValidity_SDInternalRef As Integer, ByRef Overhaul As GDeclaration.ESDOverhaul) As Boolean
        ' The UNION ALL looks in both credit tables, because a validity has its credit in only one
        ' of them. ReadValue takes the first row returned, and the column is named Value by the
        ' first SELECT.
        Dim Value As Object = ReadValue("SELECT SDOverhaul AS Value FROM ACSkiPointCredit WHERE ACSkiValidity_SDInternalRef=@p0" &
                                        " UNION ALL SELECT SDOverhaul FROM ACSkiFreeTimeCredit WHERE ACSkiValidity_SDInternalRef=@p0", ACSkiValidity_SDInternalRef)
        FindOverhaul = Value IsNot Nothing AndAlso Not IsDBNull(Value)
        ' A validity whose credit is of neither kind gives no row, hence DBNull, and is reported
        ' like a read failure.
        If FindOverhaul Then Overhaul = CInt(Value) Else NotDone("FindOverhaul", ACSkiValidity_SDInternalRef)
    End Function
#End Region

#Region "Credits"
    Public Function UpdateTimeCredit(ByRef ACSkiTimeCredit As GACSkiTimeCredit, ByRef GCommit As Boolean) As Boolean
        With ACSkiTimeCredit
            ' Four columns map to @p0 to @p3. The refresh rate goes through Number, so an unset
            ' rate is stored as no value.
            Return ReplaceCredit(GCommit, "ACSkiTimeCredit", "ACSkiValidity_SDInternalRef,SDRefUnit,SDNumberOfUnit,GDailyInvoicingRate",
                                 .ACSkiValidity_SDInternalRef, CInt(.SDRefUnit), .SDNumberOfUnit, Number(.GDailyInvoicingRate))
        End With
    End Function

    Public Function UpdateNoConsTimeCredit(ByRef ACSkiNoConsTimeCredit As GACSkiNoConsTimeCredit, ByRef GCommit As Boolean) As Boolean
        With ACSkiNoConsTimeCredit
            ' Seven columns, @p0 to @p6. SDHourByDay is written as it is, although
            ' FindNoConsTimeCredit tolerates it being NULL.
            Return ReplaceCredit(GCommit, "ACSkiNoConsecutiveTimeCredit", "ACSkiValidity_SDInternalRef,SDRefUnit,SDNumberOfUnit,SDTotalNumberOfUnit,SDHourByDay,SDEndValidity,GDailyInvoicingRate",
                                 .ACSkiValidity_SDInternalRef, CInt(.SDRefUnit), .SDNumberOfUnit, .SDTotalNumberOfUnit, .SDHourByDay, CInt(.SDEndValidity), Number(.GDailyInvoicingRate))
        End With
    End Function

    Public Function UpdatePointCredit(ByRef ACSkiPointCredit As GACSkiPointCredit, ByRef GCommit As Boolean) As Boolean
        With ACSkiPointCredit
            ' Six columns, @p0 to @p5. SDOverhaul is stored here and is what FindOverhaul reads
            ' back for point credits.
            Return ReplaceCredit(GCommit, "ACSkiPointCredit", "ACSkiValidity_SDInternalRef,SDRefUnit,SDNumberOfUnit,SDNumberOfPoint,SDEndValidity,SDOverhaul",
                                 .ACSkiValidity_SDInternalRef, CInt(.SDRefUnit), .SDNumberOfUnit, .SDNumberOfPoint, CInt(.SDEndValidity), CInt(.SDOverhaul))
        End With
    End Function

    Public Function UpdateHourCredit(ByRef ACSkiHourCredit As GACSkiHourCredit, ByRef GCommit As Boolean) As Boolean
        With ACSkiHourCredit
            ' Four columns, all required, @p0 to @p3.
            Return ReplaceCredit(GCommit, "ACSkiHourCredit", "ACSkiValidity_SDInternalRef,SDRefUnit,SDNumberOfUnit,SDNumberOfHour",
                                 .ACSkiValidity_SDInternalRef, CInt(.SDRefUnit), .SDNumberOfUnit, .SDNumberOfHour)
        End With
    End Function

    Public Function UpdateSectionCredit(ByRef ACSkiSectionCredit As GACSkiSectionCredit, ByRef GCommit As Boolean) As Boolean
        With ACSkiSectionCredit
            ' Nineteen columns: three leading fields, seven section/count pairs, and two validity
            ' flags, bound @p0 to @p18 in exactly this order. A section added to the columns needs
            ' its value at the same position in the list below.
            Return ReplaceCredit(GCommit, "ACSkiSectionCredit", "ACSkiValidity_SDInternalRef,SDRefUnit,SDNumberOfUnit," &
                                 "SDSection1,SDNumSection1,SDSection2,SDNumSection2,SDSection3,SDNumSection3,SDSection4,SDNumSection4," &
                                 "SDSection5,SDNumSection5,SDSection6,SDNumSection6,SDSection7,SDNumSection7,SDEndValidity,SDUntilValidity",
                                 .ACSkiValidity_SDInternalRef, CInt(.SDRefUnit), .SDNumberOfUnit,
                                 .SDSection1, .SDNumSection1, .SDSection2, .SDNumSection2, .SDSection3, .SDNumSection3, .SDSection4, .SDNumSection4,
                                 .SDSection5, .SDNumSection5, .SDSection6, .SDNumSection6, .SDSection7, .SDNumSection7, CInt(.SDEndValidity), CInt(.SDUntilValidity))
        End With
    End Function

    Public Function UpdateMultiCredit(ByRef ACSkiMultiCredit As GACSkiMultiCredit, ByRef GCommit As Boolean) As Boolean
        With ACSkiMultiCredit
            ' Twenty-seven columns: four leading fields, five groups of
            ' SDLen/SDPool/SDDays/SDInitDays, and three trailing fields, bound @p0 to @p26. Each
            ' group's four values must stay in the same order as its four column names.
            Return ReplaceCredit(GCommit, "ACSkiMultiCredit", "ACSkiValidity_SDInternalRef,SDRefUnit,SDNumberOfUnit,SDNumZoneExtension," &
                                 "SDLen1,SDPool1,SDDays1,SDInitDays1,SDLen2,SDPool2,SDDays2,SDInitDays2,SDLen3,SDPool3,SDDays3,SDInitDays3," &
                                 "SDLen4,SDPool4,SDDays4,SDInitDays4,SDLen5,SDPool5,SDDays5,SDInitDays5,SDEndValidity,SDUntilValidity,GDailyInvoicingRate",
                                 .ACSkiValidity_SDInternalRef, CInt(.SDRefUnit), .SDNumberOfUnit, .SDNumZoneExtension,
                                 .SDLen1, .SDPool1, .SDDays1, .SDInitDays1, .SDLen2, .SDPool2, .SDDays2, .SDInitDays2, .SDLen3, .SDPool3, .SDDays3, .SDInitDays3,
                                 .SDLen4, .SDPool4, .SDDays4, .SDInitDays4, .SDLen5, .SDPool5, .SDDays5, .SDInitDays5,
                                 CInt(.SDEndValidity), CInt(.SDUntilValidity), Number(.GDailyInvoicingRate))
        End With
    End Function

    Public Function UpdateFreeTimeCredit(ByRef ACSkiFreeTimeCredit As GACSkiFreetimeCredit, ByRef GCommit As Boolean) As Boolean
        With ACSkiFreeTimeCredit
            ' Seven columns, @p0 to @p6. SDWithInsurance and the two enum fields are stored as
            ' integers with CInt.
            Return ReplaceCredit(GCommit, "ACSkiFreeTimeCredit", "ACSkiValidity_SDInternalRef,SDRefUnit,SDNumberOfUnit,SDInsuranceCredit,SDWithInsurance,SDEndValidity,SDOverhaul",
                                 .ACSkiValidity_SDInternalRef, CInt(.SDRefUnit), .SDNumberOfUnit, .SDInsuranceCredit, CInt(.SDWithInsurance), CInt(.SDEndValidity), CInt(.SDOverhaul))
        End With
    End Function

    ''' <summary>
    ''' The credit row of a validity in Table, or Nothing (after reporting it) when it has none.
    ''' </summary>
    Private Function FindCredit(ByVal Table As String, ByVal ACSkiVSDInternalRef As Integer) As GMDBResultSet
        Dim Result As GMDBResultSet = Nothing
        ' On success, the open result set is returned positioned on the first row, and the calling
        ' Find method must close it. Any further rows for the same validity are ignored.
        If Read("SELECT * FROM " & Table & " WHERE ACSkiValidity_SDInternalRef=@p0", Result, ACSkiVSDInternalRef) > 0 Then Return Result
        ' The report name is built from the table, e.g. "FindACSkiHourCredit", and it covers both
        ' a failed read and a missing row.
        NotDone("Find" & Table, ACSkiVSDInternalRef)
        Return Nothing
    End Function

    Public Function FindTimeCredit(ByRef ACSkiVSDInternalRef As Integer, ByRef ACSkiTimeCredit As GACSkiTimeCredit) As Boolean
        Dim Row As GMDBResultSet = FindCredit("ACSkiTimeCredit", ACSkiVSDInternalRef)
        ' Returns before touching ACSkiTimeCredit, so the caller's object keeps its previous
        ' values when no row exists.
        If Row Is Nothing Then Return False
        ACSkiTimeCredit.ACSkiValidity_SDInternalRef = Row.rdoColumns("ACSkiValidity_SDInternalRef").Value
        ACSkiTimeCredit.SDRefUnit = Row.rdoColumns("SDRefUnit").Value
        ACSkiTimeCredit.SDNumberOfUnit = Row.rdoColumns("SDNumberOfUnit").Value
        ' The rate reads through SQLToVB, so a NULL rate becomes the type's unset state instead of
        ' failing a conversion.
        ACSkiTimeCredit.GDailyInvoicingRate.SQLToVB(Row.rdoColumns("GDailyInvoicingRate"))
        Row.Close()
        Return True
    End Function

    Public Function FindNoConsTimeCredit(ByRef ACSkiVSDInternalRef As Integer, ByRef ACSkiNoConsTimeCredit As GACSkiNoConsTimeCredit) As Boolean
        Dim Row As GMDBResultSet = FindCredit("ACSkiNoConsecutiveTimeCredit", ACSkiVSDInternalRef)
        If Row Is Nothing Then Return False
        ACSkiNoConsTimeCredit.ACSkiValidity_SDInternalRef = Row.rdoColumns("ACSkiValidity_SDInternalRef").Value
        ACSkiNoConsTimeCredit.SDRefUnit = Row.rdoColumns("SDRefUnit").Value
        ACSkiNoConsTimeCredit.SDNumberOfUnit = Row.rdoColumns("SDNumberOfUnit").Value
        ACSkiNoConsTimeCredit.SDTotalNumberOfUnit = Row.rdoColumns("SDTotalNumberOfUnit").Value
        ' A NULL SDHourByDay leaves the field as it was in the caller's object; it is not reset.
        If Not IsDBNull(Row.rdoColumns("SDHourByDay").Value) Then ACSkiNoConsTimeCredit.SDHourByDay = Row.rdoColumns("SDHourByDay").Value
        ACSkiNoConsTimeCredit.SDEndValidity = Row.rdoColumns("SDEndValidity").Value
        ACSkiNoConsTimeCredit.GDailyInvoicingRate.SQLToVB(Row.rdoColumns("GDailyInvoicingRate"))
        Row.Close()
        Return True
    End Function

    Public Function FindPointCredit(ByRef ACSkiVSDInternalRef As Integer, ByRef ACSkiPointCredit As GACSkiPointCredit) As Boolean
        Dim Row As GMDBResultSet = FindCredit("ACSkiPointCredit", ACSkiVSDInternalRef)
        If Row Is Nothing Then Return False
        ACSkiPointCredit.ACSkiValidity_SDInternalRef = Row.rdoColumns("ACSkiValidity_SDInternalRef").Value
        ACSkiPointCredit.SDRefUnit = Row.rdoColumns("SDRefUnit").Value
        ACSkiPointCredit.SDNumberOfUnit = Row.rdoColumns("SDNumberOfUnit").Value
        ACSkiPointCredit.SDNumberOfPoint = Row.rdoColumns("SDNumberOfPoint").Value
        ACSkiPointCredit.SDEndValidity = Row.rdoColumns("SDEndValidity").Value
        ' SDOverhaul is assigned directly, without a DBNull check, unlike FindOverhaul, which
        ' treats a NULL as not found.
        ACSkiPointCredit.SDOverhaul = Row.rdoColumns("SDOverhaul").Value
        Row.Close()
        Return True
    End Function

    Public Function FindHourCredit(ByRef ACSkiVSDInternalRef As Integer, ByRef ACSkiHourCredit As GACSkiHourCredit) As Boolean
        Dim Row As GMDBResultSet = FindCredit("ACSkiHourCredit", ACSkiVSDInternalRef)
        If Row Is Nothing Then Return False
        ACSkiHourCredit.ACSkiValidity_SDInternalRef = Row.rdoColumns("ACSkiValidity_SDInternalRef").Value
        ACSkiHourCredit.SDRefUnit = Row.rdoColumns("SDRefUnit").Value
        ACSkiHourCredit.SDNumberOfUnit = Row.rdoColumns("SDNumberOfUnit").Value
        ' All four columns are assigned directly; a NULL in any of them would fail the conversion
        ' to the field's type.
        ACSkiHourCredit.SDNumberOfHour = Row.rdoColumns("SDNumberOfHour").Value
        Row.Close()
        Return True
    End Function

    ''' <summary>
    ''' A NULL section count reads as 0, as in the local read.
    ''' </summary>
    Public Function FindSectionCredit(ByRef ACSkiVSDInternalRef As Integer, ByRef ACSkiSectionCredit As GACSkiSectionCredit) As Boolean
        Dim Row As GMDBResultSet = FindCredit("ACSkiSectionCredit", ACSkiVSDInternalRef)
        If Row Is Nothing Then Return False
        With ACSkiSectionCredit
            .ACSkiValidity_SDInternalRef = Row.rdoColumns("ACSkiValidity_SDInternalRef").Value
            .SDRefUnit = Row.rdoColumns("SDRefUnit").Value
            .SDNumberOfUnit = Row.rdoColumns("SDNumberOfUnit").Value
            .SDSection1 = Row.rdoColumns("SDSection1").Value
            ' Each count comes from SectionCount, while the section codes next to it are assigned
            ' without a NULL check.
            .SDNumSection1 = SectionCount(Row, 1)
            .SDSection2 = Row.rdoColumns("SDSection2").Value
            .SDNumSection2 = SectionCount(Row, 2)
            .SDSection3 = Row.rdoColumns("SDSection3").Value
            .SDNumSection3 = SectionCount(Row, 3)
            .SDSection4 = Row.rdoColumns("SDSection4").Value
            .SDNumSection4 = SectionCount(Row, 4)
            .SDSection5 = Row.rdoColumns("SDSection5").Value
            .SDNumSection5 = SectionCount(Row, 5)
            .SDSection6 = Row.rdoColumns("SDSection6").Value
            .SDNumSection6 = SectionCount(Row, 6)
            .SDSection7 = Row.rdoColumns("SDSection7").Value
            .SDNumSection7 = SectionCount(Row, 7)
            .SDEndValidity = Row.rdoColumns("SDEndValidity").Value
            .SDUntilValidity = Row.rdoColumns("SDUntilValidity").Value
        End With
        Row.Close()
        Return True
    End Function

    Private Shared Function SectionCount(ByVal Row As GMDBResultSet, ByVal Index As Integer) As Integer
        ' The column name is built from the index: 3 gives "SDNumSection3". A NULL count reads as
        ' 0; any other value goes through CInt.
        Dim Value As Object = Row.rdoColumns("SDNumSection" & Index).Value
        Return If(IsDBNull(Value), 0, CInt(Value))
    End Function

    Public Function FindMultiCredit(ByRef ACSkiVSDInternalRef As Integer, ByRef ACSkiMultiCredit As GACSkiMultiCredit) As Boolean
        Dim Row As GMDBResultSet = FindCredit("ACSkiMultiCredit", ACSkiVSDInternalRef)
        If Row Is Nothing Then Return False
        With ACSkiMultiCredit
            .ACSkiValidity_SDInternalRef = Row.rdoColumns("ACSkiValidity_SDInternalRef").Value
            .SDRefUnit = Row.rdoColumns("SDRefUnit").Value
            .SDNumberOfUnit = Row.rdoColumns("SDNumberOfUnit").Value
            .SDNumZoneExtension = Row.rdoColumns("SDNumZoneExtension").Value
            .SDLen1 = Row.rdoColumns("SDLen1").Value
            .SDPool1 = Row.rdoColumns("SDPool1").Value
            .SDDays1 = Row.rdoColumns("SDDays1").Value
            .SDInitDays1 = Row.rdoColumns("SDInitDays1").Value
            .SDLen2 = Row.rdoColumns("SDLen2").Value
            .SDPool2 = Row.rdoColumns("SDPool2").Value
            .SDDays2 = Row.rdoColumns("SDDays2").Value
            .SDInitDays2 = Row.rdoColumns("SDInitDays2").Value
            .SDLen3 = Row.rdoColumns("SDLen3").Value
            .SDPool3 = Row.rdoColumns("SDPool3").Value
            .SDDays3 = Row.rdoColumns("SDDays3").Value
            .SDInitDays3 = Row.rdoColumns("SDInitDays3").Value
            .SDLen4 = Row.rdoColumns("SDLen4").Value
            .SDPool4 = Row.rdoColumns("SDPool4").Value
            .SDDays4 = Row.rdoColumns("SDDays4").Value
            .SDInitDays4 = Row.rdoColumns("SDInitDays4").Value
            .SDLen5 = Row.rdoColumns("SDLen5").Value
            .SDPool5 = Row.rdoColumns("SDPool5").Value
            .SDDays5 = Row.rdoColumns("SDDays5").Value
            .SDInitDays5 = Row.rdoColumns("SDInitDays5").Value
            ' The two validity enums are converted with CType from the stored integers written by
            ' UpdateMultiCredit's CInt.
            .SDEndValidity = CType(Row.rdoColumns("SDEndValidity").Value, ESDEndValidity)
            .SDUntilValidity = CType(Row.rdoColumns("SDUntilValidity").Value, ESDUntilValidity)
            ' The rate is the only field here read through SQLToVB; the twenty group fields are
            ' assigned as raw column values.
            .GDailyInvoicingRate.SQLToVB(Row.rdoColumns("GDailyInvoicingRate"))
        End With
        Row.Close()
        Return True
    End Function

    Public Function FindFreeTimeCredit(ByRef ACSkiVSDInternalRef As Integer, ByRef ACSkiFreeTimeCredit As GACSkiFreetimeCredit) As Boolean
        Dim Row As GMDBResultSet = FindCredit("ACSkiFreeTimeCredit", ACSkiVSDInternalRef)
        If Row Is Nothing Then Return False
        ACSkiFreeTimeCredit.ACSkiValidity_SDInternalRef = Row.rdoColumns("ACSkiValidity_SDInternalRef").Value
        ACSkiFreeTimeCredit.SDRefUnit = Row.rdoColumns("SDRefUnit").Value
        ACSkiFreeTimeCredit.SDNumberOfUnit = Row.rdoColumns("SDNumberOfUnit").Value
        ACSkiFreeTimeCredit.SDInsuranceCredit = Row.rdoColumns("SDInsuranceCredit").Value
        ' SDWithInsurance and the enums are assigned from the raw stored integers, the reverse of
        ' the CInt conversions in UpdateFreeTimeCredit.
        ACSkiFreeTimeCredit.SDWithInsurance = Row.rdoColumns("SDWithInsurance").Value
        ACSkiFreeTimeCredit.SDEndValidity = Row.rdoColumns("SDEndValidity").Value
        ACSkiFreeTimeCredit.SDOverhaul = Row.rdoColumns("SDOverhaul").Value
        Row.Close()
        Return True
    End Function
#End Region

#Region "Sections"
    ''' <summary>
    ''' Opens the walk over SD370's sections in SDCode order and fills the first; False when there
    ''' is none.
    ''' </summary>
    Public Function FindFirstSection(ByRef ACSkiSection As GACSkiSection) As Boolean
        ' Only SDCode and SDLabel are selected, and they are the only columns InitSection reads. A
        ' failed read and an empty table both give False and a report.
        FindFirstSection = Read("SELECT SDCode, SDLabel FROM ACSkiSection ORDER BY SDCode", SectionResult) > 0
        If FindFirstSection Then InitSection(ACSkiSection) Else NotDone("FindFirstSection", "")
    End Function

    Public Function FindNextSection(ByRef ACSkiSection As GACSkiSection) As Boolean
        ' Must follow a successful FindFirstSection. The cursor is closed when this returns False.
        SectionResult.MoveNext()
        FindNextSection = Not SectionResult.EOF
        If FindNextSection Then InitSection(ACSkiSection) Else SectionResult.Close()
    End Function

    Private Sub InitSection(ByVal ACSkiSection As GACSkiSection)
        ACSkiSection.SDCode = SectionResult.rdoColumns("SDCode").Value
        ' The label reads through SQLToVB, so a NULL label becomes the string type's unset value.
        ACSkiSection.SDLabel.SQLToVB(SectionResult.rdoColumns("SDLabel"))
    End Sub

    ''' <summary>
    ''' Appends the label of every section, in SDCode order.
    ''' </summary>
    Public Function FindAllSection(ByRef Sections As GBasic.GCollectionString) As Boolean
        Dim Result As GMDBResultSet = Nothing
        ' A failed read gives False without a report. An empty table gives True with nothing
        ' appended, and Sections is never cleared first.
        If Read("SELECT SDLabel FROM ACSkiSection ORDER BY SDCode", Result) < 0 Then Return False
        While Not Result.EOF
            ' Each label goes through ConvertFromSQL, so a NULL label is still added as an entry
            ' and the count stays equal to the number of rows.
            Sections.Add(GBString.ConvertFromSQL(Result.rdoColumns("SDLabel")))
            Result.MoveNext()
        End While
        Result.Close()
        Return True
    End Function
#End Region

#Region "Numbering"
    ''' <summary>
    ''' The highest SDInternalRef of the domain's customer types (ESDCRight), validities (ESDCLeft)
    ''' or tickets by emitter domain (ESDCTicket); 0 when the domain has none.
    ''' </summary>
    Public Function FindLastSDInternalRef(ByRef DomainCode As Short, ByRef Code As GDeclaration.ESDCode, ByRef LastSDInternalRef As Integer) As Boolean
        Dim Query As String
        ' Case Else covers ESDCTicket and any other code, so every value that is not ESDCRight or
        ' ESDCLeft reads the tickets by SDEmiterDomain.
        Select Case Code
            Case ESDCode.ESDCRight
                Query = "SELECT MAX(SDInternalRef) AS Value FROM ACSkiCustomerType WHERE SDDomainCode=@p0"
            Case ESDCode.ESDCLeft
                Query = "SELECT MAX(SDInternalRef) AS Value FROM ACSkiValidity WHERE SDDomainCode=@p0"
            Case Else
                Query = "SELECT MAX(SDInternalRef) AS Value FROM ACSkiTicket WHERE SDEmiterDomain=@p0"
        End Select
        ' MAX over no matching rows still returns one row holding NULL, which LastValue turns into
        ' 0. A domain without entries therefore gives True and 0.
        Return LastValue(Query, DomainCode, LastSDInternalRef)
    End Function

    Public Function FindLastSDRightCode(ByVal DomainCode As Short, ByRef LastSDRightCode As Short) As Boolean
        Dim Last As Integer
        ' Last starts at 0 and is copied even when the read fails, so on False LastSDRightCode is
        ' set to 0.
        FindLastSDRightCode = LastValue("SELECT MAX(SDRightCode) AS Value FROM ACSkiCustomerType WHERE SDDomainCode=@p0", DomainCode, Last)
        ' Narrowing from Integer to Short happens here on assignment, which Option Strict Off
        ' allows.
        LastSDRightCode = Last
    End Function

    Public Function FindLastSDLeftCode(ByVal DomainCode As Short, ByRef LastSDLeftCode As Short) As Boolean
        Dim Last As Integer
        FindLastSDLeftCode = LastValue("SELECT MAX(SDLeftCode) AS Value FROM ACSkiValidity WHERE SDDomainCode=@p0", DomainCode, Last)
        ' As with right codes, a failed read still sets LastSDLeftCode to 0 alongside the False
        ' result.
        LastSDLeftCode = Last
    End Function

    ''' <summary>
    ''' Last gets the MAX the query reads, 0 when there is no row; False when the query failed.
    ''' </summary>
    Private Function LastValue(ByVal Query As String, ByVal Key As Object, ByRef Last As Integer) As Boolean
        Dim Value As Object = ReadValue(Query, Key)
        ' On failure Last is not written, so the caller's value stays as it was.
        If Value Is Nothing Then Return False
        ' A NULL MAX means no rows matched and gives 0. For example, MAX over an empty domain
        ' yields DBNull, so Last = 0.
        Last = If(IsDBNull(Value), 0, CInt(Value))
        Return True
    End Function

    ''' <summary>
    ''' The OCC ticket ids, TicketId and DepotTicketId alike, are one series: the highest in use, 0
    ''' when none is, -1 when SD370 cannot be read.
    ''' </summary>
    Public Function FindLastOccTicketId() As Integer
        Dim Last As Integer
        ' The union puts both id columns into one list, and MAX skips NULLs. With TicketIds 5 and
        ' 9 and a DepotTicketId of 12, the result is 12. No parameter is used; the Nothing key is
        ' ignored.
        If Not LastValue("SELECT MAX(Id) AS Value FROM (SELECT TicketId AS Id FROM ACSkiTicket UNION ALL SELECT DepotTicketId FROM ACSkiTicket) AS Ids", Nothing, Last) Then Return -1
        Return Last
    End Function

    ''' <summary>
    ''' True when a ticket other than excludedInternalref has this id as TicketId or DepotTicketId.
    ''' </summary>
    Public Function IsOccIdAlreadyInUse(ByVal ticketId As Integer, ByVal excludedInternalref As Integer) As Boolean
        ' @p0 is tested against both id columns, so an id clashes whether it is in use as a
        ' TicketId or as a DepotTicketId. Excluding the ticket's own SDInternalRef lets that
        ' ticket keep its current id when it is checked again.
        Dim Value As Object = ReadValue("SELECT COUNT(*) AS Value FROM ACSkiTicket WHERE (TicketId=@p0 OR DepotTicketId=@p0) AND SDInternalRef<>@p1", ticketId, excludedInternalref)
        ' A failed read also gives False, the same result as an id that is not in use.
        Return Value IsNot Nothing AndAlso CInt(Value) > 0
    End Function

    Public Function UpdateOccIds(ByVal SDInternalRef As Integer, ByVal ticketId As Integer?, ByVal restrictionId As Integer?, ByVal depotTicketId As Integer?, ByVal GCommit As Boolean) As Boolean
        ' The three ids are nullable Integers passed as they are, so a ticket's id can be cleared
        ' by passing Nothing; @p0 selects the ticket.
        Return Execute(GCommit, "UPDATE ACSkiTicket SET TicketId=@p1, RestrictionId=@p2, DepotTicketId=@p3 WHERE SDInternalRef=@p0",
                       SDInternalRef, ticketId, restrictionId, depotTicketId)
    End Function
#End Region

#Region "Tickets"
    Public Function AddNewTicket(ByRef ASCkiTicket As GACSkiTicket, ByRef GCommit As Boolean) As Boolean
        With ASCkiTicket
            ' Nine columns, @p0 to @p8. The period group goes through Number, so an unset GBLong
            ' is stored as no group, and GCodeType is stored as its Integer value.
            Return Execute(GCommit, InsertQuery("ACSkiTicket", "SDInternalRef,ACSkiCustomerType_SDInternalRef,ACSkiValidity_SDInternalRef,SDEmiterDomain,GCodeType,ACSkiPeriodGroup_SDInternalRef,TicketId,DepotTicketId,RestrictionId"),
                           .SDInternalRef, .ACSkiCustomerType_SDInternalRef, .ACSkiValidity_SDInternalRef, .SDEmiterDomain, CInt(.GCodeType),
                           Number(.ACSkiPeriodGroup_SDInternalRef), .TicketId, .DepotTicketId, .RestrictionId)
        End With
    End Function

    Public Function DeleteTicket(ByRef SDInternalRef As Integer, ByRef GCommit As Boolean) As Boolean
        ' Only the ACSkiTicket row is removed; any ACSkiTicketCodeFreetime row with the same
        ' SDInternalRef stays.
        Return Execute(GCommit, "DELETE FROM ACSkiTicket WHERE SDInternalRef=@p0", SDInternalRef)
    End Function

    ''' <summary>
    ''' The ticket with its free-time code parameters (SDPointCredit unset when it has none).
    ''' </summary>
    Public Function FindTicket(ByVal SDInternalRef As Integer, ByVal ACSkiTicket As GACSkiTicket, ByVal ACSkiTicketCodeFreetime As GACSkiTicketCodeFreetime) As Boolean
        Dim Result As GMDBResultSet = Nothing
        ' The WHERE is appended to TicketQuery, so the free-time column from the join comes with
        ' the row.
        FindTicket = Read(TicketQuery & " WHERE T.SDInternalRef=@p0", Result, SDInternalRef) > 0
        If FindTicket Then
            InitTicket(Result, ACSkiTicket, ACSkiTicketCodeFreetime)
            ' Closed here because this local result set is not one of the walk fields.
            Result.Close()
        Else
            NotDone("FindTicket", SDInternalRef)
        End If
    End Function

    ''' <summary>
    ''' The LEFT JOIN keeps tickets that have no free-time row; for them, SDPointCredit is NULL.
    ''' FindTicket and the ticket walk both build on this text and append their own WHERE and ORDER
    ''' BY.
    ''' </summary>
    Private Const TicketQuery As String = "SELECT T.*, F.SDPointCredit FROM ACSkiTicket AS T LEFT JOIN ACSkiTicketCodeFreetime AS F ON F.SDInternalRef = T.SDInternalRef"

    ''' <summary>
    ''' Opens the walk over the tickets of an emitter domain (0: of every domain) in SDInternalRef
    ''' order and fills the first; False when there is none.
    ''' </summary>
    Public Function FindFirstTicket(ByRef ACSkiTicket As GACSkiTicket, ByRef ACSkiTicketCodeFreetime As GACSkiTicketCodeFreetime, Optional ByVal SDDomainCode As Short = 0) As Boolean
        Dim Query As String = TicketQuery
        ' The domain filter applies to the emitter domain. A 0 leaves @p0 unused, as in the other
        ' walks.
        If SDDomainCode <> 0 Then Query &= " WHERE T.SDEmiterDomain=@p0"
        FindFirstTicket = Read(Query & " ORDER BY T.SDInternalRef", TicketResult, SDDomainCode) > 0
        If FindFirstTicket Then InitTicket(TicketResult, ACSkiTicket, ACSkiTicketCodeFreetime) Else NotDone("FindFirstTicket", SDDomainCode)
    End Function

    Public Function FindNextTicket(ByRef ACSkiTicket As GACSkiTicket, ByRef ACSkiTicketCodeFreetime As GACSkiTicketCodeFreetime) As Boolean
        ' Must follow a successful FindFirstTicket; the shared TicketResult is closed once this
        ' returns False.
        TicketResult.MoveNext()
        FindNextTicket = Not TicketResult.EOF
        If FindNextTicket Then InitTicket(TicketResult, ACSkiTicket, ACSkiTicketCodeFreetime) Else TicketResult.Close()
    End Function

    ''' <summary>
    ''' Takes the result set as a parameter so that FindTicket's local read and the ticket walk's
    ''' field can share it.
    ''' </summary>
    Private Shared Sub InitTicket(ByVal Result As GMDBResultSet, ByVal ACSkiTicket As GACSkiTicket, ByVal ACSkiTicketCodeFreetime As GACSkiTicketCodeFreetime)
        ACSkiTicket.SDInternalRef = CInt(Result.rdoColumns("SDInternalRef").Value)
        ACSkiTicket.ACSkiCustomerType_SDInternalRef = CInt(Result.rdoColumns("ACSkiCustomerType_SDInternalRef").Value)
        ACSkiTicket.ACSkiValidity_SDInternalRef = CInt(Result.rdoColumns("ACSkiValidity_SDInternalRef").Value)
        ACSkiTicket.SDEmiterDomain = CShort(Result.rdoColumns("SDEmiterDomain").Value)
        ACSkiTicket.GCodeType = CInt(Result.rdoColumns("GCodeType").Value)
        ' The period group reads through SQLToVB into the GBLong, so a NULL column leaves the
        ' ticket without a group.
        ACSkiTicket.ACSkiPeriodGroup_SDInternalRef.SQLToVB(Result.rdoColumns("ACSkiPeriodGroup_SDInternalRef"))
        ACSkiTicket.TicketId = GBIntNullable.SQLToVB(Result.rdoColumns("TicketId"))
        ACSkiTicket.DepotTicketId = GBIntNullable.SQLToVB(Result.rdoColumns("DepotTicketId"))
        ACSkiTicket.RestrictionId = GBIntNullable.SQLToVB(Result.rdoColumns("RestrictionId"))
        ' A Nothing free-time object skips this part entirely, for callers that want only the
        ' ticket.
        If ACSkiTicketCodeFreetime IsNot Nothing Then
            ACSkiTicketCodeFreetime.SDInternalRef = ACSkiTicket.SDInternalRef
            ' For a ticket without a free-time row, the LEFT JOIN gives NULL here, which SQLToVB
            ' turns into the unset state.
            ACSkiTicketCodeFreetime.SDPointCredit.SQLToVB(Result.rdoColumns("SDPointCredit"))
        End If
    End Sub
#End Region

#Region "Period groups"
    ''' <summary>
    ''' The ticket's period group on SD370 (unset: none).
    ''' </summary>
    Public Function UpdatePeriodGroup(ByVal SDInternalRef As Integer, ByVal PeriodGroup As GBLong, ByVal GCommit As Boolean) As Boolean
        ' Number turns an unset GBLong into Nothing, so passing an unset group clears the ticket's
        ' period group.
        Return Execute(GCommit, "UPDATE ACSkiTicket SET ACSkiPeriodGroup_SDInternalRef=@p1 WHERE SDInternalRef=@p0", SDInternalRef, Number(PeriodGroup))
    End Function

    ''' <summary>
    ''' Replaces the local ACSkiPeriodGroup rows by SD370's, in one local transaction. SD370 is read
    ''' first, so a failed read leaves the local rows as they were.
    ''' </summary>
    Public Function UpdateAllPeriodGroup() As Boolean
        Dim Result As GMDBResultSet = Nothing
        Dim Groups As New List(Of GACSkiPeriodGroup)
        ' A failed SD370 read returns before any local change.
        If Read("SELECT SDInternalRef, SDDomainCode, SDLabel FROM ACSkiPeriodGroup ORDER BY SDInternalRef", Result) < 0 Then Return False
        While Not Result.EOF
            Dim Group As New GACSkiPeriodGroup
            Group.SDInternalRef = Result.rdoColumns("SDInternalRef").Value
            Group.SDDomainCode = Result.rdoColumns("SDDomainCode").Value
            Group.SDLabel.SQLToVB(Result.rdoColumns("SDLabel"))
            Groups.Add(Group)
            Result.MoveNext()
        End While
        ' Every row is read into memory and the cursor is closed before the local transaction
        ' begins, so no SD370 cursor is held while local rows are written.
        Result.Close()

        ' AndAlso skips the local delete when the transaction could not be started. All local
        ' calls then pass False for GCommit, so they run inside this transaction.
        UpdateAllPeriodGroup = GGlobal.BeginTransactionGGSDC() AndAlso GGlobal.MACSki.DeleteAllPeriodGroup(False)
        For Each Group As GACSkiPeriodGroup In Groups
            ' Adding stops after the first failure, because later groups are only added while the
            ' result is still True.
            If UpdateAllPeriodGroup Then UpdateAllPeriodGroup = GGlobal.MACSki.AddNewPeriodGroup(Group, False)
        Next
        ' Ends the transaction with the outcome, including when it failed to begin. An empty SD370
        ' table empties the local one and gives True.
        GGlobal.EndTransactionGGSDC(UpdateAllPeriodGroup)
    End Function
#End Region

#Region "Blocked keycards"
    ''' <summary>
    ''' Stores a block of the keycard (its SDInternalRef and SDCurrentCode from
    ''' FindLastCodeBlockKeycard); the block date, when unset, becomes now.
    ''' </summary>
    Public Function BlockKeycard(ByVal Keycard As GACSkiBlockKeycard, ByRef GCommit As Boolean) As Boolean
        ' Sets the date on the caller's object itself, so after the call the caller sees the date
        ' that was stored.
        If Keycard.SDBlockDate.IsNull Then Keycard.SDBlockDate.Value = Now
        With Keycard
            ' Seven columns, @p0 to @p6. The serial number and label go through Text, and both
            ' dates through DateOf, so an unset end date is stored as no date, meaning a block
            ' with no end.
            Return Execute(GCommit, InsertQuery("ACSkiBlockKeycard", "SDInternalRef,SDCurrentCode,SDChid,SDSerialNumber,SDBlockDate,SDBlockLabel,SDEndDate"),
                           .SDInternalRef, .SDCurrentCode, .SDChid, Text(.SDSerialNumber), DateOf(.SDBlockDate), Text(.SDBlockLabel), DateOf(.SDEndDate))
        End With
    End Function

    ''' <summary>
    ''' True while a block of the keycard is in force: one without end date or ending later.
    ''' </summary>
    Public Function IsKeycardBlocked(ByVal Keycard As GACSkiBlockKeycard) As Boolean
        ' The comparison is strict: a block whose SDEndDate equals the current moment no longer
        ' counts. The same condition is used by UnblockKeycard.
        Dim Value As Object = ReadValue("SELECT COUNT(*) AS Value FROM ACSkiBlockKeycard WHERE SDChid=@p0 AND SDSerialNumber=@p1 AND (SDEndDate IS NULL OR SDEndDate>@p2)",
                                        Keycard.SDChid, Text(Keycard.SDSerialNumber), Now)
        ' A failed read gives False, the same result as a keycard that is not blocked.
        Return Value IsNot Nothing AndAlso CInt(Value) > 0
    End Function

    ''' <summary>
    ''' Ends now every block of the keycard still in force.
    ''' </summary>
    Public Function UnblockKeycard(ByVal Keycard As GACSkiBlockKeycard, ByRef GCommit As Boolean) As Boolean
        ' One moment is used for both the SQL and the object, so the stored end date and
        ' Keycard.SDEndDate agree exactly.
        Dim Moment As Date = Now
        ' Only blocks still in force are closed; blocks that already ended keep their own end
        ' dates. Because SDEndDate becomes @p2, IsKeycardBlocked afterwards finds these blocks
        ' ended.
        UnblockKeycard = Execute(GCommit, "UPDATE ACSkiBlockKeycard SET SDEndDate=@p2 WHERE SDChid=@p0 AND SDSerialNumber=@p1 AND (SDEndDate IS NULL OR SDEndDate>@p2)",
                                 Keycard.SDChid, Text(Keycard.SDSerialNumber), Moment)
        ' The object is updated after a successful statement, even when no block matched.
        If UnblockKeycard Then Keycard.SDEndDate.Value = Moment
    End Function

    Public Function DeleteBlockKeycard(ByVal SDChid As Short, ByVal SDSerialNumber As GBString, ByRef GCommit As Boolean) As Boolean
        ' Deletes every block of the keycard, ended ones included, not just the latest.
        Return Execute(GCommit, "DELETE FROM ACSkiBlockKeycard WHERE SDChid=@p0 AND SDSerialNumber=@p1", SDChid, Text(SDSerialNumber))
    End Function

    ''' <summary>
    ''' Writes the block SDInternalRef identifies with the keycard's other fields.
    ''' </summary>
    Public Function UpdateBlockKeycard(ByVal Keycard As GACSkiBlockKeycard, ByRef GCommit As Boolean) As Boolean
        With Keycard
            ' @p0 selects the block by SDInternalRef, so SDChid and SDSerialNumber are written too
            ' and can move the block to another keycard.
            Return Execute(GCommit, "UPDATE ACSkiBlockKeycard SET SDCurrentCode=@p1, SDChid=@p2, SDSerialNumber=@p3, SDBlockDate=@p4, SDBlockLabel=@p5, SDEndDate=@p6 WHERE SDInternalRef=@p0",
                           .SDInternalRef, .SDCurrentCode, .SDChid, Text(.SDSerialNumber), DateOf(.SDBlockDate), Text(.SDBlockLabel), DateOf(.SDEndDate))
        End With
    End Function

    ''' <summary>
    ''' The keycard's last block (highest SDCurrentCode); False when it has none.
    ''' </summary>
    Public Function FindBlockKeyCard(ByRef ChipID As Short, ByRef SerialNumber As GBString, ByRef BlockKeycard As GACSkiBlockKeycard) As Boolean
        Dim Result As GMDBResultSet = Nothing
        ' Sorting by SDCurrentCode descending puts the keycard's latest block on the first row,
        ' and only that row is read.
        FindBlockKeyCard = Read("SELECT * FROM ACSkiBlockKeycard WHERE SDChid=@p0 AND SDSerialNumber=@p1 ORDER BY SDCurrentCode DESC", Result, ChipID, Text(SerialNumber)) > 0
        If Not FindBlockKeyCard Then
            ' The key in the report joins chip and serial, e.g. chip 3 and serial "1234" give
            ' "3-1234".
            NotDone("FindBlockKeyCard", ChipID & "-" & SerialNumber.Value)
            Return False
        End If
        BlockKeycard.SDInternalRef = Result.rdoColumns("SDInternalRef").Value
        BlockKeycard.SDCurrentCode = Result.rdoColumns("SDCurrentCode").Value
        BlockKeycard.SDChid = Result.rdoColumns("SDChid").Value
        BlockKeycard.SDSerialNumber.SQLToVB(Result.rdoColumns("SDSerialNumber"))
        ' Both dates go through ReadDate, so a NULL end date leaves the block without an end, the
        ' same as when it was stored.
        ReadDate(Result.rdoColumns("SDBlockDate").Value, BlockKeycard.SDBlockDate)
        BlockKeycard.SDBlockLabel.SQLToVB(Result.rdoColumns("SDBlockLabel"))
        ReadDate(Result.rdoColumns("SDEndDate").Value, BlockKeycard.SDEndDate)
        Result.Close()
    End Function

    ''' <summary>
    ''' For the keycard's next block: NewInternalRef follows the highest SDInternalRef of all
    ''' blocks, NewCurrentCode the highest SDCurrentCode of the keycard's (1 for its first). Returns
    ''' the number of blocks the keycard already has, -1 when SD370 cannot be read.
    ''' </summary>
    Public Function FindLastCodeBlockKeycard(ByVal GCompanyCode As GBString, ByVal ChipID As Short, ByVal SerialNumber As GBString, ByRef NewInternalRef As Integer, ByRef NewCurrentCode As Integer) As Integer
        Dim Result As GMDBResultSet = Nothing
        ' An aggregate query without GROUP BY always returns one row, so "< 1" catches only a
        ' failed read (-1). The LastRef subquery is not filtered, so it covers all blocks, while
        ' LastCode and Blocks cover this keycard only.
        If Read("SELECT (SELECT MAX(SDInternalRef) FROM ACSkiBlockKeycard) AS LastRef, MAX(SDCurrentCode) AS LastCode, COUNT(*) AS Blocks" &
                " FROM ACSkiBlockKeycard WHERE SDChid=@p0 AND SDSerialNumber=@p1", Result, ChipID, Text(SerialNumber)) < 1 Then
            ' GCompanyCode is used only in this report text and plays no part in the query.
            NotDone("FindLastCodeBlockKeycard", GCompanyCode.Value & ": " & ChipID & "-" & SerialNumber.Value)
            Return -1
        End If
        ' If the table holds blocks up to SDInternalRef 41, NewInternalRef becomes 42. An empty
        ' table gives NULL, which is read as 0, so the first ref is 1.
        NewInternalRef = If(IsDBNull(Result.rdoColumns("LastRef").Value), 0, CInt(Result.rdoColumns("LastRef").Value)) + 1
        ' If the keycard has codes 1 and 2, NewCurrentCode becomes 3 and the function returns 2. A
        ' keycard with no block gives NULL, which becomes 1, and the function returns 0.
        NewCurrentCode = If(IsDBNull(Result.rdoColumns("LastCode").Value), 0, CInt(Result.rdoColumns("LastCode").Value)) + 1
        FindLastCodeBlockKeycard = CInt(Result.rdoColumns("Blocks").Value)
        Result.Close()
    End Function
#End Region

#Region "Domains"
    ''' <summary>
    ''' SD370's domains ordered by SDDomainCode, as the local loader orders them; Nothing when SD370
    ''' cannot be read.
    ''' </summary>
    Public Function GetAllDomains() As GACSkiDomain()
        Dim Result As GMDBResultSet = Nothing
        Dim Domains As New List(Of GACSkiDomain)
        ' A failed read gives Nothing, while an empty table gives an empty array, so callers can
        ' tell the two apart.
        If Read("SELECT * FROM ACSkiDomain ORDER BY SDDomainCode", Result) < 0 Then Return Nothing
        While Not Result.EOF
            Dim Domain As New GACSkiDomain
            Domain.SDDomainCode = CType(Result.rdoColumns("SDDomainCode").Value, Short)
            Domain.SDCompanyID = CType(Result.rdoColumns("SDCompanyID").Value, Short)
            Domain.SDLabel = GBString.ConvertFromSQL(Result.rdoColumns("SDLabel"))
            ' RegionId and UsageDomain read through GBIntNullable and may be unset; the code and
            ' company id are converted with CType to Short and must not be NULL.
            Domain.RegionId = GBIntNullable.SQLToVB(Result.rdoColumns("RegionId"))
            Domain.UsageDomain = GBIntNullable.SQLToVB(Result.rdoColumns("UsageDomain"))
            Domains.Add(Domain)
            Result.MoveNext()
        End While
        Result.Close()
        Return Domains.ToArray()
    End Function

    ''' <summary>
    ''' SD370's domain links ordered by parent, then child, as the local loader orders them;
    ''' Nothing when SD370 cannot be read.
    ''' </summary>
    Public Function GetAllDomainLinks() As GACSkiDomainLinks()
        Dim Result As GMDBResultSet = Nothing
        Dim Links As New List(Of GACSkiDomainLinks)
        ' Sorting by parent and then child gives a stable order across loads. A failed read gives
        ' Nothing and an empty table an empty array.
        If Read("SELECT * FROM ACSkiDomainLinks ORDER BY SDDomainCodeParent, SDDomainCodeChild", Result) < 0 Then Return Nothing
        While Not Result.EOF
            Dim Link As New GACSkiDomainLinks
            Link.SDDomainCodeParent = CType(Result.rdoColumns("SDDomainCodeParent").Value, Short)
            Link.SDDomainCodeChild = CType(Result.rdoColumns("SDDomainCodeChild").Value, Short)
            Links.Add(Link)
            Result.MoveNext()
        End While
        Result.Close()
        Return Links.ToArray()
    End Function
#End Region

#Region "Cash desks"
    ''' <summary>
    ''' One item a cash desk, "number - label", in number order; Nothing when SD370 cannot be read.
    ''' </summary>
    Public Function GetAllDazAndCashDesk() As GBasic.GItemList
        Dim Result As GMDBResultSet = Nothing
        ' The LEFT JOIN keeps cash desks that have no GGR row; for them grbz is NULL, which
        ' ConvertFromSQL turns into an empty label.
        If Read("SELECT GKI.kanr, GGR.grbz FROM GKI LEFT JOIN GGR ON GGR.grnr = GKI.grnr ORDER BY GKI.kanr", Result) < 0 Then Return Nothing
        GetAllDazAndCashDesk = New GBasic.GItemList
        While Not Result.EOF
            ' Each item is the desk number, " - " and the label; for example, number 12 gives "12
            ' - " followed by its label.
            GetAllDazAndCashDesk.Add(Result.rdoColumns("kanr").Value & " - " & GBString.ConvertFromSQL(Result.rdoColumns("grbz")))
            Result.MoveNext()
        End While
        Result.Close()
    End Function

    ''' <summary>
    ''' The cash desks whose domain lies in the region, in number order; with withPublicKey only
    ''' those whose workstation has a public OCC key in the region. Nothing when SD370 cannot be
    ''' read.
    ''' </summary>
    Public Function GetAllGSD70CashDesks(ByVal regionId As Integer, ByVal withPublicKey As Boolean) As GSD70CashDesk()
        Dim Result As GMDBResultSet = Nothing
        Dim Desks As New List(Of GSD70CashDesk)
        ' The LEFT JOIN keeps desks without a GGR row, and the INNER JOIN drops desks whose domain
        ' is missing from ACSkiDomain. The region filter therefore sees only desks that have a
        ' known domain.
        Dim Query As String = "SELECT GKI.grnr, GKI.WorkstationId, GKI.kanr, GGR.grbz, GKI.SDDomainCode, D.SDLabel, GKI.CashDeskType" &
            " FROM (GKI LEFT JOIN GGR ON GGR.grnr = GKI.grnr) INNER JOIN ACSkiDomain AS D ON D.SDDomainCode = GKI.SDDomainCode WHERE D.RegionId=@p0"
        ' @p0 is reused inside EXISTS, so the key must belong to the same region as the desk's
        ' domain and to the desk's own workstation.
        If withPublicKey Then Query &= " AND EXISTS (SELECT * FROM OccKey WHERE OccKey.RegionId=@p0 AND OccKey.WorkstationId=GKI.WorkstationId AND OccKey.KeyType=@p1)"
        ' Both values are always passed; without withPublicKey, @p1 (the RSA public key type as an
        ' Integer) is simply unused.
        If Read(Query & " ORDER BY GKI.kanr", Result, regionId, CInt(OccKeyType.RsaPublic)) < 0 Then Return Nothing
        While Not Result.EOF
            ' The number, workstation and domain are assigned as raw column values. The two labels
            ' go through ConvertFromSQL, so a desk without a GGR row gets an empty label.
            Desks.Add(New GSD70CashDesk With {.grnr = Result.rdoColumns("grnr").Value, .WorkstationId = Result.rdoColumns("WorkstationId").Value,
                      .CashDeskNumber = Result.rdoColumns("kanr").Value, .Label = GBString.ConvertFromSQL(Result.rdoColumns("grbz")),
                      .SDDomain = Result.rdoColumns("SDDomainCode").Value, .SDDomainLabel = GBString.ConvertFromSQL(Result.rdoColumns("SDLabel")),
                      .CashDeskType = CInt(Result.rdoColumns("CashDeskType").Value)})
            Result.MoveNext()
        End While
        Result.Close()
        Return Desks.ToArray()
    End Function
#End Region

#Region "Ride filter"
    ''' <summary>
    ''' The company's ride filter table: Tmp_Filter_ and the company code, any character other than
    ''' a letter or digit made "_".
    ''' </summary>
    Public Function GetNomTable(ByVal CompanyCode As String) As String
        ' The name is built into the SQL text because a table name cannot be a parameter, so the
        ' code is reduced to letters, digits and "_". For example, "ABC-01" gives
        ' "Tmp_Filter_ABC_01". A Nothing code is treated as empty. Codes that differ only in other
        ' characters, such as "A-1" and "A.1", share one table.
        Return "Tmp_Filter_" & System.Text.RegularExpressions.Regex.Replace(If(CompanyCode, ""), "[^A-Za-z0-9]", "_")
    End Function

    Public Function CreateTmp_Filter(ByVal CompanyCode As String) As Boolean
        ' Runs with GCommit False, so it opens no transaction of its own. The nine columns are in
        ' the order AddNewEntryInTmp_Filter inserts them.
        Return Execute(False, "CREATE TABLE " & GetNomTable(CompanyCode) & " (TicketCompanyCode VARCHAR(20), TicketCode VARCHAR(20), Usage SMALLINT," &
                       " PriceGroupCompanyCode VARCHAR(20), PriceGroupCode VARCHAR(20), PermissionId VARCHAR(50), PermissionSerialNumber VARCHAR(50)," &
                       " CardSerialNumber VARCHAR(50), Voucher VARCHAR(50))")
    End Function

    ''' <summary>
    ''' Empties the table (DELETE, which SQL Server and the stand-in both run).
    ''' </summary>
    Public Function TruncateTmp_Filter(ByVal CompanyCode As String) As Boolean
        ' Runs without its own transaction, like the create.
        Return Execute(False, "DELETE FROM " & GetNomTable(CompanyCode))
    End Function

    Public Function AddNewEntryInTmp_Filter(ByRef Filter As GRideFilter, ByRef GCommit As Boolean, ByVal CompanyCode As String) As Boolean
        With Filter
            ' The nine values bind to @p0 to @p8 in the column order of CreateTmp_Filter. They are
            ' passed as they are, without Text, so an empty string is stored as an empty string.
            Return Execute(GCommit, InsertQuery(GetNomTable(CompanyCode), "TicketCompanyCode,TicketCode,Usage,PriceGroupCompanyCode,PriceGroupCode,PermissionId,PermissionSerialNumber,CardSerialNumber,Voucher"),
                           .TicketCompanyCode, .TicketCode, .Usage, .PriceGroupCompanyCode, .PriceGroupCode, .PermissionId, .PermissionSerialNumber, .CardSerialNumber, .Voucher)
        End With
    End Function

    Public Function DropTmp_Filter(ByRef GCommit As Boolean, ByVal CompanyCode As String) As Boolean
        ' Unlike the create and the delete, this can run inside its own transaction when GCommit
        ' is True.
        Return Execute(GCommit, "DROP TABLE " & GetNomTable(CompanyCode))
    End Function
#End Region

    ''' <summary>
    ''' Empties SD370's master data: tickets with their free-time codes, credits, validities,
    ''' customer types, sections and period groups. Domains, cash desks, keys and blocks stay.
    ''' </summary>
    Public Function DeleteAllDatabase(ByRef GCommit As Boolean) As Boolean
        Dim Queries As New List(Of String)
        ' The order removes rows before the rows they point to: free-time codes and tickets first,
        ' then the seven credit tables, then validities, customer types, sections and period
        ' groups. That makes thirteen DELETEs.
        For Each Table As String In {"ACSkiTicketCodeFreetime", "ACSkiTicket"}.Concat(CreditTables).Concat({"ACSkiValidity", "ACSkiCustomerType", "ACSkiSection", "ACSkiPeriodGroup"})
            Queries.Add("DELETE FROM " & Table)
        Next
        ' The statements use no parameters, so the value array is empty. With GCommit they run in
        ' one transaction, and they stop at the first failure.
        Return Execute(GCommit, Queries.ToArray())
    End Function
End Class
