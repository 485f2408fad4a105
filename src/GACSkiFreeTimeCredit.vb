' Holds the free-time credit settings attached to one validity, identified by
' ACSkiValidity_SDInternalRef. The constructor sets zero counts and fixed enum defaults. AddNew
' and Update first require a non-zero validity reference, logging a warning and returning False
' otherwise, and only then hand the instance to GGlobal.MACSki for storage. Find asks MACSki to
' fill this instance, and the GCommit flag is always passed through unchanged.
Imports GSDControl.GDeclaration
Imports GBasic


Public Class GACSkiFreetimeCredit

    ''' <summary>
    ''' Reference to the owning validity. Zero means unset and makes Mandatory fail.
    ''' </summary>
    Private mvarACSkiValidity_SDInternalRef As Integer
    Private mvarSDRefUnit As ESDRefUnit
    Private mvarSDNumberOfUnit As Integer
    Private mvarSDInsuranceCredit As Integer
    Private mvarSDWithInsurance As ESDInsurance
    Private mvarSDOverhaul As ESDOverhaul
    Private mvarSDEndValidity As ESDEndValidity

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
    Public Property SDInsuranceCredit() As Integer
        Get
            SDInsuranceCredit = mvarSDInsuranceCredit
        End Get

        Set(ByVal Value As Integer)
            mvarSDInsuranceCredit = Value
        End Set
    End Property
    Public Property SDWithInsurance() As ESDInsurance
        Get
            SDWithInsurance = mvarSDWithInsurance
        End Get

        Set(ByVal Value As ESDInsurance)
            mvarSDWithInsurance = Value
        End Set
    End Property
    Public Property SDOverhaul() As ESDOverhaul
        Get
            SDOverhaul = mvarSDOverhaul
        End Get

        Set(ByVal Value As ESDOverhaul)
            mvarSDOverhaul = Value
        End Set
    End Property
    Public Property SDEndValidity() As ESDEndValidity
        Get
            SDEndValidity = mvarSDEndValidity
        End Get

        Set(ByVal Value As ESDEndValidity)
            mvarSDEndValidity = Value
        End Set
    End Property

    ''' <summary>
    ''' Error code 0, reported under the EGSDACSkiFreeTimeCredit domain when the validity reference
    ''' is missing.
    ''' </summary>
    Private Enum Error_Renamed
        EMandatoryACSkiValidity_SDInternalRef = 0
    End Enum


    ''' <summary>
    ''' Returns False without reaching storage when validation fails. Otherwise it returns the
    ''' result from MACSki.
    ''' </summary>
    Public Function AddNew(ByVal GCommit As Boolean) As Boolean
        Dim bReturn As Boolean

        bReturn = True

        bReturn = ValidateAddNew()

        If bReturn Then
            bReturn = GGlobal.MACSki.AddNewFreeTimeCredit(Me, GCommit)
        End If

        AddNew = bReturn

    End Function

    ''' <summary>
    ''' Whether this instance changes on a miss depends on MACSki, so callers should rely on the
    ''' returned flag.
    ''' </summary>
    Public Function Find(ByVal SDInternalRef As Integer) As Boolean
        Find = GGlobal.MACSki.FindFreeTimeCredit(SDInternalRef, Me)
    End Function

    ''' <summary>
    ''' Runs the same validation as AddNew, so an update with a zero validity reference is refused
    ''' before it reaches MACSki.
    ''' </summary>
    Public Function Update(ByVal GCommit As Boolean) As Boolean
        Dim bReturn As Boolean

        bReturn = True

        bReturn = ValidateUpdate()
        If bReturn Then
            bReturn = GGlobal.MACSki.UpdateFreeTimeCredit(Me, GCommit)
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
    ''' Only zero is rejected, so negative references pass this check. Example: a new instance holds
    ''' 0 and fails here until the caller assigns a validity reference.
    ''' </summary>
    Private Function Mandatory() As Boolean
        Dim bReturn As Boolean
        Dim bMandatory As Boolean

        bReturn = True

        'check mandatory -> ACSkiValidity_SDInternalRef
        bMandatory = ACSkiValidity_SDInternalRef = 0
        If bMandatory Then
            Call GGlobal.GSDControlI.Error.Init(GGlobal.MMessage, GDeclaration.EGSDDomain.EGSDACSkiFreeTimeCredit, Error_Renamed.EMandatoryACSkiValidity_SDInternalRef, GBasic.GDeclaration.EErrorLevel.ElWarning, "GACSkiFreeTimeCredit", "Mandatory", "", "", 0, "")
            bReturn = False
        End If

        Mandatory = bReturn

    End Function

    ''' <summary>
    ''' A fresh instance cannot be saved until ACSkiValidity_SDInternalRef is set.
    ''' </summary>
    Public Sub New()
        mvarACSkiValidity_SDInternalRef = 0
        mvarSDRefUnit = ESDRefUnit.ESDRUNone
        mvarSDNumberOfUnit = 0
        mvarSDInsuranceCredit = 0
        mvarSDWithInsurance = ESDInsurance.ESDIWithout
        mvarSDOverhaul = ESDOverhaul.ESDONoCan
        mvarSDEndValidity = ESDEndValidity.ESDEVEndSeason
    End Sub

End Class
