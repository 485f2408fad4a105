' Groups the Ski370 domain, customer type, validity and ticket records found for one control
' lookup, and derives two ids from them.
Imports GData

Public Class GFindControlDataSki370Answer

    ''' <summary>
    ''' Every record field starts as a new empty object, so the properties below can be read before
    ''' anything is filled in.
    ''' </summary>
    Public ACSkiDomainEmit As GACSkiDomain = New GACSkiDomain()
    Public ACSkiDomainTicket As GACSkiDomain = New GACSkiDomain()
    Public ACSkiCustomerType As GACSkiCustomerType = New GACSkiCustomerType()
    Public ACSkiValidity As GACSkiValidity = New GACSkiValidity()
    Public ACSkiTicket As GACSkiTicket = New GACSkiTicket()

    Public ReadOnly Property ApplicationId() As Integer
        Get
            Return ACSkiValidity.ApplicationId
        End Get
    End Property

    Public ReadOnly Property EmitCompanyId() As Integer
        Get
            ' For an IsOcc validity, the configured RegionId replaces the issuing domain's
            ' SDCompanyID.
            If ACSkiValidity.IsOcc Then
                Return GGlobal.GSDControlI.CommonConfig.RegionId
            Else
                Return ACSkiDomainEmit.SDCompanyID
            End If
        End Get
    End Property

End Class
