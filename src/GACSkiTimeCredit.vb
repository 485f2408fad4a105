' Time credit linked by ACSkiValidity_SDInternalRef, holding a unit kind, a unit count and a daily
' invoicing rate. AddNew and Update check that this ref is non-zero. On failure they report
' through GGlobal.GSDControlI.Error and return False; otherwise they forward Me and GCommit to
' GGlobal.MACSki. Find forwards a ref and Me. GCommit is ByVal here, unlike in the ticket classes,
' so the called methods cannot change the caller's flag.
Option Strict Off
Option Explicit On
Public Class GACSkiTimeCredit

    Private Enum Error_Renamed
        EMandatoryACSkiValidity_SDInternalRef = 0
    End Enum

    Private mvarACSkiValidity_SDInternalRef As Integer
    Public Property ACSkiValidity_SDInternalRef() As Integer
        Get
            ACSkiValidity_SDInternalRef = mvarACSkiValidity_SDInternalRef
        End Get

        Set(ByVal Value As Integer)
            mvarACSkiValidity_SDInternalRef = Value
        End Set
    End Property
    ''' <summary>
    ''' Starts as ESDRUNone; with SDNumberOfUnit at 0, a new credit holds no units until both are
    ''' set.
    ''' </summary>
    Private mvarSDRefUnit As GDeclaration.ESDRefUnit
    Public Property SDRefUnit() As GDeclaration.ESDRefUnit
        Get
            SDRefUnit = mvarSDRefUnit
        End Get

        Set(ByVal Value As GDeclaration.ESDRefUnit)
            mvarSDRefUnit = Value
        End Set
    End Property
    Private mvarSDNumberOfUnit As Integer
    Public Property SDNumberOfUnit() As Integer
        Get
            SDNumberOfUnit = mvarSDNumberOfUnit
        End Get

        Set(ByVal Value As Integer)
            mvarSDNumberOfUnit = Value
        End Set
    End Property
    ''' <summary>
    ''' Defaults to 1 in New rather than null.
    ''' </summary>
    Private mvarGDailyInvoicingRate As GBasic.GBDouble


    Public Property GDailyInvoicingRate() As GBasic.GBDouble
        Get
            GDailyInvoicingRate = mvarGDailyInvoicingRate
        End Get

        Set(ByVal Value As GBasic.GBDouble)
            mvarGDailyInvoicingRate = Value
        End Set
    End Property

    ''' <summary>
    ''' A False result comes either from Mandatory rejecting a zero validity ref or from
    ''' AddNewTimeCredit.
    ''' </summary>
    Public Function AddNew(ByVal GCommit As Boolean) As Boolean


        '-------------------------------------------------------------
        '===== Initialisation de la fonction
        AddNew = True

        '===== Validation des donnees
        AddNew = ValidateAddNew()

        '===== Enregistrement dans la DB
        If AddNew Then
            AddNew = GGlobal.MACSki.AddNewTimeCredit(Me, GCommit)
        End If

    End Function
    ''' <summary>
    ''' The ref is only handed to MACSki with Me; this method sets no property itself.
    ''' </summary>
    Public Function Find(ByVal SDInternalRef As Integer) As Boolean
        Return GGlobal.MACSki.FindTimeCredit(SDInternalRef, Me)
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
            Update = GGlobal.MACSki.UpdateTimeCredit(Me, GCommit)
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
    ''' Only the validity ref is checked; SDNumberOfUnit 0 and SDRefUnit ESDRUNone both pass.
    ''' </summary>
    Private Function Mandatory() As Boolean


        '-------------------------------------------------------------
        '===== Initialisation de la fonction
        Dim GoodToGo As Boolean
        GoodToGo = True

        '----- Validation
        If GoodToGo Then
            If ACSkiValidity_SDInternalRef = 0 Then
                '--------------------------------------------------------------------------------
                '               Controle sur SkiValidityID : OBLIGATOIRE
                '--------------------------------------------------------------------------------
                GGlobal.GSDControlI.Error.Init(GGlobal.MMessage, GDeclaration.EGSDDomain.EGSDACSkiTimeCredit, Error_Renamed.EMandatoryACSkiValidity_SDInternalRef, GBasic.GDeclaration.EErrorLevel.ElError, "GACSkiTimeCredit", "Mandatory", "", "", 0, "")
                GoodToGo = False
            End If
        End If
        Return GoodToGo
    End Function

    ''' <summary>
    ''' Sets every field directly, without a Class_Initialize_Renamed. The GBDouble must be built
    ''' before its Value is set to 1, or that line would throw.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        mvarGDailyInvoicingRate = New GBasic.GBDouble

        mvarACSkiValidity_SDInternalRef = 0
        mvarSDRefUnit = GDeclaration.ESDRefUnit.ESDRUNone
        mvarSDNumberOfUnit = 0
        mvarGDailyInvoicingRate.Value = 1

    End Sub

End Class
