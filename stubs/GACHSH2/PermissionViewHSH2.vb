' Stand-in for the maker's HSH2 driver: a permission of a card as the HS2 server answers it.
Imports GSDControl
Imports GData.GDeclaration

<Serializable>
Public Class PermissionViewHSH2
    Inherits PermissionView

    Private ReadOnly PermissionType As ETicketPermissionType

    ''' <summary>
    ''' The permission's UPID, its G7 ticket ("SKI1": code SKI, usage 1), end of validity, block and
    ''' usage; its type is the credit it carries (days, time or points).
    ''' </summary>
    Public Sub New(dataCarrierId As DataCarrierIdView, companyCode As String, permission As GHandShake.GPermission)
        MyBase.New(dataCarrierId)
        Dim ticket As New GBasic.GTicketCodeUsage(companyCode, permission.GetG7TicketCode())
        Id = permission.UPId
        TicketCompanyCode = companyCode
        TicketCode = ticket.Code
        TicketUsage = ticket.Usage
        EndValidityDate = permission.EndValidity.Value
        IsBlocked = permission.Blocked
        IsCapableLastUse = permission.bKnownTicketUsage
        IsAlreadyUsed = permission.PermissionUsed
        LastUseDate = permission.LastDate.Value
        If permission.Days.Purchased > 0 Then
            PermissionType = ETicketPermissionType.Duration_of_granted_tickets
        ElseIf permission.Time.Purchased > 0 Then
            PermissionType = ETicketPermissionType.Time_of_granted_tickets
        ElseIf permission.Points.Purchased > 0 Then
            PermissionType = ETicketPermissionType.Points_of_granted_tickets
        End If
    End Sub

    Public Overrides ReadOnly Property AccessControlType As GSDControl.GAccessControl.AccessControlTypeEnum
        Get
            Return GSDControl.GAccessControl.AccessControlTypeEnum.HSH2
        End Get
    End Property

    Public Overrides ReadOnly Property TicketPermissionType As ETicketPermissionType
        Get
            Return PermissionType
        End Get
    End Property

    Public Overrides Function IsRefundable() As Boolean
        Throw New NotSupportedException()
    End Function

    Public Overrides Function IsReloadable() As Boolean
        Throw New NotSupportedException()
    End Function

    Public Overrides Function IsCancelable() As Boolean
        Throw New NotSupportedException()
    End Function

    Public Overrides Function IsPaylaterAble() As Boolean
        Throw New NotSupportedException()
    End Function

    Public Overrides Function FindReloadTickets(CompanyCode As String, CashDeskModelCode As String, Ticket As GData.GTicket, PriceGroup As GData.GPriceGroup, B2BCustomer As GData.GContractCustomer) As GBasic.GItemList
        Throw New NotSupportedException()
    End Function

    Public Overrides Function FindPaylaterData(Ticket As GData.GTicket, PriceGroup As GData.GPriceGroup) As PaylaterView
        Throw New NotSupportedException()
    End Function

    Public Overrides Function GetDisplayProperties() As DisplayProperty()
        Throw New NotSupportedException()
    End Function

    Public Overrides Function GetMoreInfoProperties() As MoreInfoProperty()
        Throw New NotSupportedException()
    End Function

End Class
