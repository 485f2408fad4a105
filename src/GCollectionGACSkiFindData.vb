' Typed collection of GACSkiFindData, visible only inside this assembly, with no added members.
Option Strict Off
Option Explicit On
Imports GBasic
Friend Class GCollectionGACSkiFindData : Inherits GGenericCollection(Of GACSkiFindData)
End Class
