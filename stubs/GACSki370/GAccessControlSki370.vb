' Stand-in for the maker's Ski370 gate-system driver: the current company's SD370 database through GGSD370.
Imports GSDControl

Public Class GAccessControlSki370
    Inherits GAccessControlStandIn

    Public Sub New()
        m_AccessControlType = AccessControlTypeEnum.Ski370
    End Sub

    Public Overrides Function ConnectDB() As Boolean
        Return New GSDGlobal().GGSD370.InitSD370(New GData.GDGlobal().GD.CompanyCode.Value)
    End Function

    Public Overrides Sub DisconnectDB()
        Call New GSDGlobal().GGSD370.DisconnectSD370()
    End Sub

End Class
