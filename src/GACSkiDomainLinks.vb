''' <summary>
''' Holds one parent-to-child link between domain codes, plus a cache of all rows in
''' ACSkiDomainLinks that loads on first use. The by-child and by-parent queries filter that cache
''' and return a new array sorted on the other code. After GACSkiDomain.ActuDomain clears the table,
''' it calls ActuDomainLinks, which inserts each link inside the caller's transaction and then
''' replaces the cache. GACSkiDomain uses the by-child query to climb from a domain to its parents.
''' </summary>
Public Class GACSkiDomainLinks
    Dim mvarSDDomainCodeParent As Short
    Dim mvarSDDomainCodeChild As Short

    Property SDDomainCodeParent() As Short
        Get
            SDDomainCodeParent = mvarSDDomainCodeParent
        End Get
        Set(ByVal Value As Short)
            mvarSDDomainCodeParent = Value
        End Set
    End Property

    Property SDDomainCodeChild() As Short
        Get
            SDDomainCodeChild = mvarSDDomainCodeChild
        End Get
        Set(ByVal Value As Short)
            mvarSDDomainCodeChild = Value
        End Set
    End Property

    ''' <summary>
    ''' Inserts the links in array order with GCommit False, so the caller must already have a
    ''' transaction open and must handle a failure. It stops at the first failed insert and leaves
    ''' the cache unchanged. Existing rows are not removed here.
    ''' </summary>
    Friend Shared Function ActuDomainLinks(ByVal links As GACSkiDomainLinks()) As Boolean
        ' reécrire tous les liens
        For Each link As GACSkiDomainLinks In links
            If Not link.AddNew(False) Then
                Return False
            End If
        Next
        ' Copies the array into a new list, so later changes to the caller's array do not reach
        ' the cache.
        __allDomainLinks = New List(Of GACSkiDomainLinks)(links)
        Return True
    End Function

    Private Function AddNew(ByVal GCommit As Boolean) As Boolean
        ' ********************************************************************************
        ' AddNew Method
        ' Description
        ' Store new link in database
        ' Return GBL_FALSE if error occurs.
        ' ********************************************************************************
        Return GGlobal.MACSki.AddNewDomainLinks(Me, GCommit)
    End Function

    ' liste de toutes les classes existantes
    Private Shared __allDomainLinks As List(Of GACSkiDomainLinks)
    ''' <summary>
    ''' The first access loads the table. A failed load caches an empty list, so nothing reloads
    ''' until ActuDomainLinks sets a new list.
    ''' </summary>
    Private Shared ReadOnly Property _allDomainLinks() As List(Of GACSkiDomainLinks)
        Get
            ' la première fois, lire toutes les versions existantes
            If __allDomainLinks Is Nothing Then
                __allDomainLinks = _GetAllDomainLinks()
            End If
            Return __allDomainLinks
        End Get
    End Property

    ' Appelé une fois la mise à jour des domaines terminés
    Public Shared Function GetAllDomainLinks() As GACSkiDomainLinks()
        Return _allDomainLinks.ToArray()
    End Function

    ''' <summary>
    ''' Returns the links into the given child, sorted ascending by parent code so GACSkiDomain
    ''' searches parents in that order. No match gives an empty array.
    ''' </summary>
    Public Shared Function GetAllDomainLinksByChild(ByVal SDDomainCodeChild As Short) As GACSkiDomainLinks()
        Dim lst As New List(Of GACSkiDomainLinks)
        For Each l As GACSkiDomainLinks In _allDomainLinks
            If l.SDDomainCodeChild = SDDomainCodeChild Then
                lst.Add(l)
            End If
        Next
        Dim linksT As GACSkiDomainLinks() = lst.ToArray
        Array.Sort(Of GACSkiDomainLinks)(linksT, New CompareByParent())
        Return linksT
    End Function

    ''' <summary>
    ''' Mirror of the by-child query: returns the links leaving the given parent, sorted by child
    ''' code.
    ''' </summary>
    Public Shared Function GetAllDomainLinksByParent(ByVal SDDomainCodeParent As Short) As GACSkiDomainLinks()
        Dim lst As New List(Of GACSkiDomainLinks)
        For Each l As GACSkiDomainLinks In _allDomainLinks
            If l.SDDomainCodeParent = SDDomainCodeParent Then
                lst.Add(l)
            End If
        Next
        Dim linksT As GACSkiDomainLinks() = lst.ToArray
        Array.Sort(Of GACSkiDomainLinks)(linksT, New CompareByChild())
        Return linksT
    End Function


    Public Shared Function _GetAllDomainLinks() As List(Of GACSkiDomainLinks)
        Dim SQL As String
        Dim MDBResultset As GBasic.GMDBResultSet = Nothing
        Dim lst As New List(Of GACSkiDomainLinks)

        ' Rows arrive ordered by parent, then by child, which is the order the cache keeps and
        ' GetAllDomainLinks returns.
        SQL = "SELECT * FROM ACSkiDomainLinks ORDER BY SDDomainCodeParent, SDDomainCodeChild"

        If GGlobal.MDB.ExecuteQueryWithResultNoNbr(SQL, MDBResultset) Then
            While Not MDBResultset.EOF
                Dim link As New GACSkiDomainLinks
                link.SDDomainCodeParent = CType(MDBResultset.rdoColumns("SDDomainCodeParent").Value, Short)
                link.SDDomainCodeChild = CType(MDBResultset.rdoColumns("SDDomainCodeChild").Value, Short)
                lst.Add(link)
                MDBResultset.MoveNext()
            End While
            MDBResultset.Close()
        Else
            lst = New List(Of GACSkiDomainLinks)
        End If
        Return lst
    End Function

    ''' <summary>
    ''' Orders links by child code only. Links with equal child codes have no guaranteed order,
    ''' because Array.Sort is not stable.
    ''' </summary>
    Private Class CompareByChild
        Implements IComparer(Of GACSkiDomainLinks)
        Public Function Compare(x As GACSkiDomainLinks, y As GACSkiDomainLinks) As Integer Implements IComparer(Of GSDControl.GACSkiDomainLinks).Compare
            Return x.SDDomainCodeChild.CompareTo(y.SDDomainCodeChild)
        End Function
    End Class


    ''' <summary>
    ''' Orders links by parent code only, which fixes the order in which parent domains are
    ''' searched.
    ''' </summary>
    Private Class CompareByParent
        Implements IComparer(Of GACSkiDomainLinks)
        Public Function Compare(x As GACSkiDomainLinks, y As GACSkiDomainLinks) As Integer Implements IComparer(Of GSDControl.GACSkiDomainLinks).Compare
            Return x.mvarSDDomainCodeParent.CompareTo(y.SDDomainCodeParent)
        End Function
    End Class


End Class
