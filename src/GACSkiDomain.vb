''' <summary>
''' Represents a ski domain row and keeps a shared cache of all domains, loaded from the ACSkiDomain
''' table the first time it is used. Lookups by domain code or company ID scan that cache. On a miss
''' they log a warning and return Nothing, and Find and FindByCompanyID copy a hit into the calling
''' instance. ActuDomain replaces the local tables with the server's lists inside one transaction
''' and rejects circular parent/child links before it swaps in the new cache. Ticket searches try
''' this domain first, then walk up through its parent domains via GACSkiDomainLinks.
''' </summary>
Public Class GACSkiDomain
    ''' <summary>
    ''' Domain number passed to Error.Init by this class's lookups and by ActuDomain, together with
    ''' an EError code.
    ''' </summary>
    Private Const MyDomain As Integer = 1  ' Domain for error
    Dim mvarSDDomainCode As Short
    Dim mvarSDLabel As String = String.Empty
    Dim mvarSDCompanyID As Short
    ''' <summary>
    ''' Nullable, and converted through GBIntNullable on both read and write so the column can stay
    ''' empty.
    ''' </summary>
    Dim mvarRegionId As Integer?
    Dim mvarUsageDomain As Integer?

    Private Enum EError
        EFindDomain = 1
        ECircularReference = 2
    End Enum

    ''' <summary>
    ''' Copies every field into the target, so Find and FindByCompanyID fill the caller's own
    ''' instance instead of handing out the cached object. The cached entry is left unchanged.
    ''' </summary>
    Private Sub CloneTo(ByVal acskidomain As GACSkiDomain)
        acskidomain.mvarSDDomainCode = mvarSDDomainCode
        acskidomain.mvarSDLabel = mvarSDLabel
        acskidomain.mvarSDCompanyID = mvarSDCompanyID
        acskidomain.mvarRegionId = mvarRegionId
        acskidomain.mvarUsageDomain = mvarUsageDomain
    End Sub

    ''' <summary>
    ''' The setters here and on the other properties are Friend, so only code in this assembly, such
    ''' as the loader in _GetAllDomains, can change a domain.
    ''' </summary>
    Public Property SDDomainCode() As Short
        Get
            SDDomainCode = mvarSDDomainCode
        End Get
        Friend Set(ByVal Value As Short)
            mvarSDDomainCode = Value
        End Set
    End Property

    Public Property SDLabel() As String
        Get
            SDLabel = mvarSDLabel
        End Get
        Friend Set(ByVal Value As String)
            mvarSDLabel = Value
        End Set
    End Property

    Public Property SDCompanyID() As Short
        Get
            SDCompanyID = mvarSDCompanyID
        End Get
        Friend Set(ByVal Value As Short)
            mvarSDCompanyID = Value
        End Set
    End Property


    Public Property RegionId() As Integer?
        Get
            RegionId = mvarRegionId
        End Get
        Friend Set(ByVal Value As Integer?)
            mvarRegionId = Value
        End Set
    End Property

    Public Property UsageDomain() As Integer?
        Get
            UsageDomain = mvarUsageDomain
        End Get
        Friend Set(ByVal Value As Integer?)
            mvarUsageDomain = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns only the label, so a domain shown as text appears as its SDLabel.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return mvarSDLabel
    End Function

    ' ********************************************************************************
    ' AddNew Method
    ' Description
    ' Store new domain in database
    ' Return GBL_FALSE if error occurs.
    ' ********************************************************************************
    Private Function AddNew(ByVal GCommit As Boolean) As Boolean
        Dim SQL As String
        Dim GReturn As Boolean

        ' Starts as True so that, when GCommit is False, the insert runs directly inside whatever
        ' transaction the caller already opened.
        GReturn = True

        'insert request
        SQL = "INSERT INTO ACSkiDomain "
        SQL = SQL & "(SDDomainCode,SDCompanyID,SDLabel, RegionId, UsageDomain)"
        ' The numeric codes are concatenated as they are, while the label and the nullable columns
        ' go through GBasic converters to build their SQL literals.
        SQL = SQL & " VALUES (" & SDDomainCode
        SQL = SQL & "," & SDCompanyID
        SQL = SQL & "," & GBasic.GBString.VBtoSQL(SDLabel)
        SQL = SQL & "," & GBasic.GBIntNullable.VBtoSQL(RegionId)
        SQL = SQL & "," & GBasic.GBIntNullable.VBtoSQL(UsageDomain)
        SQL = SQL & ")"

        '  Start a transaction if needed
        If GCommit Then
            ' If the begin fails, GReturn becomes False, which skips the insert, and the end call
            ' below still receives False.
            GReturn = GGlobal.BeginTransactionGGSDC
        End If

        'insert request
        If GReturn Then GReturn = GGlobal.MDB.ExecuteQuery(SQL)

        '  End a transaction if needed
        If GCommit Then
            ' Ends only the transaction this method opened, passing the overall result. With
            ' GCommit False the caller owns the transaction, as in ActuDomain.
            GGlobal.EndTransactionGGSDC(GReturn)
        End If

        AddNew = GReturn
    End Function

    Private Shared Function DeleteAllDomains(GCommit As Boolean) As Boolean
        ' ********************************************************************************
        ' DeleteAllDomains Method
        ' Description
        ' Delete all domains in database
        ' Return GBL_FALSE if error occurs.
        ' ********************************************************************************
        Dim SQL As String
        Dim bReturn As Boolean

        bReturn = True

        ' Empties the whole table with no filter. ActuDomain calls this with GCommit False just
        ' before it reinserts every domain from the server.
        SQL = "DELETE FROM ACSkiDomain"

        '  Start a transaction if needed
        If GCommit Then
            bReturn = GGlobal.BeginTransactionGGSDC
        End If

        If bReturn Then bReturn = GGlobal.MDB.ExecuteQuery(SQL)

        '  End a transaction if needed
        If GCommit Then
            GGlobal.EndTransactionGGSDC(bReturn)
        End If

        DeleteAllDomains = bReturn
    End Function

    ' liste de toutes les classes existantes
    Private Shared __allDomains As List(Of GACSkiDomain)
    ''' <summary>
    ''' Loads the cache lazily. A failed query yields an empty list rather than Nothing, so that
    ''' empty list is cached too and the table is not read again until ActuDomain replaces the list.
    ''' </summary>
    Private Shared ReadOnly Property _allDomains() As List(Of GACSkiDomain)
        Get
            ' la première fois, lire toutes les versions existantes
            If __allDomains Is Nothing Then
                __allDomains = _GetAllDomains()
            End If
            Return __allDomains
        End Get
    End Property

    ' Appelé une fois la mise à jour des domaines terminés
    Public Shared Function GetAllDomains() As GACSkiDomain()
        ' Builds a new array on each call, so callers can reorder it without touching the cache,
        ' but its elements are the cached objects themselves.
        Return _allDomains.ToArray()
    End Function

    ''' <summary>
    ''' Not cached: every call queries the table again. Rows arrive in ascending SDDomainCode order,
    ''' and that is the order in which the lookups scan the cache.
    ''' </summary>
    Public Shared Function _GetAllDomains() As List(Of GACSkiDomain)
        Dim SQL As String
        Dim MDBResultset As GBasic.GMDBResultSet = Nothing
        Dim lst As New List(Of GACSkiDomain)

        SQL = "SELECT * FROM ACSkiDomain ORDER BY SDDomainCode"

        If GGlobal.MDB.ExecuteQueryWithResultNoNbr(SQL, MDBResultset) Then
            While Not MDBResultset.EOF
                Dim domain As New GACSkiDomain
                domain.SDDomainCode = CType(MDBResultset.rdoColumns("SDDomainCode").Value, Short)
                domain.SDCompanyID = CType(MDBResultset.rdoColumns("SDCompanyID").Value, Short)
                domain.SDLabel = GBasic.GBString.ConvertFromSQL(MDBResultset.rdoColumns("SDLabel").Value)
                domain.RegionId = GBasic.GBIntNullable.SQLToVB(MDBResultset.rdoColumns("RegionId").Value)
                domain.UsageDomain = GBasic.GBIntNullable.SQLToVB(MDBResultset.rdoColumns("UsageDomain").Value)
                lst.Add(domain)
                MDBResultset.MoveNext()
            End While
            MDBResultset.Close()
        Else
            lst = New List(Of GACSkiDomain)
        End If
        Return lst
    End Function

    ''' <summary>
    ''' Scans the cache in code order and returns the first cached instance whose code matches, not
    ''' a copy.
    ''' </summary>
    Public Shared Function GetDomainByCode(domain As Short) As GACSkiDomain
        For Each d As GACSkiDomain In _allDomains
            If d.mvarSDDomainCode = domain Then
                Return d
            End If
        Next

        ' A miss records a warning-level EFindDomain error with the searched code as its detail
        ' and returns Nothing, so callers must check for Nothing.
        GGlobal.GSDControlI.Error.Init(GGlobal.MMessage, MyDomain, EError.EFindDomain, GBasic.GDeclaration.EErrorLevel.ElWarning, "GACSkiDomain", System.Reflection.MethodBase.GetCurrentMethod().Name, domain.ToString, "", 0, "")
        Return Nothing
    End Function

    ''' <summary>
    ''' On a hit, copies the cached domain into this instance and returns True. On a miss, this
    ''' instance keeps its previous values.
    ''' </summary>
    Public Function Find(ByVal domain As Short) As Boolean
        Dim dom As GACSkiDomain

        dom = GetDomainByCode(domain)
        If dom IsNot Nothing Then
            dom.CloneTo(Me)
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Same scan as GetDomainByCode but on SDCompanyID. The Short field is widened to Integer for
    ''' the comparison, so arguments outside the Short range never match.
    ''' </summary>
    Public Shared Function GetDomainByCompanyID(companyId As Integer) As GACSkiDomain
        For Each d As GACSkiDomain In _allDomains
            If d.mvarSDCompanyID = companyId Then
                Return d
            End If
        Next

        GGlobal.GSDControlI.Error.Init(GGlobal.MMessage, MyDomain, EError.EFindDomain, GBasic.GDeclaration.EErrorLevel.ElWarning, "GACSkiDomain", System.Reflection.MethodBase.GetCurrentMethod().Name, companyId.ToString, "", 0, "")
        Return Nothing
    End Function

    Public Function FindByCompanyID(companyId As Integer) As Boolean
        Dim dom As GACSkiDomain

        dom = GetDomainByCompanyID(companyId)
        If dom IsNot Nothing Then
            dom.CloneTo(Me)
            Return True
        End If
        Return False
    End Function


    ''' <summary>
    ''' Returns this domain's parents. It takes the links whose child is this code, already sorted
    ''' by parent code, and maps them to cached domains. Example: links 5→10 and 3→10 give parents 3
    ''' then 5 for domain 10. A parent code with no domain is skipped after GetDomainByCode logs its
    ''' warning.
    ''' </summary>
    Private Function GetAllDomainByChild() As GACSkiDomain()
        Dim lst As GACSkiDomainLinks()
        Dim dom As GACSkiDomain
        Dim lstDom As New List(Of GACSkiDomain)

        lst = GACSkiDomainLinks.GetAllDomainLinksByChild(SDDomainCode)
        For Each l As GACSkiDomainLinks In lst
            dom = GetDomainByCode(l.SDDomainCodeParent)
            If dom IsNot Nothing Then
                lstDom.Add(dom)
            End If
        Next
        Return lstDom.ToArray
    End Function

    ''' <summary>
    ''' Searches this domain for a ticket by left (validity) code and right (customer type) code,
    ''' then each parent in ascending code order, recursing upward. Every attempt overwrites the
    ''' ByRef outputs, so after False they hold the last failed attempt. oACSkiDomain is set only on
    ''' success, to the domain where the match was found.
    ''' </summary>
    Public Function FindTicketByLeftRightCode( _
          ByVal iSDLeftCode As Integer, _
          ByVal iSDRightCode As Integer, _
          ByRef oACSkiCustomerType As GACSkiCustomerType, _
          ByRef oACSkiValidity As GACSkiValidity, _
          ByRef oAcSkiTicket As GACSkiTicket, _
          ByRef oACSkiDomain As GACSkiDomain _
      ) As Boolean
        Dim aDom As GACSkiDomain()

        oACSkiCustomerType = New GACSkiCustomerType
        oACSkiValidity = New GACSkiValidity
        oAcSkiTicket = New GACSkiTicket

        Dim domainCode As Short = SDDomainCode
        ' AndAlso stops at the first miss, so FindTicket runs only after both the customer type
        ' and the validity were found and their SDInternalRef values are filled.
        If oACSkiCustomerType.FindByRightCode(domainCode, iSDRightCode) AndAlso _
                oACSkiValidity.FindByLeftCode(domainCode, iSDLeftCode) AndAlso _
                oAcSkiTicket.FindTicket(oACSkiCustomerType.SDInternalRef, oACSkiValidity.SDInternalRef) Then
            oACSkiDomain = Me
            Return True
        Else
            ' Recursion follows parent links upward. A cycle among the links would make this
            ' recurse without end, and ActuDomain rejects such link sets before it stores them.
            aDom = GetAllDomainByChild()
            For Each odomain As GACSkiDomain In aDom
                If odomain.FindTicketByLeftRightCode( _
                            iSDLeftCode, _
                            iSDRightCode, _
                            oACSkiCustomerType,
                            oACSkiValidity,
                            oAcSkiTicket,
                            oACSkiDomain
                        ) Then
                    Return True
                End If
            Next
            Return False
        End If
    End Function

    ''' <summary>
    ''' Fetches domains and links from the server and returns False before any transaction if either
    ''' is Nothing. Inside one transaction it then deletes chip types, links and domains, reinserts
    ''' the domains, checks the links for cycles and inserts the links. Each step uses GCommit
    ''' False, so the single EndTransaction decides the outcome.
    ''' </summary>
    Public Shared Function ActuDomain() As Boolean

        ' met à jour ACSkiDomainLinks et ACSkiDomain
        Dim domlinks As GACSkiDomainLinks()
        Dim domains As GACSkiDomain()
        ' lire tous les domaines du serveur
        domains = GGlobal.MSD370.GetAllDomains
        If domains Is Nothing Then Return False

        ' lire tous les liens du serveur
        domlinks = GGlobal.MSD370.GetAllDomainLinks
        If domlinks Is Nothing Then Return False

        GGlobal.GSDControlI.BeginTransaction()


        ' supprimer tous les chip-cards qui ne sont plus denifes 
        ' suite a la modification de la liste de chip-card (sinon erreur MacId deja existant)
        If GGlobal.MACSki.DeleteAllSupportedChipType(False) Then
            ' supprimer tous les liens
            If GGlobal.MACSki.DeleteAllDomainLinks(False) Then
                ' supprimer tous les domains
                If DeleteAllDomains(False) Then
                    ' reécrire tous les domains
                    For Each domain As GACSkiDomain In domains
                        ' Any failed insert ends the transaction with False and leaves both caches
                        ' as they were.
                        If Not domain.AddNew(False) Then
                            GGlobal.GSDControlI.EndTransaction(False)
                            Return False
                        End If
                    Next
                    ' reécrire tous les liens
                    For Each link As GACSkiDomainLinks In domlinks
                        ' The link's child is passed as the start and its parent as the target, so
                        ' this asks whether the child already reaches the parent, which would
                        ' close a cycle. Example: with links 1→2, 2→3 and 3→1, checking 1→2
                        ' searches from 2 for 1, goes 2→3, then 3→1 matches, so ActuDomain fails.
                        ' A self-link x→x also matches.
                        If CheckDomainsLink(domlinks, link.SDDomainCodeChild, link.SDDomainCodeParent, 0) Then
                            ' si une référence circulaire apparait, terminer avec erreur
                            GGlobal.GSDControlI.Error.Init(GGlobal.MMessage, MyDomain, EError.ECircularReference, GBasic.GDeclaration.EErrorLevel.ElError, "GACSkiDomain", "ActuDomain", _
                                link.SDDomainCodeChild.ToString & "-> " & link.SDDomainCodeParent.ToString, "", 0, "")
                            GGlobal.GSDControlI.EndTransaction(False)
                            Return False
                        End If
                    Next
                    ' ActuDomainLinks inserts every link and replaces the link cache itself. The
                    ' domain cache is replaced only after the commit call, with a copy of the
                    ' downloaded array.
                    If GACSkiDomainLinks.ActuDomainLinks(domlinks) Then
                        GGlobal.GSDControlI.EndTransaction(True)
                        __allDomains = New List(Of GACSkiDomain)(domains)
                        Return True
                    End If
                End If
            End If
        End If
        ' Reached when any delete or the link insert fails. The domain cache keeps its old
        ' contents.
        GGlobal.GSDControlI.EndTransaction(False)
        Return False
    End Function

    ''' <summary>
    ''' Checks, against the cached links, whether SDDomainCodeChild can be reached from
    ''' SDDomainCodeParent, either directly or through intermediate domains.
    ''' </summary>
    Public Shared Function CheckDomainsLink(ByVal SDDomainCodeParent As Short, ByVal SDDomainCodeChild As Short) As Boolean
        Return CheckDomainsLink(GACSkiDomainLinks.GetAllDomainLinks(), SDDomainCodeParent, SDDomainCodeChild, 0)
    End Function

    ''' <summary>
    ''' Follows parent-to-child links depth first. Each nested level scans all links; iLevel counts
    ''' the levels, and a path longer than the link list repeats a link, so it stops there.
    ''' </summary>
    Private Shared Function CheckDomainsLink(ByVal links As GACSkiDomainLinks(), ByVal SDDomainCodeParent As Short, ByVal SDDomainCodeChild As Short, iLevel As Integer) As Boolean
        ' With n links, any chain deeper than n must repeat a link, so the search gives up past
        ' level n and reports no path. Example: with 3 links, levels 0 to 3 run and a call at
        ' level 4 returns False at once.
        If iLevel > links.Length Then Return False
        For i As Integer = 0 To links.Length - 1
            Dim link As GACSkiDomainLinks = links(i)
            If link.SDDomainCodeParent = SDDomainCodeParent Then
                If link.SDDomainCodeChild = SDDomainCodeChild Then
                    Return True
                Else
                    ' recursive check
                    If CheckDomainsLink(links, link.SDDomainCodeChild, SDDomainCodeChild, iLevel + 1) Then
                        Return True
                    End If
                End If
            End If
        Next
        Return False
    End Function

End Class
