' Holds the hour credit for one validity: a reference unit, a unit count and an hour count, tied
' to ACSkiValidity_SDInternalRef. AddNew and Update refuse a zero validity reference, logging a
' warning under the EGSDACSkiHourCredit domain, and otherwise delegate to GGlobal.MACSki. Find
' asks MACSki to fill this instance.
Imports GSDControl.GDeclaration
Imports GBasic

Public Class GACSkiHourCredit

    ''' <summary>
    ''' Zero means no validity is assigned. The constructor leaves it at zero, so it must be set
    ''' before saving.
    ''' </summary>
    Private mvarACSkiValidity_SDInternalRef As Integer
    Private mvarSDRefUnit As ESDRefUnit
    Private mvarSDNumberOfUnit As Integer
    Private mvarSDNumberOfHour As Integer

    Public Property ACSkiValidity_SDInternalRef() As Integer
        Get
            ACSkiValidity_SDInternalRef = mvarACSkiValidity_SDInternalRef
        End Get

        Set(ByVal Value As Integer)
            mvarACSkiValidity_SDInternalRef = Value
        End Set
    End Property
    Public Property SDRefUnit() As ESDRefUnit
        Get
            SDRefUnit = mvarSDRefUnit
        End Get

        Set(ByVal Value As ESDRefUnit)
            mvarSDRefUnit = Value
        End Set
    End Property
    Public Property SDNumberOfUnit() As Integer
        Get
            SDNumberOfUnit = mvarSDNumberOfUnit
        End Get

        Set(ByVal Value As Integer)
            mvarSDNumberOfUnit = Value
        End Set
    End Property

    Public Property SDNumberOfHour() As Integer
        Get
            SDNumberOfHour = mvarSDNumberOfHour
        End Get

        Set(ByVal Value As Integer)
            mvarSDNumberOfHour = Value
        End Set
    End Property


    Private Enum Error_Renamed
        EMandatoryACSkiValidity_SDInternalRef = 0
    End Enum


    ''' <summary>
    ''' Validation runs first. MACSki.AddNewHourCredit is called only when the validity reference is
    ''' non-zero, with GCommit passed through.
    ''' </summary>
    Public Function AddNew(ByVal GCommit As Boolean) As Boolean
        Dim bReturn As Boolean

        bReturn = True

        bReturn = ValidateAddNew()

        If bReturn Then
            bReturn = GGlobal.MACSki.AddNewHourCredit(Me, GCommit)
        End If

        AddNew = bReturn

    End Function

    ''' <summary>
    ''' Returns the MACSki result directly, and the caller should check that flag before reading any
    ''' fields.
    ''' </summary>
    Public Function Find(ByVal SDInternalRef As Integer) As Boolean
        Find = GGlobal.MACSki.FindHourCredit(SDInternalRef, Me)

    End Function

    ''' <summary>
    ''' Same pattern as AddNew: a zero validity reference stops the update before
    ''' MACSki.UpdateHourCredit is called.
    ''' </summary>
    Public Function Update(ByVal GCommit As Boolean) As Boolean
        Dim bReturn As Boolean

        bReturn = True

        bReturn = ValidateUpdate()
        If bReturn Then
            bReturn = GGlobal.MACSki.UpdateHourCredit(Me, GCommit)
        End If

        Update = bReturn
    End Function

    Private Function ValidateAddNew() As Boolean
        ValidateAddNew = Mandatory()
    End Function

    Private Function ValidateUpdate() As Boolean
        ValidateUpdate = Mandatory()
    End Function

    ''' <summary>
    ''' Accepts every instance, so there is no check on delete.
    ''' </summary>
    Private Function ValidateDelete() As Boolean
        ValidateDelete = True
    End Function

    ''' <summary>
    ''' Same rule as the free-time credit: only a zero validity reference fails, logging error code
    ''' 0 as a warning and returning False.
    ''' </summary>
    Private Function Mandatory() As Boolean
        Dim bReturn As Boolean
        Dim bMandatory As Boolean

        bReturn = True

        'check mandatory -> ACSkiValidity_SDInternalRef
        bMandatory = ACSkiValidity_SDInternalRef = 0
        If bMandatory Then
            Call GGlobal.GSDControlI.Error.Init(GGlobal.MMessage, GDeclaration.EGSDDomain.EGSDACSkiHourCredit, Error_Renamed.EMandatoryACSkiValidity_SDInternalRef, GBasic.GDeclaration.EErrorLevel.ElWarning, "GACSkiHourCredit", "Mandatory", "", "", 0, "")
            bReturn = False
        End If

        Mandatory = bReturn

    End Function

    ''' <summary>
    ''' Starts with zero counts and the ESDRUNone unit, so saving fails until a validity reference
    ''' is assigned.
    ''' </summary>
    Public Sub New()

        mvarACSkiValidity_SDInternalRef = 0
        mvarSDRefUnit = ESDRefUnit.ESDRUNone
        mvarSDNumberOfUnit = 0
        mvarSDNumberOfHour = 0
    End Sub

End Class
