' Ski validity holding a domain code, codes and a label as GBString wrappers, a left code, and
' enum settings for law control, deposit, hour period and tempo. AddNew and Update validate
' through Mandatory, which checks SDInternalRef, then SDDomainCode, then the SDLeftCode range.
' Mandatory stops at the first failure and reports it through GGlobal.GSDControlI.Error. When
' validation passes, AddNew and Update forward Me and GCommit to GGlobal.MACSki. Delete,
' DeleteWithLink, the Find variants and GetAllValidityLink forward with no checks. IsOcc and
' ApplicationId derive their values from SDLawControl.
Option Strict Off
Option Explicit On
Public Class GACSkiValidity

    Private Enum Error_Renamed
        EMandatorySDInternalRef = 0
        EMandatorySDDomainCode = 1
        ''' <summary>
        ''' Raised by Mandatory when SDLeftCode is above 255.
        ''' </summary>
        EOverflowValidity = 2
    End Enum

    Private mvarSDInternalRef As Integer

    Public Property SDInternalRef() As Integer
        Get
            SDInternalRef = mvarSDInternalRef
        End Get

        Set(ByVal Value As Integer)
            mvarSDInternalRef = Value
        End Set
    End Property
    Private mvarSDDomainCode As Short


    Public Property SDDomainCode() As Short
        Get
            SDDomainCode = mvarSDDomainCode
        End Get

        Set(ByVal Value As Short)
            mvarSDDomainCode = Value
        End Set
    End Property
    Private mvarSDCode As GBasic.GBString

    Public Property SDCode() As GBasic.GBString
        Get
            SDCode = mvarSDCode
        End Get

        Set(ByVal Value As GBasic.GBString)
            mvarSDCode = Value
        End Set
    End Property
    ''' <summary>
    ''' Created in New but, unlike SDCode and SDLabel, its Value is not set there.
    ''' </summary>
    Private mvarSDCodeBis As GBasic.GBString

    Public Property SDCodeBis() As GBasic.GBString
        Get
            SDCodeBis = mvarSDCodeBis
        End Get

        Set(ByVal Value As GBasic.GBString)
            mvarSDCodeBis = Value
        End Set
    End Property
    ''' <summary>
    ''' Mandatory accepts values only up to 255: 255 passes and 256 fails with EOverflowValidity.
    ''' Negative values are not rejected.
    ''' </summary>
    Private mvarSDLeftCode As Integer

    Public Property SDLeftCode() As Integer
        Get
            SDLeftCode = mvarSDLeftCode
        End Get

        Set(ByVal Value As Integer)
            mvarSDLeftCode = Value
        End Set
    End Property
    Private mvarSDLabel As GBasic.GBString

    Public Property SDLabel() As GBasic.GBString
        Get
            SDLabel = mvarSDLabel
        End Get

        Set(ByVal Value As GBasic.GBString)
            mvarSDLabel = Value
        End Set
    End Property
    Private mvarSDLawControl As GDeclaration.ELawControl

    Public Property SDLawControl() As GDeclaration.ELawControl
        Get
            SDLawControl = mvarSDLawControl
        End Get

        Set(ByVal Value As GDeclaration.ELawControl)
            mvarSDLawControl = Value
        End Set
    End Property
    Private mvarSDDeposit As GDeclaration.ESDDeposit

    Public Property SDDeposit() As GDeclaration.ESDDeposit
        Get
            SDDeposit = mvarSDDeposit
        End Get

        Set(ByVal Value As GDeclaration.ESDDeposit)
            mvarSDDeposit = Value
        End Set
    End Property
    ''' <summary>
    ''' True only for ESDDPermit; the default ESDDNoPermit gives False.
    ''' </summary>
    Public ReadOnly Property IsDeposit As Boolean
        Get
            Return SDDeposit = GDeclaration.ESDDeposit.ESDDPermit
        End Get
    End Property
    Private mvarSDHourPeriod As GDeclaration.ESDHourPeriod

    Public Property SDHourPeriod() As GDeclaration.ESDHourPeriod
        Get
            SDHourPeriod = mvarSDHourPeriod
        End Get

        Set(ByVal Value As GDeclaration.ESDHourPeriod)
            mvarSDHourPeriod = Value
        End Set
    End Property
    Private mvarSDTempo As GDeclaration.ESDTempo

    Public Property SDTempo() As GDeclaration.ESDTempo
        Get
            SDTempo = mvarSDTempo
        End Get

        Set(ByVal Value As GDeclaration.ESDTempo)
            mvarSDTempo = Value
        End Set
    End Property

    Public Function AddNew(ByVal GCommit As Boolean) As Boolean


        '-------------------------------------------------------------
        '===== Initialisation de la fonction
        AddNew = True

        '===== Validation des donnees
        AddNew = ValidateAddNew()

        '===== Enregistrement dans la DB
        If AddNew Then
            AddNew = GGlobal.MACSki.AddNewValidity(Me, GCommit)
        End If

    End Function
    ''' <summary>
    ''' ValidateDelete always returns True, so this reaches MACSki.DeleteValidity even with
    ''' SDInternalRef 0.
    ''' </summary>
    Public Function Delete(ByVal GCommit As Boolean) As Boolean


        '-------------------------------------------------------------
        '===== Initialisation de la fonction
        Delete = True

        '===== Validation des donnees
        Delete = ValidateDelete()

        '===== Enregistrement dans la DB
        If Delete Then
            Delete = GGlobal.MACSki.DeleteValidity(Me, GCommit)
        End If

    End Function
    ''' <summary>
    ''' Skips ValidateDelete and calls MACSki.DeleteWithLinkValidity directly.
    ''' </summary>
    Public Function DeleteWithLink(ByVal GCommit As Boolean) As Boolean
        DeleteWithLink = GGlobal.MACSki.DeleteWithLinkValidity(Me, GCommit)
    End Function
    Public Function Find(ByVal SDInternalRef As Integer) As Boolean
        Return GGlobal.MACSki.FindValidity(SDInternalRef, Me)
    End Function
    ''' <summary>
    ''' Looks up by domain and left code together. FindByLeftCodeWithoutDomain passes the left code
    ''' alone, with no domain argument.
    ''' </summary>
    Public Function FindByLeftCode(ByVal SDDomainCode As Short, ByVal SDLeftCode As Integer) As Boolean
        Return GGlobal.MACSki.FindValidityByLeftCode(SDDomainCode, SDLeftCode, Me)
    End Function
    Public Function FindByLeftCodeWithoutDomain(ByVal SDLeftCode As Integer) As Boolean
        Return GGlobal.MACSki.FindValidityByLeftCodeWithoutDomain(SDLeftCode, Me)
    End Function
    ''' <summary>
    ''' True for OccTime, OccPoint and OccNoConsTime. Every other law control, including the default
    ''' ELCTimeCredit, gives False.
    ''' </summary>
    Public ReadOnly Property IsOcc() As Boolean
        Get
            Select Case SDLawControl
                Case GDeclaration.ELawControl.OccTime, GDeclaration.ELawControl.OccPoint, GDeclaration.ELawControl.OccNoConsTime
                    Return True
            End Select
            Return False
        End Get
    End Property

    ''' <summary>
    ''' The collection passed in is handed to MACSki along with Me; the result is MACSki's.
    ''' </summary>
    Public Function GetAllValidityLink(ACSkiValidityLinks As GCollectionGACSkiValidityLink) As Boolean

        GetAllValidityLink = GGlobal.MACSki.GetAllValidityLink(Me, ACSkiValidityLinks)


    End Function


    '===== Met a jour les donnees
    Public Function Update(ByVal GCommit As Boolean) As Boolean


        '-------------------------------------------------------------
        '===== Initialisation de la fonction
        Update = True

        '===== Validation des donnees
        Update = ValidateUpdate()

        '===== Enregistrement dans la DB
        If Update Then
            Update = GGlobal.MACSki.UpdateValidity(Me, GCommit)
        End If

    End Function

    Private Function ValidateAddNew() As Boolean

        '-------------------------------------------------------------
        ValidateAddNew = Mandatory()

    End Function
    Private Function ValidateUpdate() As Boolean

        '-------------------------------------------------------------
        ValidateUpdate = Mandatory()

    End Function
    Private Function ValidateDelete() As Boolean

        '-------------------------------------------------------------
        ValidateDelete = True

    End Function
    ''' <summary>
    ''' Checks run in order and only the first failure is reported: with SDInternalRef 0 and
    ''' SDDomainCode 0, only EMandatorySDInternalRef is raised. The overflow error passes SDLeftCode
    ''' as text, for example "300", as the seventh argument of Error.Init.
    ''' </summary>
    Private Function Mandatory() As Boolean

        '-------------------------------------------------------------
        If SDInternalRef = 0 Then
            '--------------------------------------------------------------------------------
            '               Controle sur SDInternalRef : OBLIGATOIRE
            '--------------------------------------------------------------------------------
            GGlobal.GSDControlI.Error.Init(GGlobal.MMessage, GDeclaration.EGSDDomain.EGSDACSkiValidity, Error_Renamed.EMandatorySDInternalRef, GBasic.GDeclaration.EErrorLevel.ElError, "GACSkiValidity", "Mandatory", "", "", 0, "")
            Mandatory = False
        ElseIf SDDomainCode = 0 Then
            '--------------------------------------------------------------------------------
            '               Controle sur SDDomainCode : OBLIGATOIRE
            '--------------------------------------------------------------------------------
            GGlobal.GSDControlI.Error.Init(GGlobal.MMessage, GDeclaration.EGSDDomain.EGSDACSkiValidity, Error_Renamed.EMandatorySDDomainCode, GBasic.GDeclaration.EErrorLevel.ElError, "GACSkiValidity", "Mandatory", "", "", 0, "")
            Mandatory = False
        ElseIf (SDLeftCode > 255) Then
            '--------------------------------------------------------------------------------
            '               Controle sur SDLeftCode : OBLIGATOIRE
            '--------------------------------------------------------------------------------
            GGlobal.GSDControlI.Error.Init(GGlobal.MMessage, GDeclaration.EGSDDomain.EGSDACSkiValidity, Error_Renamed.EOverflowValidity, GBasic.GDeclaration.EErrorLevel.ElError, "GACSkiValidity", "Mandatory", SDLeftCode.ToString(), "", 0, "")
            Mandatory = False
        Else
            Mandatory = True
        End If
    End Function

    ''' <summary>
    ''' Builds the three GBString objects before setting their Value, since setting Value on Nothing
    ''' would throw. The default law control ELCTimeCredit makes IsOcc False, so ApplicationId falls
    ''' back to the configured value.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        mvarSDCode = New GBasic.GBString
        mvarSDCodeBis = New GBasic.GBString
        mvarSDLabel = New GBasic.GBString
        mvarSDInternalRef = 0
        mvarSDDomainCode = 0
        mvarSDCode.Value = ""
        mvarSDLeftCode = 0
        mvarSDLabel.Value = ""
        mvarSDLawControl = GDeclaration.ELawControl.ELCTimeCredit
        mvarSDDeposit = GDeclaration.ESDDeposit.ESDDNoPermit
        mvarSDHourPeriod = GDeclaration.ESDHourPeriod.ESDHPNone
        mvarSDTempo = GDeclaration.ESDTempo.ESDTNoTempo
    End Sub

    ''' <summary>
    ''' Occ law controls return 32 and ELCHourCredit returns 1, checked in that order. Any other law
    ''' control returns CommonConfig.SD370ApplicationId from GGlobal.GSDControlI.
    ''' </summary>
    Public ReadOnly Property ApplicationId As Integer
        Get
            If IsOcc() Then
                Return 32
            ElseIf SDLawControl = GDeclaration.ELawControl.ELCHourCredit Then
                Return 1
            End If

            Return GGlobal.GSDControlI.CommonConfig.SD370ApplicationId
        End Get
    End Property
End Class
