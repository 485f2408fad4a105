Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary

<Serializable()>
Public Class PermissionResponseView
    Public RequestStatus As ValidationView
    Public Permissions As GPermissionCollection

    Function Serialize() As Byte()
        ' Créer un flux mémoire où sérialiser l'objet
        Dim memStream As New MemoryStream()
        Dim bf As New BinaryFormatter()

        ' Sérialiser l'objet dans le flux
        bf.Serialize(memStream, Me)

        ' Convertir le flux en tableau de bytes
        Dim tab As Byte() = memStream.ToArray()
        memStream.Close()
        Return tab
    End Function


    Public Shared Function Deserialize(rawdata As Byte()) As PermissionResponseView
        If (rawdata Is Nothing) Then
            Return Nothing
        End If

        Dim obj As PermissionResponseView = Nothing
        Dim memstream As New MemoryStream(rawdata)
        Try
            Dim bf As New BinaryFormatter
            ' Désérialiser l'objet
            obj = bf.Deserialize(memstream)
        Catch ex As Exception
        Finally
            memstream.Close()
        End Try
        ' Renvoyer l'objet en le convertissant
        Return obj


    End Function
End Class
