''' <summary>
''' Describes a permission tied to a data carrier, holding its ticket, customer, pricing, validity
''' and issuer data as public fields. The class is abstract and serializable. Subclasses supply the
''' access-control and permission types, the refund, reload, cancel and pay-later checks, and the
''' display and more-info property lists. Validity is decided in a fixed chain: IsValidNow checks
''' the start date, then calls the overridable IsValid, which checks cancellation and IsOutdated.
''' UpdateRTicket copies the permission's id, serial number and type onto an RTicket.
''' </summary>
<Serializable()>
Public MustInherit Class PermissionView
    Public DataCarrierId As Identification
    Public LayerNumber As Integer
    Public StatusCode As StatusCodeEnum
    Public StatusMsg As String
    Public Id As String
    Public Label As String
    Public TicketingPermId As String
    Public AccessControlPermId As String
    Public CashDeskCode As String
    Public TicketNumber As Integer
    Public TicketCode As String
    Public TicketUsage As Short
    Public TicketCompanyCode As String
    Public TicketCodes As GBasic.GTicketCodeUsageCollection
    Public PriceGroupCode As String
    Public PriceGroupCompanyCode As String
    Public IsKnownB2BCustomer As Boolean
    Public B2BCustomerCode As String
    Public B2BCustomerCompanyCode As String
    Public IsKnownB2CCustomer As Boolean
    Public B2CCustomerCode As String
    Public B2CCustomerCompanyCode As String
    Public Voucher As String
    Public TicketPrice As Double
    Public IsKnownTicketPrice As Boolean
    Public IsKnownStartValididityDate As Boolean
    Public StartValididityDate As Date
    Public EndValidityDate As Date
    Public IsValidityDateAndHour As Boolean
    Public IsDeposit As Boolean
    Public IsCanceled As Boolean
    Public IsBlocked As Boolean
    Public IsCapableLastUse As Boolean
    Public IsAlreadyUsed As Boolean
    Public LastUseDate As Date
    Public DomainLabel As String
    Public DomainNumber As Integer
    Public IssuerControlId As Integer
    Public IssuerG7CompanyCode As String
    Public IssuerCompanyLabel As String
    Public InfoDetail As String
    Public IsDeleteable As Boolean

    Public MustOverride ReadOnly Property AccessControlType As GAccessControl.AccessControlTypeEnum
    Public MustOverride Function IsRefundable() As Boolean
    Public MustOverride Function IsReloadable() As Boolean
    Public MustOverride Function IsCancelable() As Boolean
    Public MustOverride Function IsPaylaterAble() As Boolean
    Public MustOverride Function FindReloadTickets(CompanyCode As String, CashDeskModelCode As String, Ticket As GData.GTicket, PriceGroup As GData.GPriceGroup, B2BCustomer As GData.GContractCustomer) As GBasic.GItemList
    Public MustOverride Function FindPaylaterData(Ticket As GData.GTicket, PriceGroup As GData.GPriceGroup) As PaylaterView
    Public MustOverride ReadOnly Property TicketPermissionType As GData.GDeclaration.ETicketPermissionType
    Public MustOverride Function GetDisplayProperties() As DisplayProperty()
    Public MustOverride Function GetMoreInfoProperties() As MoreInfoProperty()

    ''' <summary>
    ''' Both constructors store their argument in DataCarrierId, which is declared as
    ''' Identification; all other fields keep their type defaults.
    ''' </summary>
    Public Sub New(dataCarrierId As DataCarrierIdView)
        Me.DataCarrierId = dataCarrierId
    End Sub

    Public Sub New(keycard As GenericIdentification)
        DataCarrierId = keycard
    End Sub

    ''' <summary>
    ''' Returns 0 unless a subclass overrides it.
    ''' </summary>
    Public Overridable ReadOnly Property RemainingCredit As Integer
        Get
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' True only when last use is supported, the permission was used, and GBDate.StartOfDay gives
    ''' the same value for LastUseDate and currentDateHour.
    ''' </summary>
    Public Function IsUsedThisDay(currentDateHour As Date) As Boolean
        Return IsCapableLastUse AndAlso IsAlreadyUsed AndAlso GBasic.GBDate.StartOfDay(LastUseDate) = GBasic.GBDate.StartOfDay(currentDateHour)
    End Function

    ''' <summary>
    ''' When validity is day-only, the end date is extended by 23:59:59, so an end date at midnight
    ''' stays valid through 23:59:59 of that day; the comparison is strict, so a dateHour equal to
    ''' the end is not outdated.
    ''' </summary>
    Protected Function IsOutdated(dateHour As Date) As Boolean
        Dim endDate As Date = EndValidityDate
        If Not IsValidityDateAndHour Then
            endDate = endDate.AddHours(23).AddMinutes(59).AddSeconds(59)
        End If
        Return endDate < dateHour
    End Function

    ''' <summary>
    ''' Overridable, so IsValidNow picks up any extra rule a subclass adds here.
    ''' </summary>
    Public Overridable Function IsValid(dateHour As Date) As Boolean
        Return Not IsCanceled AndAlso Not IsOutdated(dateHour)
    End Function

    ''' <summary>
    ''' The start date counts only when IsKnownStartValididityDate is set, and a start equal to
    ''' dateHour is allowed because the test is strictly greater than.
    ''' </summary>
    Public Function IsValidNow(dateHour As Date) As Boolean
        Dim result As Boolean
        If IsKnownStartValididityDate AndAlso StartValididityDate > dateHour Then
            result = False
        Else
            result = IsValid(dateHour)
        End If
        Return result
    End Function

    Public Sub UpdateRTicket(RTicket As GDevice.GRTicketCode)
        RTicket.PermissionUPID = Id
        RTicket.PermissionSerialNumber = AccessControlPermId
        RTicket.PermissionType = TicketPermissionType
    End Sub

    Public Structure DisplayProperty
        Public Name As String
        Public Value As String

        Public Sub New(name As String, value As String)
            Me.Name = name
            Me.Value = value
        End Sub
    End Structure

    ''' <summary>
    ''' Unlike DisplayProperty, this structure carries the Serializable attribute.
    ''' </summary>
    <Serializable()>
    Public Structure MoreInfoProperty
        Public Code As String
        Public CompanyCode As String
        Public Value As String

        Public Sub New(code As String, companyCode As String, value As String)
            Me.Code = code
            Me.CompanyCode = companyCode
            Me.Value = value
        End Sub
    End Structure

    ''' <summary>
    ''' Values are explicit, so reordering the members keeps their numbers.
    ''' </summary>
    Public Enum StatusCodeEnum As Integer
        OK = 0
        CannotDecodeLayer = 1
        InvalidVariableData = 2
    End Enum
End Class
