''' <summary>
''' Plain record of a depot flag and a duration with its ELawControl type, plus a collection of
''' them.
''' </summary>
Public Class GProductView
    Public IsDepotAllowed As Boolean
    Public Duration As Integer
    Public DurationType As GDeclaration.ELawControl
End Class

Public Class GCollectionGProductView
    Inherits GBasic.GGenericCollection(Of GProductView)
End Class
