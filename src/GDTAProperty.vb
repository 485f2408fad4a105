' Describes one key/value property with a value type and a category, plus a typed collection of
' such properties.
Imports GBasic

Public Class GDTAProperty
    Public Key As String
    ''' <summary>
    ''' The value is kept as text for every TypeEnum member.
    ''' </summary>
    Public Value As String
    Public Type As TypeEnum
    Public Category As CategoryEnum

    Public Enum CategoryEnum
        Any = 0
        Permission = 1
    End Enum

    Public Enum TypeEnum
        [String] = 0
        PosInt = 1
        PosDecimal = 2
        [Boolean] = 3
    End Enum

    Public Sub New()

    End Sub

    Public Sub New(Key As String, Value As String, Type As TypeEnum, Category As CategoryEnum)
        Me.Key = Key
        Me.Value = Value
        Me.Type = Type
        Me.Category = Category
    End Sub

    ''' <summary>
    ''' The two-argument form defaults to TypeEnum.String in CategoryEnum.Any.
    ''' </summary>
    Public Sub New(Key As String, Value As String)
        Me.Key = Key
        Me.Value = Value
        Me.Type = TypeEnum.String
        Me.Category = CategoryEnum.Any
    End Sub

End Class

Public Class GCollectionDTAProperty
    Inherits GGenericCollection(Of GDTAProperty)
End Class
