Public Class GSDGlobal
    Public ReadOnly Property GGSDC() As GGSDControl
        Get
            GGSDC = GGlobal.GSDControlI
        End Get
    End Property

    Public ReadOnly Property GGSD370() As GGSD370
        Get
            GGSD370 = GGlobal.GSD370I
        End Get
    End Property

    Public ReadOnly Property GGSDHS2() As GGSDHS2
        Get
            GGSDHS2 = GGlobal.GSDHS2I
        End Get
    End Property

    Private Sub Class_Initialize_Renamed()
        If (GGlobal.GSDControlI Is Nothing) Then
            GGlobal.GSDControlI = New GGSDControl
            GGlobal.InitOk = False
        End If
        If (GGlobal.GSD370I Is Nothing) Then
            GGlobal.GSD370I = New GGSD370
            GGlobal.InitOk = False
        End If
        If (GGlobal.GSDHS2I Is Nothing) Then
            GGlobal.GSDHS2I = New GGSDHS2
            GGlobal.InitOk = False
        End If
    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub
End Class
