' Typed collection of GACSkiValidity entries with no added members.
Option Strict Off
Option Explicit On
Imports GBasic
Public Class GCollectionGACSkiValidity : Inherits GGenericCollection(Of GACSkiValidity)
End Class
