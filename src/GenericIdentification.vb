' Identification made of a free-form type and an identifier, with optional external id and
' subtype; equality depends only on the identifier.
Imports GBasic

Public Class GenericIdentification
    Inherits Identification
    Public Type As String
    Public Identificator As String
    Public ExternalId As String
    Public SubType As String


    Public Sub New(type As String, identificator As String)
        Me.Type = type
        Me.Identificator = identificator
    End Sub

    ''' <summary>
    ''' Keeps only the second dash-separated part. Example: "12-ABC" and "12-ABC-7" both store
    ''' "ABC", with Type "Keycard".
    ''' </summary>
    Public Sub New(identificator As String)
        Type = "Keycard"
        If identificator.Contains("-") Then
            identificator = identificator.Split("-"c)(1)
        End If
        Me.Identificator = identificator
    End Sub

    ''' <summary>
    ''' Type, ExternalId and SubType play no part; two objects with the same identifier are equal.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean
        If TypeOf obj Is GenericIdentification Then
            Return DirectCast(obj, GenericIdentification).Identificator = Identificator
        End If
        Return False
    End Function

End Class
