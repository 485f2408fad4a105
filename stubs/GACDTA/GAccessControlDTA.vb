' Stand-in for the maker's DTA gate-system driver: no online server and no database behind it.
Public Class GAccessControlDTA
    Inherits GAccessControlStandIn

    Public Sub New()
        m_AccessControlType = AccessControlTypeEnum.DTA
    End Sub

End Class
