''' <summary>
''' Serializable list of PermissionView objects that adds no members of its own.
''' </summary>
<Serializable()>
Public Class GPermissionCollection
    Inherits List(Of PermissionView)
End Class
