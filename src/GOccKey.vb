''' <summary>
''' The RSA keys of OCC coding, kept per region and workstation.
''' </summary>
Public Class GOccKey
    Public Shared Function GetKeyValue(ByVal regionId As Integer, ByVal workstationId As Integer, ByVal keyType As OccKeyType) As String
        Throw New NotImplementedException()
    End Function
End Class
