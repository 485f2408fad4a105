''' <summary>
''' Holds the company code, cash desk code and serial number of a permission.
''' </summary>
Public Class G7PermissionIdView
    Public CompanyCode As String
    Public CashDeskCode As String
    Public SerialNumber As Integer
End Class
