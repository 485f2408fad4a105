' Loads and saves the settings held in the Config table, mapping each column to a public field.
' The SQL password is kept only in encrypted hex form. SqlPassword encrypts on set and decrypts on
' get, and a fixed default string is returned when nothing is stored. Find reads the first
' returned row into the fields. Update writes every field back inside a transaction. The season
' unique number comes either from the stored OccSeasonUnique or from the start year in GD's
' config, depending on OccSeasonAuto.
Option Strict Off
Option Explicit On
Imports GBasic

Public Class GCConfig

    'Internal as long as mySql is not yet supported by SD190
    Friend Shared SD370_Login As String = "sa"
    ''' <summary>
    ''' Empty means nothing is stored, and the SqlPassword getter then returns the default string
    ''' instead of decrypting.
    ''' </summary>
    Private _cryptedSqlPassword As String = String.Empty    'Password for sa SQLServer user, stored crypted


    Public ReadOnly Property SqlLogin() As String
        Get
            Return SD370_Login
        End Get
    End Property
    Public Property SqlPassword() As String
        Get
            ' Round trip: setting the default string stores empty, and an empty store reads back
            ' as the default, so that string is never encrypted.
            If String.IsNullOrEmpty(_cryptedSqlPassword) Then
                Return "<default-sql-password>"
            Else
                With New GCryptor(GCryptor.ECryptorCodingType.Hexa)
                    Return .Decrypt(_cryptedSqlPassword)
                End With
            End If
        End Get
        Set(ByVal Value As String)
            If Value.Equals("<default-sql-password>") Then
                _cryptedSqlPassword = String.Empty
                Return
            End If

            With New GCryptor(GCryptor.ECryptorCodingType.Hexa)
                _cryptedSqlPassword = .Encrypt(Value)
            End With
        End Set
    End Property


    ''' <summary> Season unique number, computed from the season starting year (starting year - 2011, modulo 20) </summary>
    Public OccSeasonUnique As Integer

    Public OccSeasonAuto As Boolean 'True: season unique number is computed automatically

    ''' <summary> Get current season unique number considering OccSeasonAuto value to know if current season is computed (OccSeasonAuto = True) or entered manually (OccSeasonAuto = False) </summary>
    Public Function GetSeasonUniqueNumber() As Integer
        ' With OccSeasonAuto False the value set manually or loaded by Find is returned unchanged.
        If OccSeasonAuto Then
            Return (GetDefaultSeasonUniqueNumber())
        Else
            Return (OccSeasonUnique)
        End If
    End Function

    ''' <summary> Get season unique number according to GD.GDConfig.StartDate </summary>
    Public Shared Function GetDefaultSeasonUniqueNumber() As Integer
        With UpgradeSupport.GDataGDGlobal_definst
            ' Example: a start year of 2035 gives 24, and 24 Mod 20 = 4; 2011 gives 0, and any
            ' earlier year is clamped to 0 on the next line.
            Dim seasonUnique As Integer = .GD.GDConfig.StartDate.Value.Year - 2011
            If seasonUnique < 0 Then seasonUnique = 0
            Return seasonUnique Mod 20
        End With
    End Function

    Public UseBarCode As Boolean
    Public SD370ApplicationId As Short
    Public ReadOnlyModeForCoder As Boolean
    Public RegionId As Integer
    Public BlockingDAZ As Integer
    Public SecureMode As GDeclaration.SecureModeEnum
    Public HandshakeFlags As GDeclaration.HandshakeFlagEnum
    Public Shared OpenBitmapsV3 As Boolean = False 'updated in GSDView.ApplicationStart()
    Public Shared QRCodePF4 As Boolean = False ' Kilometrage ?

    Public Function Update() As Boolean
        Dim queryString As String
        ' The statement has no WHERE clause, so every row of Config receives these values.
        ' Booleans are formatted by VBtoSQL for the current database type.
        queryString = "UPDATE Config SET UseBarCode=" & GBBoolean.VBtoSQL(UseBarCode, GGlobal.MDB.BaseType)
        queryString &= ", SD370ApplicationId=" & CStr(SD370ApplicationId)
        queryString &= ", ReadOnlyCoder=" & GBBoolean.VBtoSQL(ReadOnlyModeForCoder, GGlobal.MDB.BaseType)
        queryString &= ", RegionId=" & RegionId
        queryString &= ", OccSeasonUnique=" & OccSeasonUnique
        queryString &= ", OccSeasonAuto=" & GBBoolean.VBtoSQL(OccSeasonAuto, GGlobal.MDB.BaseType)
        ' The encrypted form is written, matching what Find reads back into _cryptedSqlPassword.
        queryString &= ", SqlPassword=" & GBString.VBtoSQL(_cryptedSqlPassword)
        queryString &= ", BlockingDAZ=" & BlockingDAZ
        queryString &= ", SecureMode=" & CInt(SecureMode)
        queryString &= ", HandshakeFlags=" & CInt(HandshakeFlags)
        ' EndTransaction always runs and receives the combined result, False if either
        ' BeginTransaction or the query failed.
        Update = GGlobal.MDB.BeginTransaction()
        If Update Then Update = GGlobal.MDB.ExecuteQuery(queryString)
        GGlobal.MDB.EndTransaction(Update)
    End Function
    Public Function Find() As Boolean
        Dim QYString As String
        Dim RS As GMDBResultSet = Nothing
        QYString = "SELECT * FROM Config"
        If Not GGlobal.MDB.ExecuteQueryWithResultNoNbr(QYString, RS) Then
            Find = False
        ElseIf RS.EOF Then
            GGlobal.GSDControlI.Error.InitWithString(
                "Table Config not found in GSDControl", GBasic.GDeclaration.EErrorLevel.ElFatal, Me.GetType().Name,
                System.Reflection.MethodBase.GetCurrentMethod().Name)
            Find = False
        Else
            Me.UseBarCode = CBool(RS.rdoColumns("UseBarCode").Value)
            Me.SD370ApplicationId = CShort(RS.rdoColumns("SD370ApplicationId").Value)
            Me.ReadOnlyModeForCoder = CBool(RS.rdoColumns("ReadOnlyCoder").Value)
            Me.RegionId = CInt(RS.rdoColumns("RegionId").Value)
            Me.OccSeasonUnique = CInt(RS.rdoColumns("OccSeasonUnique").Value)
            Me.OccSeasonAuto = CBool(RS.rdoColumns("OccSeasonAuto").Value)
            Me._cryptedSqlPassword = GBString.ConvertFromSQL(RS.rdoColumns("SqlPassword").Value)
            ' A NULL BlockingDAZ column is loaded as -1.
            If Not IsDBNull(RS.rdoColumns("BlockingDAZ").Value) Then
                Me.BlockingDAZ = CInt(RS.rdoColumns("BlockingDAZ").Value)
            Else
                Me.BlockingDAZ = -1
            End If
            Me.SecureMode = CType(CInt(RS.rdoColumns("SecureMode").Value), GDeclaration.SecureModeEnum)
            Me.HandshakeFlags = CType(RS.rdoColumns("HandshakeFlags").Value, GDeclaration.HandshakeFlagEnum)
            Find = True
        End If
    End Function

End Class
