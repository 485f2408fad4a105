Option Strict Off
Option Explicit On
Imports GBasic
Imports GBasic.GDeclaration
''' <summary>
''' Connection to the SD370 database through the "SD370" DSN, plus pass-through calls to
''' GGlobal.MSD370.
''' </summary>
Public Class GGSD370
    ''' <summary>
    ''' The connection object that every transaction and query wrapper below calls through. It is
    ''' created in the constructor, replaced by each ConnectDB, and disposed by DisconnectDB and
    ''' before each replacement.
    ''' </summary>
    Private MDB As GMDB
    ''' <summary>
    ''' Starts True before any connection attempt; it is set False by a failed connect, by
    ''' DisconnectDB, or by error number 10.
    ''' </summary>
    Private _isConnected As Boolean = True

    ''' <summary>
    ''' Reads the driver type from whichever GMDB is currently held. The constructor already creates
    ''' one, so a value is available even before InitSD370 has connected.
    ''' </summary>
    Public ReadOnly Property BaseType() As GBasic.GDeclaration.EDBDriverType
        Get
            If MDB IsNot Nothing Then
                Return MDB.BaseType
            Else
                ' With no connection object, the base type falls back to the enum value 0.
                Return 0
            End If
        End Get
    End Property
    ''' <summary>
    ''' A fixed name used twice: when InitSD370 writes the SQL Server DSN, and when ConnectDB opens
    ''' the connection by that same name. The two must match for the connection to reach the server
    ''' just configured.
    ''' </summary>
    Private ReadOnly Property DSN() As String
        Get
            Return "SD370"
        End Get
    End Property
    ''' <summary>
    ''' Every call creates a new GMDB; the login is always SqlLogin from the common config.
    ''' </summary>
    Private Function ConnectDB(ByVal dazPassword As String) As Boolean
        ' The previous connection object is disposed before it is replaced, so repeated
        ' ConnectSD370 calls do not keep earlier objects alive through this field.
        If (MDB IsNot Nothing) Then MDB.Dispose()
        MDB = New GBasic.GMDB()
        ' The outcome of Init becomes the connection flag directly. A failed Init leaves
        ' IsConnected False without any further check.
        _isConnected = MDB.Init(DSN, GBasic.GDeclaration.EDBJob.ModeBatch, GGlobal.GSDControlI.CommonConfig.SqlLogin, dazPassword)

        ' Returns the flag just set, so the result always equals the outcome of Init.
        Return (Me.IsConnected)
    End Function
    Private Sub DisconnectDB()
        ' The flag is cleared even when there is no object to dispose.
        If (MDB IsNot Nothing) Then MDB.Dispose()
        _isConnected = False
    End Sub

    ''' <summary>
    ''' Replaces the shared MMessage and MSD370, so creating a second instance resets them for the
    ''' whole library.
    ''' </summary>
    Public Sub New()
        GGlobal.MMessage = New GMMessage()
        GGlobal.MSD370 = New GMSD370()
        ' This GMDB has not connected yet. It only gives BaseType and the wrappers an object until
        ' ConnectDB disposes it and creates a new one.
        MDB = New GBasic.GMDB()
    End Sub
    ''' <summary>
    ''' Company-based entry point. After the global init, it looks up the company's DAZ server and
    ''' database, passes them with the configured password to the overload that writes the DSN and
    ''' connects, then checks the domains. For example, a company that is found but has an empty
    ''' DAZDatabase logs an error and returns False, and no DSN is written.
    ''' </summary>
    Public Function InitSD370(ByVal CompanyCode As String) As Boolean
        ' The overload repeats this global init, so it runs twice on this path.
        If (Not UpgradeSupport.GBasicGBGlobal_definst.GB.Init(True)) Then Return False

        ' Connection to Local DAZ
        Dim acSkiCompany As GACSkiCompany = New GACSkiCompany()
        ' Both the DAZ server and the database name must be set on the company before any
        ' connection attempt.
        If (Not acSkiCompany.Find(New GBString(CompanyCode))) OrElse String.IsNullOrEmpty(acSkiCompany.DAZServer.Value) OrElse String.IsNullOrEmpty(acSkiCompany.DAZDatabase.Value) Then
            ' Logged at ElError with the class and method names. Nothing has been opened yet, so
            ' there is nothing to disconnect here.
            GSDControlI.Error.InitWithString("DAZ connection is not configured yet",
                                             GBasic.GDeclaration.EErrorLevel.ElError, Me.GetType.Name,
                                             System.Reflection.MethodBase.GetCurrentMethod.Name)
            Return False
        End If
        ' The password comes from the common config, the same source that ConnectSD370 later reads
        ' when it reconnects.
        If (Not InitSD370(acSkiCompany.DAZServer.Value, acSkiCompany.DAZDatabase.Value, GGlobal.GSDControlI.CommonConfig.SqlPassword)) Then Return False

        ' Guards against connecting to a DAZ that holds another site's data; on a mismatch the
        ' connection is closed again.
        If (Not CheckSameDatabase()) Then
            ' Unlike the configuration error, this one is logged as ElFatal with the full type
            ' name, and the DSN is added as an extra argument.
            GSDControlI.Error.InitWithString("Wrong SD350 database: does not match local data (GSDControl)", GBasic.GDeclaration.EErrorLevel.ElFatal, Me.GetType.ToString, System.Reflection.MethodBase.GetCurrentMethod.Name, DSN)
            ' After this call IsConnected reports False, so callers that check the flag will not
            ' use the mismatched database.
            DisconnectSD370()
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' The DSN is written before connecting because ConnectDB opens it by name.
    ''' </summary>
    Public Function InitSD370(ByVal DAZServer As String, ByVal DAZDatabase As String, ByVal dazPassword As String) As Boolean
        If (Not UpgradeSupport.GBasicGBGlobal_definst.GB.Init(True)) Then Return False
        ' This local variable shadows the DSN property, which is why the next line must write
        ' Me.DSN to get the fixed name.
        Dim DSN As GBasic.GDsn = New GBasic.GDsn()
        ' Points the DSN at the given server and database. The password is not part of it and is
        ' supplied only at connect time.
        DSN.InitSQLServer(Me.DSN, DAZServer, DAZDatabase)
        ' A failure to save the DSN stops the connection attempt.
        If (Not DSN.Save(False)) Then Return False
        ' The result is the connection outcome. No domain check is made on this overload; only the
        ' company-based InitSD370 performs one.
        Return ConnectDB(dazPassword)
    End Function

    ''' <summary>
    ''' Runs only after a successful connect in InitSD370. It compares the domains stored locally
    ''' with those returned by GGlobal.MSD370, looking up each SD370 domain code in the local store
    ''' with Find.
    ''' </summary>
    Private Function CheckSameDatabase() As Boolean
        Dim localDomains() As GACSkiDomain = GACSkiDomain.GetAllDomains()
        ' Without local domains there is nothing to compare, so any database is accepted.
        If (localDomains Is Nothing) OrElse (localDomains.Length = 0) Then Return True 'No local domain... but may have been deleted by the coder
        ' When the SD370 list is empty, the loop below does not run and the database is rejected,
        ' even though local domains exist.
        Dim sd370Domains() As GACSkiDomain = GGlobal.MSD370.GetAllDomains()

        ' One SD370 domain code that also exists locally is enough to accept the database.
        For Each domain As GACSkiDomain In sd370Domains
            ' Each code is looked up through its own new GACSkiDomain, which serves only as the
            ' target of Find.
            Dim checkDomain As GACSkiDomain = New GACSkiDomain()
            ' Returns at the first match. For example, with local codes 1 and 2 and SD370 codes 3
            ' and 2, the lookup for 3 fails and the lookup for 2 succeeds, so the result is True.
            If (checkDomain.Find(domain.SDDomainCode)) Then Return True
        Next domain
        ' Reached only when no SD370 code exists locally. For example, local codes 1 and 2 against
        ' SD370 codes 3 and 4 give False.
        Return False
    End Function
    Public Function BeginTransaction() As Boolean
        ' The result of MDB is returned unchanged. Failures with any error number other than 10
        ' leave IsConnected as it was.
        BeginTransaction = MDB.BeginTransaction()
        ' Error number 10 marks the connection as lost so IsConnected reports it; the wrappers
        ' below do the same.
        If (Not BeginTransaction) AndAlso (UpgradeSupport.GBasicGBGlobal_definst.GB.Error.ErrNumber = 10) Then _isConnected = False
    End Function
    Public Function EndTransaction(ByRef result As Boolean) As Boolean
        ' The ByRef result is forwarded to MDB.EndTransaction as is, and any value MDB writes back
        ' reaches the caller.
        EndTransaction = MDB.EndTransaction(result)
        If (Not EndTransaction) AndAlso (UpgradeSupport.GBasicGBGlobal_definst.GB.Error.ErrNumber = 10) Then _isConnected = False
    End Function
    Public Function ExecuteQueryWithResult(ByRef Query As String, ByRef Result As GMDBResultSet, ByRef Nbr As Integer, ByVal ParamArray Values() As Object) As Boolean
        ' Query, Result and Nbr are passed by reference, so whatever MDB writes into them reaches
        ' the caller. The ParamArray values are handed on as a single array.
        ExecuteQueryWithResult = MDB.ExecuteQueryWithResult(Query, Result, Nbr, Values)
        If (Not ExecuteQueryWithResult) AndAlso (UpgradeSupport.GBasicGBGlobal_definst.GB.Error.ErrNumber = 10) Then _isConnected = False
    End Function
    Public Function ExecuteQueryWithResultNoNbr(ByRef Query As String, ByRef Result As GMDBResultSet) As Boolean
        ' Same as ExecuteQueryWithResult, but without a row count or parameter values.
        ExecuteQueryWithResultNoNbr = MDB.ExecuteQueryWithResultNoNbr(Query, Result)
        If (Not ExecuteQueryWithResultNoNbr) AndAlso (UpgradeSupport.GBasicGBGlobal_definst.GB.Error.ErrNumber = 10) Then _isConnected = False
    End Function
    Friend Function ExecuteQuery(ByVal query As String, ByVal ParamArray Values() As Object) As Boolean
        ' Friend, so only this assembly can run statements here. UpdateCashDeskNumber and
        ' UpdateCashDeskLabel reach it through GGlobal.GSD370I.
        ExecuteQuery = MDB.ExecuteQuery(query, Values)
        If (Not ExecuteQuery) AndAlso (UpgradeSupport.GBasicGBGlobal_definst.GB.Error.ErrNumber = 10) Then _isConnected = False
    End Function
    Public Function DisconnectSD370() As Boolean
        ' The result is always True, whether or not a connection was open.
        DisconnectDB()
        Return True
    End Function
    ''' <summary>
    ''' Reconnects with the password held in the common config; returns False when it is empty.
    ''' </summary>
    Public Function ConnectSD370() As Boolean
        ' This function may be called to restart connection is connection is lost.
        If (String.IsNullOrEmpty(GGlobal.GSDControlI.CommonConfig.SqlPassword)) Then Return False
        ' Reuses ConnectDB, so it opens whatever the SD370 DSN last saved by InitSD370 points to.
        ' No domain check is repeated on reconnect.
        Return ConnectDB(GGlobal.GSDControlI.CommonConfig.SqlPassword)
    End Function
    ''' <summary>
    ''' The members from here delegate to GGlobal.MSD370, set in the constructor; GCommit is passed
    ''' on unchanged.
    ''' </summary>
    Public Function AddNewCustomerType(ByRef ACSkiCustomerType As GACSkiCustomerType, ByRef GCommit As Boolean) As Boolean
        ' Both arguments are ByRef, so any changes MSD370 makes to the customer type or to GCommit
        ' are seen by the caller.
        AddNewCustomerType = GGlobal.MSD370.AddNewCustomerType(ACSkiCustomerType, GCommit)
    End Function
    Public Function UpdateCustomerType(ByRef ACSkiCustomerType As GACSkiCustomerType, ByRef GCommit As Boolean) As Boolean
        UpdateCustomerType = GGlobal.MSD370.UpdateCustomerType(ACSkiCustomerType, GCommit)
    End Function
    Public Function DeleteCustomerType(ByRef SDInternalRef As Integer, ByRef GCommit As Boolean) As Boolean
        DeleteCustomerType = GGlobal.MSD370.DeleteCustomerType(SDInternalRef, GCommit)
    End Function
    Public Function AddNewValidity(ByRef ACSkiValidity As GACSkiValidity, ByRef GCommit As Boolean) As Boolean
        AddNewValidity = GGlobal.MSD370.AddNewValidity(ACSkiValidity, GCommit)
    End Function
    Public Function UpdateValidity(ByRef ACSkiValidity As GACSkiValidity, ByRef GCommit As Boolean) As Boolean
        UpdateValidity = GGlobal.MSD370.UpdateValidity(ACSkiValidity, GCommit)
    End Function
    Public Function DeleteValidity(ByRef SDInternalRef As Integer, ByRef GCommit As Boolean) As Boolean
        DeleteValidity = GGlobal.MSD370.DeleteValidity(SDInternalRef, GCommit)
    End Function
    Public Function UpdateTimeCredit(ByRef ACSkiTimeCredit As GACSkiTimeCredit, ByRef GCommit As Boolean) As Boolean
        UpdateTimeCredit = GGlobal.MSD370.UpdateTimeCredit(ACSkiTimeCredit, GCommit)
    End Function
    Public Function UpdateNoConsTimeCredit(ByRef ACSkiNoConsTimeCredit As GACSkiNoConsTimeCredit, ByRef GCommit As Boolean) As Boolean
        UpdateNoConsTimeCredit = GGlobal.MSD370.UpdateNoConsTimeCredit(ACSkiNoConsTimeCredit, GCommit)
    End Function
    Public Function UpdatePointCredit(ByRef ACSkiPointCredit As GACSkiPointCredit, ByRef GCommit As Boolean) As Boolean
        UpdatePointCredit = GGlobal.MSD370.UpdatePointCredit(ACSkiPointCredit, GCommit)
    End Function
    Public Function UpdateHourCredit(ByRef ACSkiHourCredit As GACSkiHourCredit, ByRef GCommit As Boolean) As Boolean
        UpdateHourCredit = GGlobal.MSD370.UpdateHourCredit(ACSkiHourCredit, GCommit)
    End Function
    Public Function UpdateSectionCredit(ByRef ACSkiSectionCredit As GACSkiSectionCredit, ByRef GCommit As Boolean) As Boolean
        UpdateSectionCredit = GGlobal.MSD370.UpdateSectionCredit(ACSkiSectionCredit, GCommit)
    End Function
    Public Function UpdateMultiCredit(ByRef ACSkiMultiCredit As GACSkiMultiCredit, ByRef GCommit As Boolean) As Boolean
        UpdateMultiCredit = GGlobal.MSD370.UpdateMultiCredit(ACSkiMultiCredit, GCommit)
    End Function
    Public Function UpdateFreeTimeCredit(ByRef ACSkiFreeTimeCredit As GACSkiFreetimeCredit, ByRef GCommit As Boolean) As Boolean
        UpdateFreeTimeCredit = GGlobal.MSD370.UpdateFreeTimeCredit(ACSkiFreeTimeCredit, GCommit)
    End Function
    Public Function FindFirstSection(ByRef ACSkiSection As GACSkiSection) As Boolean
        FindFirstSection = GGlobal.MSD370.FindFirstSection(ACSkiSection)
    End Function
    Public Function FindNextSection(ByRef ACSkiSection As GACSkiSection) As Boolean
        FindNextSection = GGlobal.MSD370.FindNextSection(ACSkiSection)
    End Function
    ''' <summary>
    ''' DomainCode and Code are ByRef as well as the output LastSDInternalRef, so MSD370 can write
    ''' to any of them.
    ''' </summary>
    Public Function FindLastSDInternalRef(ByRef DomainCode As Short, ByRef Code As GDeclaration.ESDCode, ByRef LastSDInternalRef As Integer) As Boolean
        FindLastSDInternalRef = GGlobal.MSD370.FindLastSDInternalRef(DomainCode, Code, LastSDInternalRef)
    End Function
    Public Function FindLastSDRightCode(ByVal DomainCode As Short, ByRef LastSDRightCode As Short) As Boolean
        FindLastSDRightCode = GGlobal.MSD370.FindLastSDRightCode(DomainCode, LastSDRightCode)
    End Function
    Public Function FindLastSDLeftCode(ByVal DomainCode As Short, ByRef LastSDLeftCode As Short) As Boolean
        FindLastSDLeftCode = GGlobal.MSD370.FindLastSDLeftCode(DomainCode, LastSDLeftCode)
    End Function
    ''' <summary>
    ''' Unlike most wrappers here, this one returns an Integer from MSD370 rather than a Boolean.
    ''' The new reference and current code come back through the ByRef arguments.
    ''' </summary>
    Public Function FindLastCodeBlockKeycard(ByVal GCompanyCode As GBString, ByVal ChipID As Short, ByVal SerialNumber As GBString, ByRef NewInternalRef As Integer, ByRef NewCurrentCode As Integer) As Integer
        FindLastCodeBlockKeycard = GGlobal.MSD370.FindLastCodeBlockKeycard(GCompanyCode, ChipID, SerialNumber, NewInternalRef, NewCurrentCode)
    End Function
    Public Function AddNewTicket(ByRef ASCkiTicket As GACSkiTicket, ByRef GCommit As Boolean) As Boolean
        AddNewTicket = GGlobal.MSD370.AddNewTicket(ASCkiTicket, GCommit)
    End Function
    Public Function DeleteTicket(ByRef SDInternalRef As Integer, ByRef GCommit As Boolean) As Boolean
        DeleteTicket = GGlobal.MSD370.DeleteTicket(SDInternalRef, GCommit)
    End Function
    ''' <summary>
    ''' An omitted SDDomainCode is passed on as 0.
    ''' </summary>
    Public Function FindFirstCustomerType(ByRef ACSkiCustomerType As GACSkiCustomerType, Optional ByRef SDDomainCode As Short = 0) As Boolean
        FindFirstCustomerType = GGlobal.MSD370.FindFirstCustomerType(ACSkiCustomerType, SDDomainCode)
    End Function
    Public Function FindNextCustomerType(ByRef ACSkiCustomerType As GACSkiCustomerType) As Boolean
        FindNextCustomerType = GGlobal.MSD370.FindNextCustomerType(ACSkiCustomerType)
    End Function
    Public Function FindFirstValidity(ByRef ACSkiValidity As GACSkiValidity, Optional ByRef SDDomainCode As Short = 0) As Boolean
        FindFirstValidity = GGlobal.MSD370.FindFirstValidity(ACSkiValidity, SDDomainCode)
    End Function
    Public Function FindNextValidity(ByRef ACSkiValidity As GACSkiValidity) As Boolean
        FindNextValidity = GGlobal.MSD370.FindNextValidity(ACSkiValidity)
    End Function
    Public Function FindTimeCredit(ByRef ACSkiVSDInternalRef As Integer, ByRef ACSkiTimeCredit As GACSkiTimeCredit) As Boolean
        FindTimeCredit = GGlobal.MSD370.FindTimeCredit(ACSkiVSDInternalRef, ACSkiTimeCredit)
    End Function
    Public Function FindNoConsTimeCredit(ByRef ACSkiVSDInternalRef As Integer, ByRef ACSkiNoConsTimeCredit As GACSkiNoConsTimeCredit) As Boolean
        FindNoConsTimeCredit = GGlobal.MSD370.FindNoConsTimeCredit(ACSkiVSDInternalRef, ACSkiNoConsTimeCredit)
    End Function
    Public Function FindPointCredit(ByRef ACSkiVSDInternalRef As Integer, ByRef ACSkiPointCredit As GACSkiPointCredit) As Boolean
        FindPointCredit = GGlobal.MSD370.FindPointCredit(ACSkiVSDInternalRef, ACSkiPointCredit)
    End Function
    Public Function FindHourCredit(ByRef ACSkiVSDInternalRef As Integer, ByRef ACSkiHourCredit As GACSkiHourCredit) As Boolean
        FindHourCredit = GGlobal.MSD370.FindHourCredit(ACSkiVSDInternalRef, ACSkiHourCredit)
    End Function
    Public Function FindSectionCredit(ByRef ACSkiVSDInternalRef As Integer, ByRef ACSkiSectionCredit As GACSkiSectionCredit) As Boolean
        FindSectionCredit = GGlobal.MSD370.FindSectionCredit(ACSkiVSDInternalRef, ACSkiSectionCredit)
    End Function
    Public Function FindMultiCredit(ByRef ACSkiVSDInternalRef As Integer, ByRef ACSkiMultiCredit As GACSkiMultiCredit) As Boolean
        FindMultiCredit = GGlobal.MSD370.FindMultiCredit(ACSkiVSDInternalRef, ACSkiMultiCredit)
    End Function
    Public Function FindFreeTimeCredit(ByRef ACSkiVSDInternalRef As Integer, ByRef ACSkiFreeTimeCredit As GACSkiFreetimeCredit) As Boolean
        FindFreeTimeCredit = GGlobal.MSD370.FindFreeTimeCredit(ACSkiVSDInternalRef, ACSkiFreeTimeCredit)
    End Function
    ''' <summary>
    ''' All three arguments are ByVal, so the caller keeps its own references even if MSD370 assigns
    ''' new objects to them.
    ''' </summary>
    Public Function FindTicket(ByVal SDInternalRef As Integer, ByVal ACSkiTicket As GACSkiTicket, ByVal ACSkiTicketCodeFreetime As GACSkiTicketCodeFreetime) As Boolean
        FindTicket = GGlobal.MSD370.FindTicket(SDInternalRef, ACSkiTicket, ACSkiTicketCodeFreetime)
    End Function
    ''' <summary>
    ''' SDDomainCode is ByVal here, unlike the ByRef optional code in FindFirstCustomerType and
    ''' FindFirstValidity. An omitted value is passed on as 0.
    ''' </summary>
    Public Function FindFirstTicket(ByRef ACSkiTicket As GACSkiTicket, _
                                    ByRef ACSkiTicketCodeFreetime As GACSkiTicketCodeFreetime, Optional ByVal SDDomainCode As Short = 0) As Boolean
        FindFirstTicket = GGlobal.MSD370.FindFirstTicket(ACSkiTicket, ACSkiTicketCodeFreetime, SDDomainCode)
    End Function
    Public Function FindNextTicket(ByRef ACSkiTicket As GACSkiTicket, _
                                   ByRef ACSkiTicketCodeFreetime As GACSkiTicketCodeFreetime) As Boolean
        FindNextTicket = GGlobal.MSD370.FindNextTicket(ACSkiTicket, ACSkiTicketCodeFreetime)
    End Function
    Public Function FindAllSection(ByRef Sections As GBasic.GCollectionString) As Boolean
        FindAllSection = GGlobal.MSD370.FindAllSection(Sections)
    End Function
    Public Function FindTempo(ByRef ACSkiValidity_SDInternalRef As Integer, ByRef Tempo As GDeclaration.ESDTempo) As Boolean
        FindTempo = GGlobal.MSD370.FindTempo(ACSkiValidity_SDInternalRef, Tempo)
    End Function
    Public Function FindOverhaul(ByRef ACSkiValidity_SDInternalRef As Integer, ByRef Overhaul As GDeclaration.ESDOverhaul) As Boolean
        FindOverhaul = GGlobal.MSD370.FindOverhaul(ACSkiValidity_SDInternalRef, Overhaul)
    End Function
    Public Function FindBlockKeyCard(ByRef ChipID As Short, ByRef SerialNumber As GBString, ByRef BlockKeycard As GACSkiBlockKeycard) As Boolean
        FindBlockKeyCard = GGlobal.MSD370.FindBlockKeyCard(ChipID, SerialNumber, BlockKeycard)
    End Function
    ''' <summary>
    ''' GCommit goes through by reference, as in the other delete wrappers.
    ''' </summary>
    Public Function DeleteAllDatabase(ByRef GCommit As Boolean) As Boolean
        DeleteAllDatabase = GGlobal.MSD370.DeleteAllDatabase(GCommit)
    End Function
    Public Function GetNomTable(ByVal CompanyCode As String) As String
        GetNomTable = GGlobal.MSD370.GetNomTable(CompanyCode)
    End Function
    Public Function DropTmp_Filter(ByRef GCommit As Boolean, ByVal CompanyCode As String) As Boolean
        DropTmp_Filter = GGlobal.MSD370.DropTmp_Filter(GCommit, CompanyCode)
    End Function
    Public Function CreateTmp_Filter(ByVal CompanyCode As String) As Boolean
        CreateTmp_Filter = GGlobal.MSD370.CreateTmp_Filter(CompanyCode)
    End Function
    Public Function TruncateTmp_Filter(ByVal CompanyCode As String) As Boolean
        TruncateTmp_Filter = GGlobal.MSD370.TruncateTmp_Filter(CompanyCode)
    End Function
    Public Function AddNewEntryInTmp_Filter(ByRef Filter As GRideFilter, ByRef GCommit As Boolean, ByVal CompanyCode As String) As Boolean
        AddNewEntryInTmp_Filter = GGlobal.MSD370.AddNewEntryInTmp_Filter(Filter, GCommit, CompanyCode)
    End Function
    ''' <summary>
    ''' Takes no commit flag, unlike UpdatePeriodGroup, which passes its GCommit on ByVal.
    ''' </summary>
    Public Function UpdateAllPeriodGroup() As Boolean
        Return GGlobal.MSD370.UpdateAllPeriodGroup()
    End Function
    Public Function UpdatePeriodGroup(ByVal SDInternalRef As Integer, ByVal PeriodGroup As GBLong, ByVal GCommit As Boolean) As Boolean
        Return GGlobal.MSD370.UpdatePeriodGroup(SDInternalRef, PeriodGroup, GCommit)
    End Function
    Public Function UpdateOccIds(ByVal SDInternalRef As Integer, ByVal ticketId As Integer?, ByVal restrictionId As Integer?, ByVal depotTicketId As Integer?, ByVal GCommit As Boolean) As Boolean
        ' The three ids are nullable, so Nothing can be passed on to MSD370 for any of them.
        Return GGlobal.MSD370.UpdateOccIds(SDInternalRef, ticketId, restrictionId, depotTicketId, GCommit)
    End Function
    ''' <summary>
    ''' Runs through the shared GSD370I instance, so a lost connection is flagged on that instance.
    ''' </summary>
    Public Function UpdateCashDeskNumber(ByVal grnr As Integer, ByVal kanr As Integer) As Boolean
        ' Both values are integers, so the statement holds only digits in these places. For
        ' example, grnr 5 and kanr 12 give "UPDATE GKI SET kanr=12 WHERE grnr=5".
        Dim query As String = "UPDATE GKI SET kanr=" & kanr & " WHERE grnr=" & grnr
        UpdateCashDeskNumber = GGlobal.GSD370I.ExecuteQuery(query)

    End Function
    Public Function UpdateCashDeskLabel(ByVal grnr As Integer, ByVal label As String) As Boolean
        ' Labels longer than 40 characters are cut to their first 40.
        If (label.Length > 40) Then label = label.Substring(0, 40)
        ' The label is converted by GBString.VBtoSQL before concatenation, while grnr is inserted
        ' as a plain number. For example, grnr 7 ends the statement with "WHERE grnr=7".
        Dim query As String = "UPDATE GGR SET grbz=" & GBString.VBtoSQL(label) & " WHERE grnr=" & grnr
        UpdateCashDeskLabel = GGlobal.GSD370I.ExecuteQuery(query)

    End Function
    Public Function IsOccIdAlreadyInUse(ByVal ticketId As Integer, ByVal excludedInternalref As Integer) As Boolean
        ' excludedInternalref is passed on so MSD370 can leave that reference out when checking
        ' the ticket id.
        IsOccIdAlreadyInUse = GGlobal.MSD370.IsOccIdAlreadyInUse(ticketId, excludedInternalref)
    End Function
    Public Function FindLastOccTicketId() As Integer
        FindLastOccTicketId = GGlobal.MSD370.FindLastOccTicketId()
    End Function
    Public Function GetAllDAZAndCashDeskNames() As GBasic.GItemList
        GetAllDAZAndCashDeskNames = GGlobal.MSD370.GetAllDazAndCashDesk
    End Function

    ''' <summary>
    ''' Reflects the last known state; it does not probe the server.
    ''' </summary>
    Public ReadOnly Property IsConnected() As Boolean
        Get
            ' Set True only by a successful Init in ConnectDB. It is set False by a failed Init,
            ' by DisconnectDB, or by a wrapper that sees error number 10.
            Return _isConnected
        End Get
    End Property
End Class
