' Stand-in for the maker's GBasic assembly: the error object and the message catalogue.
Imports System.IO
Imports Mono.Data.Sqlite

Namespace GBasic

    ''' <summary>
    ''' The text of an error and where it came from.
    ''' </summary>
    Public Class GErrorMessage
        Public Domain As Integer
        Public Number As Integer
        Public Message As String = ""
    End Class

    ''' <summary>
    ''' The last error: its message, level, class, method and extra information.
    ''' </summary>
    Public Class GError
        Private MyMessage As New GErrorMessage
        Public Level As GDeclaration.EErrorLevel
        Public [Class] As String = ""
        Public Method As String = ""
        Public Info As String = ""
        Public System As String = ""
        Public ErrNumber As Integer

        Public ReadOnly Property Message As GErrorMessage
            Get
                Return MyMessage
            End Get
        End Property

        ''' <summary>
        ''' Takes the text of message Number of Domain from the catalogue.
        ''' </summary>
        Public Sub Init(ByVal Messages As GMMessage, ByVal Domain As Integer, ByVal Number As Integer, ByVal Level As GDeclaration.EErrorLevel,
                        ByVal ClassName As String, ByVal MethodName As String, Optional ByVal Info As String = "", Optional ByVal System As String = "",
                        Optional ByVal ErrNumber As Integer = 0, Optional ByVal Unused As String = "")
            Dim text As String = ""
            If Messages IsNot Nothing Then text = Messages.FindMessage(Domain, Number)
            Fill(text, Level, ClassName, MethodName, Info, System, ErrNumber)
            MyMessage.Domain = Domain
            MyMessage.Number = Number
        End Sub

        Public Sub InitWithString(ByVal Text As String, ByVal Level As GDeclaration.EErrorLevel, ByVal ClassName As String, ByVal MethodName As String,
                                  Optional ByVal Info As String = "", Optional ByVal System As String = "",
                                  Optional ByVal ErrNumber As Integer = 0, Optional ByVal Unused As String = "")
            Fill(Text, Level, ClassName, MethodName, Info, System, ErrNumber)
        End Sub

        Private Sub Fill(ByVal Text As String, ByVal Level As GDeclaration.EErrorLevel, ByVal ClassName As String, ByVal MethodName As String,
                         ByVal Info As String, ByVal System As String, ByVal ErrNumber As Integer)
            MyMessage = New GErrorMessage With {.Message = If(Text, "")}
            Me.Level = Level
            Me.Class = ClassName
            Me.Method = MethodName
            Me.Info = Info
            Me.System = System
            Me.ErrNumber = ErrNumber
        End Sub
    End Class

    ''' <summary>
    ''' Message catalogue: the table Messages(Domain, Number, Text) of a database file.
    ''' </summary>
    Public Class GMMessage
        Private ReadOnly Texts As New Dictionary(Of String, String)

        ''' <summary>
        ''' Loads every message of the database file; False when it cannot be read.
        ''' </summary>
        Public Function Init(ByVal FileName As String) As Boolean
            Dim fullName As String = GGBasic.LocalPath(FileName)
            If Not File.Exists(fullName) Then Return False
            Try
                Using connection As New SqliteConnection("Data Source=" & fullName & ";Version=3")
                    connection.Open()
                    Using command As SqliteCommand = connection.CreateCommand()
                        command.CommandText = "SELECT Domain, Number, Text FROM Messages"
                        Using reader As SqliteDataReader = command.ExecuteReader()
                            Texts.Clear()
                            While reader.Read()
                                Texts(reader.GetInt32(0) & "-" & reader.GetInt32(1)) = reader.GetString(2)
                            End While
                        End Using
                    End Using
                End Using
                Return True
            Catch ex As SqliteException
                Return False
            End Try
        End Function

        ''' <summary>
        ''' The text of a message, or "domain-number" when the catalogue lacks it.
        ''' </summary>
        Public Function FindMessage(ByVal Domain As Integer, ByVal Number As Integer) As String
            Dim text As String = Nothing
            If Texts.TryGetValue(Domain & "-" & Number, text) Then Return text
            Return Domain & "-" & Number
        End Function
    End Class

End Namespace
