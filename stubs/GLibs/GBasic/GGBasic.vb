' Stand-in for the maker's GBasic assembly: the process-wide GB object (paths, init, errors,
' unique keys, file copy) and the shared helpers LuhnCheck and MessageForInit.
Imports System.IO

Namespace GBasic

    ''' <summary>
    ''' Holder of the one GB object of the process.
    ''' </summary>
    Public Class GBGlobal
        Friend Shared ReadOnly TheGB As New GGBasic

        Public ReadOnly Property GB As GGBasic
            Get
                Return TheGB
            End Get
        End Property
    End Class

    Public Class GGBasic
        ''' <summary>Environment variables that name the site folders.</summary>
        Public Const GPathVariable As String = "GSD_GPATH"
        Public Const G7PathVariable As String = "GSD_G7PATH"

        Private ReadOnly MyError As New GError
        Private MyGPath As String = ""
        Private MyG7Path As String = ""
        Private LastInternalRef As Double

        Public ReadOnly Property [Error] As GError
            Get
                Return MyError
            End Get
        End Property

        Public ReadOnly Property GPath As String
            Get
                Return MyGPath
            End Get
        End Property

        Public ReadOnly Property G7Path As String
            Get
                Return MyG7Path
            End Get
        End Property

        ''' <summary>
        ''' Reads the site folders from the settings; it may run again and again. False when a
        ''' folder is not set or does not exist.
        ''' </summary>
        Public Function Init(ByVal Silent As Boolean) As Boolean
            MyGPath = TrimFolder(Environment.GetEnvironmentVariable(GPathVariable))
            MyG7Path = TrimFolder(Environment.GetEnvironmentVariable(G7PathVariable))
            If MyGPath = "" OrElse Not Directory.Exists(MyGPath) Then
                MyError.InitWithString("GPath not found (" & GPathVariable & ")", GDeclaration.EErrorLevel.ElFatal, "GGBasic", "Init", MyGPath)
                Return False
            End If
            If MyG7Path = "" OrElse Not Directory.Exists(MyG7Path) Then
                MyError.InitWithString("G7Path not found (" & G7PathVariable & ")", GDeclaration.EErrorLevel.ElFatal, "GGBasic", "Init", MyG7Path)
                Return False
            End If
            Return True
        End Function

        Private Shared Function TrimFolder(ByVal Folder As String) As String
            If Folder Is Nothing Then Return ""
            Return Folder.TrimEnd("\"c, "/"c)
        End Function

        ''' <summary>
        ''' Joins a folder and a relative path written with backslashes, and finds the file or folder
        ''' that exists ignoring letter case, as Windows would.
        ''' </summary>
        Public Function ConcatDirectoryFile(ByVal Dir As String, ByVal RelPath As String) As String
            Return LocalPath(Dir.TrimEnd("\"c, "/"c) & "\" & RelPath.TrimStart("\"c, "/"c))
        End Function

        ''' <summary>
        ''' Maps a Windows path to this machine: backslashes become slashes and each part is matched
        ''' ignoring case against what exists.
        ''' </summary>
        Public Shared Function LocalPath(ByVal WinPath As String) As String
            Dim parts() As String = WinPath.Replace("\"c, "/"c).Split("/"c)
            Dim current As String = If(parts(0) = "", "/", parts(0))
            For i As Integer = 1 To parts.Length - 1
                If parts(i) = "" Then Continue For
                Dim candidate As String = Path.Combine(current, parts(i))
                If Not File.Exists(candidate) AndAlso Not Directory.Exists(candidate) AndAlso Directory.Exists(current) Then
                    For Each entry As String In Directory.GetFileSystemEntries(current)
                        If String.Equals(Path.GetFileName(entry), parts(i), StringComparison.OrdinalIgnoreCase) Then
                            candidate = entry
                            Exit For
                        End If
                    Next
                End If
                current = candidate
            Next
            Return current
        End Function

        ''' <summary>
        ''' Copies a file, replacing the target. With FailIfExists True an existing target is kept
        ''' and the result is False.
        ''' </summary>
        Public Function CopyFile(ByVal Source As String, ByVal Destination As String, ByVal FailIfExists As Boolean) As Boolean
            Try
                Dim target As String = LocalPath(Destination)
                If FailIfExists AndAlso File.Exists(target) Then Return False
                File.Copy(LocalPath(Source), target, True)
                Return True
            Catch ex As Exception
                MyError.InitWithString(ex.Message, GDeclaration.EErrorLevel.ElError, "GGBasic", "CopyFile", Source)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Reports a failed start to the trace; the error that caused it stays in Error.
        ''' </summary>
        Public Sub ErrorInitMessage(ByVal Text As String, ByVal ClassName As String, ByVal MethodName As String)
            Diagnostics.Trace.WriteLine(ClassName & "." & MethodName & ": " & Text & " (" & MyError.Message.Message & ")")
        End Sub

        ''' <summary>
        ''' A new key on every call: whole milliseconds since 2000, moved on by one when two calls
        ''' fall within the same millisecond.
        ''' </summary>
        Public Function InternalRef() As Double
            SyncLock MyError
                Dim key As Double = Math.Floor((DateTime.UtcNow - New DateTime(2000, 1, 1)).TotalMilliseconds)
                If key <= LastInternalRef Then key = LastInternalRef + 1
                LastInternalRef = key
                Return key
            End SyncLock
        End Function

        ''' <summary>
        ''' Luhn check digit of the chip id followed by the serial number. A letter counts as its
        ''' two-digit value (A = 10 … Z = 35), so hexadecimal serial numbers have a key too.
        ''' </summary>
        Public Shared Function LuhnCheck(ByVal ChipId As String, ByVal SerialNumber As String) As Integer
            Dim digits As New System.Text.StringBuilder
            For Each c As Char In (ChipId & SerialNumber).ToUpperInvariant()
                If Char.IsDigit(c) Then
                    digits.Append(c)
                ElseIf c >= "A"c AndAlso c <= "Z"c Then
                    digits.Append(AscW(c) - AscW("A"c) + 10)
                End If
            Next
            Dim sum As Integer = 0
            Dim doubleIt As Boolean = True
            For i As Integer = digits.Length - 1 To 0 Step -1
                Dim d As Integer = AscW(digits(i)) - AscW("0"c)
                If doubleIt Then
                    d *= 2
                    If d > 9 Then d -= 9
                End If
                sum += d
                doubleIt = Not doubleIt
            Next
            Return (10 - sum Mod 10) Mod 10
        End Function

        Public Shared Function MessageForInit(ByVal Message As GDeclaration.EInitMessages) As String
            Select Case Message
                Case GDeclaration.EInitMessages.EIMDB
                    Return "Cannot open the database"
                Case Else
                    Return "Initialisation failed"
            End Select
        End Function
    End Class

End Namespace
