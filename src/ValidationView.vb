' Success flag with optional error code and message; no constructor sets ErrorCode, which must be
' assigned directly.
Imports GBasic

<Serializable>
Public Class ValidationView
    Public Value As Boolean
    Public ErrorCode As String
    Public ErrorMessage As String


    Public Sub New()

    End Sub

    Public Sub New(ByVal value As Boolean)
        Me.Value = value
    End Sub

    Public Sub New(ByVal value As Boolean, ByVal errorMessage As String)
        Me.Value = value
        Me.ErrorMessage = errorMessage
    End Sub

End Class
