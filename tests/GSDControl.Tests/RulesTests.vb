Imports Xunit

''' <summary>
''' Rules that need no database: reloadable law controls and the permission response wire form.
''' </summary>
Public Class RulesTests

    ''' <summary>
    ''' The two masks differ only in the bit of value 1, and setting it makes 52 no longer
    ''' reloadable.
    ''' </summary>
    <Theory>
    <InlineData(52, True)>
    <InlineData(53, False)>
    Public Sub LawControlReloadable(mask As Integer, expected As Boolean)
        Assert.Equal(expected, New GGSDControl().IsLawControlReloadable(mask))
    End Sub

    ''' <summary>
    ''' A round trip through Serialize and Deserialize keeps the status value, message, error code
    ''' and empty permission list. Deserialize returns Nothing both for Nothing and for bytes that
    ''' do not form a response.
    ''' </summary>
    <Fact>
    Public Sub PermissionResponseSurvivesSerialization()
        Dim response As New PermissionResponseView With {
            .RequestStatus = New ValidationView(False, "refused") With {.ErrorCode = "7"},
            .Permissions = New GPermissionCollection}
        Dim copy As PermissionResponseView = PermissionResponseView.Deserialize(response.Serialize())
        Assert.False(copy.RequestStatus.Value)
        Assert.Equal("refused", copy.RequestStatus.ErrorMessage)
        Assert.Equal("7", copy.RequestStatus.ErrorCode)
        Assert.Empty(copy.Permissions)
        Assert.Null(PermissionResponseView.Deserialize(Nothing))
        Assert.Null(PermissionResponseView.Deserialize(New Byte() {1, 2, 3}))
    End Sub

End Class
