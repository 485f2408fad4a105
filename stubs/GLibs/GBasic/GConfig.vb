' Stand-in for the maker's GBasic assembly: INI settings, the ODBC data sources (kept in an INI file
' under GPath instead of the registry) and the Hexa cipher of stored passwords.
Imports System.IO
Imports System.Text

Namespace GBasic

    ''' <summary>
    ''' An INI file: [Section] then Key=Value lines.
    ''' </summary>
    Public Class GConfig
        Private FileName As String = ""

        Public Function Init(ByVal FileName As String) As Boolean
            Me.FileName = GGBasic.LocalPath(FileName)
            Return File.Exists(Me.FileName)
        End Function

        ''' <summary>
        ''' Value gets the setting, or Default when the key is missing; the result tells whether
        ''' the key was there.
        ''' </summary>
        Public Function ReadString(ByVal Section As String, ByVal Key As String, ByVal [Default] As String, ByRef Value As String) As Boolean
            Dim found As String = Find(Section, Key)
            Value = If(found, [Default])
            Return found IsNot Nothing
        End Function

        Public Function ReadLong(ByVal Section As String, ByVal Key As String, ByVal [Default] As Integer, ByRef Value As Integer) As Boolean
            Dim found As String = Find(Section, Key)
            Dim number As Integer
            If found IsNot Nothing AndAlso Integer.TryParse(found.Trim(), number) Then
                Value = number
                Return True
            End If
            Value = [Default]
            Return False
        End Function

        Public Function ReadBoolean(ByVal Section As String, ByVal Key As String, ByVal [Default] As Boolean, ByRef Value As Boolean) As Boolean
            Dim found As String = Find(Section, Key)
            If found Is Nothing Then
                Value = [Default]
                Return False
            End If
            Select Case found.Trim().ToLowerInvariant()
                Case "1", "-1", "true", "yes"
                    Value = True
                Case Else
                    Value = False
            End Select
            Return True
        End Function

        Public Function WriteBoolean(ByVal Section As String, ByVal Key As String, ByVal Value As Boolean) As Boolean
            Return WriteString(Section, Key, If(Value, "1", "0"))
        End Function

        ''' <summary>
        ''' Sets a key, adding its section or the file when they are missing.
        ''' </summary>
        Public Function WriteString(ByVal Section As String, ByVal Key As String, ByVal Value As String) As Boolean
            Dim lines As New List(Of String)
            If File.Exists(FileName) Then lines.AddRange(File.ReadAllLines(FileName))
            Dim sectionStart As Integer = lines.FindIndex(Function(l) IsSection(l, Section))
            If sectionStart < 0 Then
                lines.Add("[" & Section & "]")
                lines.Add(Key & "=" & Value)
            Else
                Dim i As Integer = sectionStart + 1
                Dim insertAt As Integer = i
                While i < lines.Count AndAlso Not lines(i).TrimStart().StartsWith("[")
                    If KeyOf(lines(i)) = Key.ToLowerInvariant() Then
                        lines(i) = Key & "=" & Value
                        File.WriteAllLines(FileName, lines)
                        Return True
                    End If
                    If lines(i).Trim() <> "" Then insertAt = i + 1
                    i += 1
                End While
                lines.Insert(insertAt, Key & "=" & Value)
            End If
            Try
                File.WriteAllLines(FileName, lines)
                Return True
            Catch ex As IOException
                Return False
            End Try
        End Function

        Private Function Find(ByVal Section As String, ByVal Key As String) As String
            If Not File.Exists(FileName) Then Return Nothing
            Dim inSection As Boolean = False
            For Each line As String In File.ReadAllLines(FileName)
                If line.TrimStart().StartsWith("[") Then
                    inSection = IsSection(line, Section)
                ElseIf inSection AndAlso KeyOf(line) = Key.ToLowerInvariant() Then
                    Return line.Substring(line.IndexOf("="c) + 1).Trim()
                End If
            Next
            Return Nothing
        End Function

        Private Shared Function IsSection(ByVal Line As String, ByVal Section As String) As Boolean
            Return String.Equals(Line.Trim(), "[" & Section & "]", StringComparison.OrdinalIgnoreCase)
        End Function

        Private Shared Function KeyOf(ByVal Line As String) As String
            Dim pos As Integer = Line.IndexOf("="c)
            If pos < 0 OrElse Line.TrimStart().StartsWith(";") Then Return Nothing
            Return Line.Substring(0, pos).Trim().ToLowerInvariant()
        End Function
    End Class

    ''' <summary>
    ''' An ODBC data source. Entries live in DSN.ini under GPath: an Access source names its
    ''' database file; a SQL Server source names server and database, whose stand-in is the SQLite
    ''' file &lt;server&gt;_&lt;database&gt;.db in the folder the setting GSD_SD370PATH names.
    ''' </summary>
    Public Class GDsn
        Public Const SD370PathVariable As String = "GSD_SD370PATH"

        Private Name As String = ""
        Private Driver As GDeclaration.EDBDriverType
        Private Server As String = ""
        Private Database As String = ""

        Private Shared Function Registry() As GConfig
            Dim ini As New GConfig
            ini.Init(GBGlobal.TheGB.ConcatDirectoryFile(GBGlobal.TheGB.GPath, "DSN.ini"))
            Return ini
        End Function

        ''' <summary>
        ''' Loads the source; DriverType gets its driver. False when it is not registered.
        ''' </summary>
        Public Function Find(ByVal DsnName As String, ByRef DriverType As GDeclaration.EDBDriverType) As Boolean
            Dim ini As GConfig = Registry()
            Dim driverName As String = ""
            If Not ini.ReadString(DsnName, "Driver", "", driverName) Then Return False
            Name = DsnName
            Driver = If(driverName = "SQLServer", GDeclaration.EDBDriverType.EDBSQLServer, GDeclaration.EDBDriverType.EDBAccess)
            ini.ReadString(DsnName, "Server", "", Server)
            ini.ReadString(DsnName, "Database", "", Database)
            DriverType = Driver
            Return True
        End Function

        Public Sub InitAccess(ByVal DsnName As String, ByVal DatabaseFile As String)
            Name = DsnName
            Driver = GDeclaration.EDBDriverType.EDBAccess
            Server = ""
            Database = DatabaseFile
        End Sub

        Public Sub InitSQLServer(ByVal DsnName As String, ByVal Server As String, ByVal Database As String)
            Name = DsnName
            Driver = GDeclaration.EDBDriverType.EDBSQLServer
            Me.Server = Server
            Me.Database = Database
        End Sub

        ''' <summary>Registers a new source; False when the name is taken.</summary>
        Public Function AddNew() As Boolean
            Dim existing As GDeclaration.EDBDriverType
            If New GDsn().Find(Name, existing) Then Return False
            Return Save(False)
        End Function

        ''' <summary>Registers the source, replacing an entry of the same name.</summary>
        Public Function Save(ByVal Interactive As Boolean) As Boolean
            Dim ini As GConfig = Registry()
            Return ini.WriteString(Name, "Driver", If(Driver = GDeclaration.EDBDriverType.EDBSQLServer, "SQLServer", "Access")) _
                AndAlso ini.WriteString(Name, "Server", Server) _
                AndAlso ini.WriteString(Name, "Database", Database)
        End Function

        ''' <summary>The database file behind the source.</summary>
        Friend ReadOnly Property DatabaseFile As String
            Get
                If Driver = GDeclaration.EDBDriverType.EDBSQLServer Then
                    Return GGBasic.LocalPath(Path.Combine(Environment.GetEnvironmentVariable(SD370PathVariable), Server & "_" & Database & ".db"))
                End If
                Return GGBasic.LocalPath(Database)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Reversible cipher of short secrets. Hexa: each UTF-8 byte is mixed with a running key and
    ''' written as two hexadecimal digits.
    ''' </summary>
    Public Class GCryptor
        Public Enum ECryptorCodingType
            Hexa = 1
        End Enum

        Private Const Seed As Integer = 113

        Public Sub New(ByVal CodingType As ECryptorCodingType)
        End Sub

        Public Function Encrypt(ByVal Plain As String) As String
            Dim text As New StringBuilder
            Dim key As Integer = Seed
            For Each b As Byte In Encoding.UTF8.GetBytes(Plain)
                Dim c As Integer = b Xor key
                text.Append(c.ToString("X2"))
                key = (key * 31 + c) And &HFF
            Next
            Return text.ToString()
        End Function

        Public Function Decrypt(ByVal Hexa As String) As String
            Dim bytes(Hexa.Length \ 2 - 1) As Byte
            Dim key As Integer = Seed
            For i As Integer = 0 To bytes.Length - 1
                Dim c As Integer = Convert.ToInt32(Hexa.Substring(i * 2, 2), 16)
                bytes(i) = CByte(c Xor key)
                key = (key * 31 + c) And &HFF
            Next
            Return Encoding.UTF8.GetString(bytes)
        End Function
    End Class

End Namespace
