''' <summary>
''' Pairs a new customer-type link with a new validity link.
''' </summary>
Friend Class GACSkiFindData
    Public ACSkiCustomerTypeLink As New GACSkiCustomerTypeLink
    Public ACSkiValidityLink As New GACSkiValidityLink


End Class
