' Stand-in for the maker's GBasic assembly: a small XML tree.
Imports System.Xml

Namespace GBasic

    ''' <summary>
    ''' An XML element with a name, a text value and child elements.
    ''' </summary>
    Public Class GBXMLNode
        Public Name As String = ""
        Public Value As String = ""
        Private ReadOnly Children As New List(Of GBXMLNode)

        Public Sub AddChild(ByVal Child As GBXMLNode)
            Children.Add(Child)
        End Sub

        Public Function ConvertToXMLString() As String
            Dim document As New XmlDocument
            document.AppendChild(ToElement(document))
            Return document.OuterXml
        End Function

        ''' <summary>
        ''' Replaces this node by the tree the text holds; False when the text is not XML.
        ''' </summary>
        Public Function ConvertFromXMLString(ByVal Xml As String) As Boolean
            Dim document As New XmlDocument
            Try
                document.LoadXml(Xml)
            Catch ex As XmlException
                Return False
            End Try
            Load(document.DocumentElement)
            Return True
        End Function

        Public Function Save(ByVal FileName As String) As Boolean
            Dim document As New XmlDocument
            document.AppendChild(ToElement(document))
            Try
                Dim target As String = GGBasic.LocalPath(FileName)
                IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(target))
                document.Save(target)
                Return True
            Catch ex As Exception When TypeOf ex Is IO.IOException OrElse TypeOf ex Is UnauthorizedAccessException
                Return False
            End Try
        End Function

        Private Function ToElement(ByVal Document As XmlDocument) As XmlElement
            Dim element As XmlElement = Document.CreateElement(Name)
            If Children.Count = 0 Then
                element.InnerText = Value
            Else
                For Each child As GBXMLNode In Children
                    element.AppendChild(child.ToElement(Document))
                Next
            End If
            Return element
        End Function

        Private Sub Load(ByVal Element As XmlElement)
            Name = Element.Name
            Children.Clear()
            Value = ""
            Dim hasElements As Boolean = False
            For Each child As XmlNode In Element.ChildNodes
                If TypeOf child Is XmlElement Then
                    Dim node As New GBXMLNode
                    node.Load(DirectCast(child, XmlElement))
                    Children.Add(node)
                    hasElements = True
                End If
            Next
            If Not hasElements Then Value = Element.InnerText
        End Sub
    End Class

End Namespace
