''' <summary>
''' The RSA keys of OCC coding, kept per region and workstation.
''' </summary>
Public Class GOccKey
    ''' <summary>
    ''' The key SD370 holds for the region, workstation and key type; Nothing when it holds none or
    ''' cannot be read.
    ''' </summary>
    Public Shared Function GetKeyValue(ByVal regionId As Integer, ByVal workstationId As Integer, ByVal keyType As OccKeyType) As String
        Dim Result As GBasic.GMDBResultSet = Nothing
        Dim Nbr As Integer
        If GGlobal.GSD370I Is Nothing OrElse Not GGlobal.GSD370I.ExecuteQueryWithResult("SELECT KeyValue FROM OccKey WHERE RegionId=@p0 AND WorkstationId=@p1 AND KeyType=@p2",
                                                                                       Result, Nbr, regionId, workstationId, CInt(keyType)) Then Return Nothing
        If Nbr > 0 Then GetKeyValue = GBasic.GBString.ConvertFromSQL(Result.rdoColumns("KeyValue")) Else GetKeyValue = Nothing
        Result.Close()
    End Function
End Class
