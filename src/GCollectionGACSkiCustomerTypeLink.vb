' Declares typed collections for customer-type links and customer types, adding no members to
' GGenericCollection.
Option Strict Off
Option Explicit On
Imports GBasic
Public Class GCollectionGACSkiCustomerTypeLink : Inherits GGenericCollection(Of GACSkiCustomerTypeLink)
End Class
Public Class GCollectionGACSkiCustomerType : Inherits GGenericCollection(Of GACSkiCustomerType)
End Class
