' Typed collection of GACSkiTicket entries with no added members.
Option Strict Off
Option Explicit On
Imports GBasic
Public Class GCollectionGACSkiTicket : Inherits GGenericCollection(Of GACSkiTicket)
End Class
