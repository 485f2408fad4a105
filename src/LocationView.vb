' Plain record of a location's id, name, description and type, with a typed collection.
Imports GBasic

Public Class LocationView
    Public Id As String
    Public Name As String
    Public Description As String
    Public Type As String
End Class

Public Class GCollectionLocationView
    Inherits GGenericCollection(Of LocationView)
End Class
