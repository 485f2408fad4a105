' Looks up the Entry10 row that matches a customer type's SDRightCode and a validity's SDLeftCode
' with during=1, and copies its encode numbers into this object. FindDatas returns True only when
' exactly one row matches. When no row or several rows match it returns False and leaves every
' field as it was.
Option Strict Off
Option Explicit On
Imports GBasic
Public Class GEntry10
    Public readRightNumber As Integer
    Public readLeftNumber As Integer
    Public encodeRightNumber As Integer
    Public encodeLeftNumber As Integer
    Public During As Byte
    Public Function FindDatas(ByRef ACSkiCustomerType As GACSkiCustomerType, ByRef ACSkiValidity As GACSkiValidity) As Boolean
        Dim QYString As String
        Dim RS As GMDBResultSet = Nothing
        Dim r As Boolean
        Dim Nbr As Integer
        QYString = "select * from Entry10"
        QYString = QYString & " where readRightNumber=" & ACSkiCustomerType.SDRightCode
        QYString = QYString & " and readLeftNumber=" & ACSkiValidity.SDLeftCode
        QYString = QYString & " and during=1"
        r = GGlobal.MDB.ExecuteQueryWithResult(QYString, RS, Nbr)
        ' A query that succeeds with more than one match is treated as not found.
        If r And Nbr = 1 Then
            RS.MoveFirst()
            Me.readRightNumber = ACSkiCustomerType.SDRightCode
            Me.readLeftNumber = ACSkiValidity.SDLeftCode
            Me.encodeRightNumber = CInt(RS.rdoColumns("encodeRightNumber").Value)
            Me.encodeLeftNumber = CInt(RS.rdoColumns("encodeLeftNumber").Value)
            Me.During = CByte(RS.rdoColumns("During").Value)
        Else
            r = False
        End If
        ' The result set is closed whether or not the lookup matched.
        If Not RS Is Nothing Then RS.Close()
        FindDatas = r
    End Function
End Class
