' Holds a chip type's numeric code and display label, plus a typed collection of them built on
' GGenericCollection.
Imports GBasic

Public Class GChipType

    Private mvarChipTypeCode As Integer
    Private mvarChipTypeLabel As String
    Public Property ChipTypeCode() As Integer
        Get
            ChipTypeCode = mvarChipTypeCode
        End Get
        Set(value As Integer)
            mvarChipTypeCode = value
        End Set
    End Property

    Public Property ChipTypeLabel() As String
        Get
            ChipTypeLabel = mvarChipTypeLabel
        End Get
        Set(value As String)
            mvarChipTypeLabel = value
        End Set
    End Property

End Class

''' <summary>
''' Adds no members; it only fixes the collection's element type to GChipType.
''' </summary>
Public Class GCollectionGChipTypes
    Inherits GGenericCollection(Of GChipType)
End Class
