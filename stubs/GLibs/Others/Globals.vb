' Stand-ins for the maker's GSafe, GUI and GAccessControl.Wrapz assemblies: the library creates their
' global objects and names one view type, and uses nothing else of them.
Namespace GSafe
    Public Class GSGlobal
    End Class
End Namespace

Namespace GUI
    Public Class GUIGlobal
    End Class
End Namespace

Namespace GAccessControl.Wrapz.Views
    ''' <summary>A counter of the access control system (entries at a venue, gate, …).</summary>
    Public Class CounterView
    End Class
End Namespace
