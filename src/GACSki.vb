''' <summary>
''' Holds the settings of several kinds of credit record, each tied to a validity record, and hands
''' each record to the GGlobal.MACSki module to insert, load or update. Callers fill the properties
''' first. AddNew and Update then run a Mandatory check and call MACSki only when it passes;
''' otherwise they set up the shared GGlobal.GSDControlI.Error at a fatal level and return False.
''' Find works the other way: it passes Me so MACSki can fill this instance from the record that
''' matches the given key. GCommit is handed through unchanged, and GACSkiPeriodGroup alone writes
''' without any check.
''' </summary>
Public Class GACSkiNoConsTimeCredit
    ''' <summary>
    ''' Key of the validity record this credit belongs to. Mandatory rejects 0, and New leaves it at
    ''' 0, so it must be set before AddNew or Update can succeed.
    ''' </summary>
    Private mvarACSkiValidity_SDInternalRef As Integer
    Private mvarSDRefUnit As GDeclaration.ESDRefUnit
    Private mvarSDNumberOfUnit As Integer
    Private mvarSDTotalNumberOfUnit As Integer
    Private mvarSDHourByDay As Short
    ''' <summary>
    ''' Starts as ESDEVEndSeason from the initialisation routine and is otherwise stored exactly as
    ''' given.
    ''' </summary>
    Private mvarSDEndValidity As GDeclaration.ESDEndValidity
    ''' <summary>
    ''' The rate object is created together with the instance, and initialisation sets its Value to
    ''' 1, so a record added without touching it carries a rate of 1.
    ''' </summary>
    Private mvarGDailyInvoicingRate As New GBasic.GBDouble
    Public Property ACSkiValidity_SDInternalRef() As Integer
        Get
            ACSkiValidity_SDInternalRef = mvarACSkiValidity_SDInternalRef
        End Get
        Set(ByVal Value As Integer)
            mvarACSkiValidity_SDInternalRef = Value
        End Set
    End Property
    Public Property SDRefUnit() As GDeclaration.ESDRefUnit
        Get
            SDRefUnit = mvarSDRefUnit
        End Get
        Set(ByVal Value As GDeclaration.ESDRefUnit)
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
    Public Property SDTotalNumberOfUnit() As Integer
        Get
            SDTotalNumberOfUnit = mvarSDTotalNumberOfUnit
        End Get
        Set(ByVal Value As Integer)
            mvarSDTotalNumberOfUnit = Value
        End Set
    End Property
    Public Property SDHourByDay() As Short
        Get
            SDHourByDay = mvarSDHourByDay
        End Get
        Set(ByVal Value As Short)
            mvarSDHourByDay = Value
        End Set
    End Property
    Public Property SDEndValidity() As GDeclaration.ESDEndValidity
        Get
            SDEndValidity = mvarSDEndValidity
        End Get
        Set(ByVal Value As GDeclaration.ESDEndValidity)
            mvarSDEndValidity = Value
        End Set
    End Property
    ''' <summary>
    ''' The setter replaces the whole object created with the instance, so a Value set earlier on
    ''' the old object is not carried over to the new one.
    ''' </summary>
    Public Property GDailyInvoicingRate() As GBasic.GBDouble
        Get
            GDailyInvoicingRate = mvarGDailyInvoicingRate
        End Get
        Set(ByVal Value As GBasic.GBDouble)
            mvarGDailyInvoicingRate = Value
        End Set
    End Property
    ''' <summary>
    ''' Runs ValidateAddNew, and only when it returns True passes Me and GCommit to
    ''' MACSki.AddNewNoConsTimeCredit. The Boolean from that call becomes the result, and a False
    ''' from validation means MACSki is never reached.
    ''' </summary>
    Public Function AddNew(ByVal GCommit As Boolean) As Boolean
        Dim lRetour As Boolean

        lRetour = True

        ' When this returns False, Mandatory has already set up the shared error object, so the
        ' caller only needs to check the Boolean and then read the error from GGlobal.
        lRetour = ValidateAddNew
        If lRetour Then
            lRetour = GGlobal.MACSki.AddNewNoConsTimeCredit(Me, GCommit)
        End If
        AddNew = lRetour

    End Function

    ''' <summary>
    ''' Passes the key and this instance to MACSki.FindNoConsTimeCredit, which receives Me so it can
    ''' fill the properties. Its Boolean is returned as is, and no local check runs first.
    ''' </summary>
    Public Function Find(ByVal SDInternalRef As Integer) As Boolean

        Find = GGlobal.MACSki.FindNoConsTimeCredit(SDInternalRef, Me)

    End Function

    ''' <summary>
    ''' Follows the same path as AddNew: the same Mandatory rule runs, then
    ''' MACSki.UpdateNoConsTimeCredit receives Me and GCommit.
    ''' </summary>
    Public Function Update(ByVal GCommit As Boolean) As Boolean
        Dim lRetour As Boolean

        lRetour = True

        lRetour = ValidateUpdate
        If lRetour Then
            lRetour = GGlobal.MACSki.UpdateNoConsTimeCredit(Me, GCommit)
        End If
        Update = lRetour

    End Function

    ''' <summary>
    ''' Add and update share one rule set through Mandatory, so a check added there applies to both
    ''' operations at once.
    ''' </summary>
    Private Function ValidateAddNew() As Boolean
        ValidateAddNew = Mandatory
    End Function

    Private Function ValidateUpdate() As Boolean
        ValidateUpdate = Mandatory
    End Function

    ''' <summary>
    ''' Returns True with no checks at all.
    ''' </summary>
    Private Function ValidateDelete() As Boolean
        ValidateDelete = True
    End Function

    ''' <summary>
    ''' Checks only ACSkiValidity_SDInternalRef. A fresh instance with key 0 fails, and one whose
    ''' key is set to 42 passes; the other properties may hold any value, including zeros.
    ''' </summary>
    Private Function Mandatory() As Boolean
        Dim lRetour As Boolean

        lRetour = True

        If ACSkiValidity_SDInternalRef = 0 Then
            ' Error.Init receives the message source, this class's error code, 0, the fatal level,
            ' the runtime type name and "Mandatory" as the method name. TypeName(Me) yields
            ' "GACSkiNoConsTimeCredit" here. The code is the first member of Error_Renamed, so its
            ' value is 0.
            GGlobal.GSDControlI.Error.Init(GGlobal.MMessage, Error_Renamed.EMandatoryACSkiValidity_SDInternalRef, _
                                                0, GBasic.GDeclaration.EErrorLevel.ElFatal, TypeName(Me), _
                                                "Mandatory")
            lRetour = False
        End If
        Mandatory = lRetour

    End Function

    ''' <summary>
    ''' Sets the starting values used by every new instance; it is called only from New.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()

        ' Assigning Nothing to an Integer stores 0, which is exactly the value Mandatory treats as
        ' missing.
        mvarACSkiValidity_SDInternalRef = Nothing
        mvarSDRefUnit = GDeclaration.ESDRefUnit.ESDRUNone
        mvarSDNumberOfUnit = 0
        mvarSDTotalNumberOfUnit = 0
        mvarSDHourByDay = 0
        mvarSDEndValidity = GDeclaration.ESDEndValidity.ESDEVEndSeason

        ' The rate object already exists from the field declaration, so only its Value needs to be
        ' set here.
        mvarGDailyInvoicingRate.Value = 1

    End Sub
    ''' <summary>
    ''' Delegates to Class_Initialize_Renamed after the base constructor, so every instance starts
    ''' with the defaults above.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub


    ''' <summary>
    ''' Runs from Finalize and only drops the reference to the rate object.
    ''' </summary>
    Private Sub Class_Terminate_Renamed()

        mvarGDailyInvoicingRate = Nothing

    End Sub
    ''' <summary>
    ''' The garbage collector calls Finalize at a time of its own choosing, so no other code should
    ''' rely on the clean-up above having run; the base Finalize is called after it.
    ''' </summary>
    Protected Overrides Sub Finalize()
        Class_Terminate_Renamed()
        MyBase.Finalize()
    End Sub


    ''' <summary>
    ''' Error codes private to this class. The single member has value 0, and that is the code
    ''' passed to Error.Init.
    ''' </summary>
    Private Enum Error_Renamed
        EMandatoryACSkiValidity_SDInternalRef
    End Enum

End Class
''' <summary>
''' Same life cycle as the class above, extended to five areas. Each area holds four integers (Len,
''' Pool, Days, InitDays) in its own numbered fields. These fields can be reached either through
''' numbered properties such as SDLen1 or through indexed properties that take an area constant.
''' Both views read and write the same fields.
''' </summary>
Public Class GACSkiMultiCredit
    Private mvarACSkiValidity_SDInternalRef As Integer
    Private mvarSDRefUnit As GDeclaration.ESDRefUnit
    Private mvarSDNumberOfUnit As Integer
    ''' <summary>
    ''' Starts at 0 and is stored as given; Mandatory does not check it.
    ''' </summary>
    Private mvarSDNumZoneExtension As Integer
    Private mvarSDLen1 As Integer
    Private mvarSDPool1 As Integer
    Private mvarSDDays1 As Integer
    ''' <summary>
    ''' The InitDays fields start at -1, the marker InitialDays reads as "not given" before falling
    ''' back on the matching Days value.
    ''' </summary>
    Private mvarSDInitDays1 As Integer
    Private mvarSDLen2 As Integer
    Private mvarSDPool2 As Integer
    Private mvarSDDays2 As Integer
    Private mvarSDInitDays2 As Integer
    Private mvarSDLen3 As Integer
    Private mvarSDPool3 As Integer
    Private mvarSDDays3 As Integer
    Private mvarSDInitDays3 As Integer
    Private mvarSDLen4 As Integer
    Private mvarSDPool4 As Integer
    Private mvarSDDays4 As Integer
    Private mvarSDInitDays4 As Integer
    Private mvarSDLen5 As Integer
    Private mvarSDPool5 As Integer
    Private mvarSDDays5 As Integer
    Private mvarSDInitDays5 As Integer
    ''' <summary>
    ''' SDUntilValidity and SDEndValidity both start at their EndSeason values, set in New.
    ''' </summary>
    Private mvarSDUntilValidity As GDeclaration.ESDUntilValidity
    Private mvarSDEndValidity As GDeclaration.ESDEndValidity
    Private mvarGDailyInvoicingRate As New GBasic.GBDouble
    ''' <summary>
    ''' Returns the area's InitDays when it is 0 or more, otherwise its Days. Example: with SDDays1
    ''' = 6 and SDInitDays1 = -1, area 1 gives 6; after SDInitDays1 = 4 it gives 4; and 0 counts as
    ''' given, so it then gives 0. For an area outside the five constants both getters return 0, so
    ''' the result is 0.
    ''' </summary>
    Public ReadOnly Property InitialDays(ByVal Area As Integer) As Integer
        Get
            If SDInitDays(Area) >= 0 Then
                InitialDays = SDInitDays(Area)
            Else
                InitialDays = SDDays(Area)
            End If
        End Get
    End Property


    ''' <summary>
    ''' Maps an area constant to one of the five InitDays fields. Area must equal one of the
    ''' EConstACSkiMultiCreditDaysArea constants to reach any field.
    ''' </summary>
    Public Property SDInitDays(ByVal Area As Integer) As Integer
        Get

            Select Case Area
                Case GDeclaration.EConstACSkiMultiCreditDaysArea.EConstACSkiMultiCreditDaysArea1
                    SDInitDays = mvarSDInitDays1
                Case GDeclaration.EConstACSkiMultiCreditDaysArea.EConstACSkiMultiCreditDaysArea2
                    SDInitDays = mvarSDInitDays2
                Case GDeclaration.EConstACSkiMultiCreditDaysArea.EConstACSkiMultiCreditDaysArea3
                    SDInitDays = mvarSDInitDays3
                Case GDeclaration.EConstACSkiMultiCreditDaysArea.EConstACSkiMultiCreditDaysArea4
                    SDInitDays = mvarSDInitDays4
                Case GDeclaration.EConstACSkiMultiCreditDaysArea.EConstACSkiMultiCreditDaysArea5
                    SDInitDays = mvarSDInitDays5
                ' An unknown area returns Nothing, which is 0 for an Integer and not the -1 used
                ' for areas whose InitDays was not given.
                Case Else
                    SDInitDays = Nothing
            End Select

        End Get
        Set(ByVal Value As Integer)

            ' An unknown area matches no case, so the assignment is dropped and no error is
            ' raised.
            Select Case Area
                Case GDeclaration.EConstACSkiMultiCreditDaysArea.EConstACSkiMultiCreditDaysArea1
                    mvarSDInitDays1 = Value
                Case GDeclaration.EConstACSkiMultiCreditDaysArea.EConstACSkiMultiCreditDaysArea2
                    mvarSDInitDays2 = Value
                Case GDeclaration.EConstACSkiMultiCreditDaysArea.EConstACSkiMultiCreditDaysArea3
                    mvarSDInitDays3 = Value
                Case GDeclaration.EConstACSkiMultiCreditDaysArea.EConstACSkiMultiCreditDaysArea4
                    mvarSDInitDays4 = Value
                Case GDeclaration.EConstACSkiMultiCreditDaysArea.EConstACSkiMultiCreditDaysArea5
                    mvarSDInitDays5 = Value
            End Select

        End Set
    End Property


    ''' <summary>
    ''' Uses the same area mapping over the five Days fields. An unknown area reads as 0, and writes
    ''' to it are ignored.
    ''' </summary>
    Public Property SDDays(ByVal Area As Integer) As Integer
        Get

            Select Case Area
                Case GDeclaration.EConstACSkiMultiCreditDaysArea.EConstACSkiMultiCreditDaysArea1
                    SDDays = mvarSDDays1
                Case GDeclaration.EConstACSkiMultiCreditDaysArea.EConstACSkiMultiCreditDaysArea2
                    SDDays = mvarSDDays2
                Case GDeclaration.EConstACSkiMultiCreditDaysArea.EConstACSkiMultiCreditDaysArea3
                    SDDays = mvarSDDays3
                Case GDeclaration.EConstACSkiMultiCreditDaysArea.EConstACSkiMultiCreditDaysArea4
                    SDDays = mvarSDDays4
                Case GDeclaration.EConstACSkiMultiCreditDaysArea.EConstACSkiMultiCreditDaysArea5
                    SDDays = mvarSDDays5
                Case Else
                    SDDays = Nothing
            End Select

        End Get
        Set(ByVal Value As Integer)

            Select Case Area
                Case GDeclaration.EConstACSkiMultiCreditDaysArea.EConstACSkiMultiCreditDaysArea1
                    mvarSDDays1 = Value
                Case GDeclaration.EConstACSkiMultiCreditDaysArea.EConstACSkiMultiCreditDaysArea2
                    mvarSDDays2 = Value
                Case GDeclaration.EConstACSkiMultiCreditDaysArea.EConstACSkiMultiCreditDaysArea3
                    mvarSDDays3 = Value
                Case GDeclaration.EConstACSkiMultiCreditDaysArea.EConstACSkiMultiCreditDaysArea4
                    mvarSDDays4 = Value
                Case GDeclaration.EConstACSkiMultiCreditDaysArea.EConstACSkiMultiCreditDaysArea5
                    mvarSDDays5 = Value
            End Select

        End Set
    End Property


    ''' <summary>
    ''' Uses the same area mapping for the Len fields. A stored 0 and an unknown area read the same,
    ''' so callers must pass valid constants.
    ''' </summary>
    Public Property SDLen(ByVal Area As Integer) As Integer
        Get

            Select Case Area
                Case GDeclaration.EConstACSkiMultiCreditDaysArea.EConstACSkiMultiCreditDaysArea1
                    SDLen = mvarSDLen1
                Case GDeclaration.EConstACSkiMultiCreditDaysArea.EConstACSkiMultiCreditDaysArea2
                    SDLen = mvarSDLen2
                Case GDeclaration.EConstACSkiMultiCreditDaysArea.EConstACSkiMultiCreditDaysArea3
                    SDLen = mvarSDLen3
                Case GDeclaration.EConstACSkiMultiCreditDaysArea.EConstACSkiMultiCreditDaysArea4
                    SDLen = mvarSDLen4
                Case GDeclaration.EConstACSkiMultiCreditDaysArea.EConstACSkiMultiCreditDaysArea5
                    SDLen = mvarSDLen5
                Case Else
                    SDLen = Nothing
            End Select

        End Get
        Set(ByVal Value As Integer)

            Select Case Area
                Case GDeclaration.EConstACSkiMultiCreditDaysArea.EConstACSkiMultiCreditDaysArea1
                    mvarSDLen1 = Value
                Case GDeclaration.EConstACSkiMultiCreditDaysArea.EConstACSkiMultiCreditDaysArea2
                    mvarSDLen2 = Value
                Case GDeclaration.EConstACSkiMultiCreditDaysArea.EConstACSkiMultiCreditDaysArea3
                    mvarSDLen3 = Value
                Case GDeclaration.EConstACSkiMultiCreditDaysArea.EConstACSkiMultiCreditDaysArea4
                    mvarSDLen4 = Value
                Case GDeclaration.EConstACSkiMultiCreditDaysArea.EConstACSkiMultiCreditDaysArea5
                    mvarSDLen5 = Value
            End Select

        End Set
    End Property


    ''' <summary>
    ''' Uses the same area mapping for the Pool fields, with the same 0 result for an unknown area.
    ''' </summary>
    Public Property SDPool(ByVal Area As Integer) As Integer
        Get

            Select Case Area
                Case GDeclaration.EConstACSkiMultiCreditDaysArea.EConstACSkiMultiCreditDaysArea1
                    SDPool = mvarSDPool1
                Case GDeclaration.EConstACSkiMultiCreditDaysArea.EConstACSkiMultiCreditDaysArea2
                    SDPool = mvarSDPool2
                Case GDeclaration.EConstACSkiMultiCreditDaysArea.EConstACSkiMultiCreditDaysArea3
                    SDPool = mvarSDPool3
                Case GDeclaration.EConstACSkiMultiCreditDaysArea.EConstACSkiMultiCreditDaysArea4
                    SDPool = mvarSDPool4
                Case GDeclaration.EConstACSkiMultiCreditDaysArea.EConstACSkiMultiCreditDaysArea5
                    SDPool = mvarSDPool5
                Case Else
                    SDPool = Nothing
            End Select

        End Get
        Set(ByVal Value As Integer)

            Select Case Area
                Case GDeclaration.EConstACSkiMultiCreditDaysArea.EConstACSkiMultiCreditDaysArea1
                    mvarSDPool1 = Value
                Case GDeclaration.EConstACSkiMultiCreditDaysArea.EConstACSkiMultiCreditDaysArea2
                    mvarSDPool2 = Value
                Case GDeclaration.EConstACSkiMultiCreditDaysArea.EConstACSkiMultiCreditDaysArea3
                    mvarSDPool3 = Value
                Case GDeclaration.EConstACSkiMultiCreditDaysArea.EConstACSkiMultiCreditDaysArea4
                    mvarSDPool4 = Value
                Case GDeclaration.EConstACSkiMultiCreditDaysArea.EConstACSkiMultiCreditDaysArea5
                    mvarSDPool5 = Value
            End Select

        End Set
    End Property


    ''' <summary>
    ''' Key checked by Mandatory, with the same rule as the other credit classes in this file.
    ''' </summary>
    Public Property ACSkiValidity_SDInternalRef() As Integer
        Get
            ACSkiValidity_SDInternalRef = mvarACSkiValidity_SDInternalRef
        End Get
        Set(ByVal Value As Integer)
            mvarACSkiValidity_SDInternalRef = Value
        End Set
    End Property

    Public Property SDRefUnit() As GDeclaration.ESDRefUnit
        Get
            SDRefUnit = mvarSDRefUnit
        End Get
        Set(ByVal Value As GDeclaration.ESDRefUnit)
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

    ''' <summary>
    ''' Plain accessor for the zone-extension value. It starts at 0 and is not validated.
    ''' </summary>
    Public Property SDNumZoneExtension() As Integer
        Get
            SDNumZoneExtension = mvarSDNumZoneExtension
        End Get
        Set(ByVal Value As Integer)
            mvarSDNumZoneExtension = Value
        End Set
    End Property

    ''' <summary>
    ''' Shares mvarSDLen1 with SDLen when SDLen is given the area-1 constant; changing either
    ''' changes both.
    ''' </summary>
    Public Property SDLen1() As Integer
        Get
            SDLen1 = mvarSDLen1
        End Get
        Set(ByVal Value As Integer)
            mvarSDLen1 = Value
        End Set
    End Property

    Public Property SDPool1() As Integer
        Get
            SDPool1 = mvarSDPool1
        End Get
        Set(ByVal Value As Integer)
            mvarSDPool1 = Value
        End Set
    End Property

    Public Property SDDays1() As Integer
        Get
            SDDays1 = mvarSDDays1
        End Get
        Set(ByVal Value As Integer)
            mvarSDDays1 = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting this back to -1 restores the fall-back to SDDays1 in InitialDays for area 1.
    ''' </summary>
    Public Property SDInitDays1() As Integer
        Get
            SDInitDays1 = mvarSDInitDays1
        End Get
        Set(ByVal Value As Integer)
            mvarSDInitDays1 = Value
        End Set
    End Property

    ''' <summary>
    ''' Area-2 counterparts of the area-1 accessors; they share fields with the indexed properties
    ''' in the same way.
    ''' </summary>
    Public Property SDLen2() As Integer
        Get
            SDLen2 = mvarSDLen2
        End Get
        Set(ByVal Value As Integer)
            mvarSDLen2 = Value
        End Set
    End Property

    Public Property SDPool2() As Integer
        Get
            SDPool2 = mvarSDPool2
        End Get
        Set(ByVal Value As Integer)
            mvarSDPool2 = Value
        End Set
    End Property

    Public Property SDDays2() As Integer
        Get
            SDDays2 = mvarSDDays2
        End Get
        Set(ByVal Value As Integer)
            mvarSDDays2 = Value
        End Set
    End Property

    Public Property SDInitDays2() As Integer
        Get
            SDInitDays2 = mvarSDInitDays2
        End Get
        Set(ByVal Value As Integer)
            mvarSDInitDays2 = Value
        End Set
    End Property

    ''' <summary>
    ''' Area-3 accessors; they share fields with the indexed properties in the same way.
    ''' </summary>
    Public Property SDLen3() As Integer
        Get
            SDLen3 = mvarSDLen3
        End Get
        Set(ByVal Value As Integer)
            mvarSDLen3 = Value
        End Set
    End Property

    Public Property SDPool3() As Integer
        Get
            SDPool3 = mvarSDPool3
        End Get
        Set(ByVal Value As Integer)
            mvarSDPool3 = Value
        End Set
    End Property

    Public Property SDDays3() As Integer
        Get
            SDDays3 = mvarSDDays3
        End Get
        Set(ByVal Value As Integer)
            mvarSDDays3 = Value
        End Set
    End Property

    Public Property SDInitDays3() As Integer
        Get
            SDInitDays3 = mvarSDInitDays3
        End Get
        Set(ByVal Value As Integer)
            mvarSDInitDays3 = Value
        End Set
    End Property

    ''' <summary>
    ''' Area-4 accessors; they share fields with the indexed properties in the same way.
    ''' </summary>
    Public Property SDLen4() As Integer
        Get
            SDLen4 = mvarSDLen4
        End Get
        Set(ByVal Value As Integer)
            mvarSDLen4 = Value
        End Set
    End Property

    Public Property SDPool4() As Integer
        Get
            SDPool4 = mvarSDPool4
        End Get
        Set(ByVal Value As Integer)
            mvarSDPool4 = Value
        End Set
    End Property

    Public Property SDDays4() As Integer
        Get
            SDDays4 = mvarSDDays4
        End Get
        Set(ByVal Value As Integer)
            mvarSDDays4 = Value
        End Set
    End Property

    Public Property SDInitDays4() As Integer
        Get
            SDInitDays4 = mvarSDInitDays4
        End Get
        Set(ByVal Value As Integer)
            mvarSDInitDays4 = Value
        End Set
    End Property

    ''' <summary>
    ''' Area-5 accessors; they share fields with the indexed properties in the same way.
    ''' </summary>
    Public Property SDLen5() As Integer
        Get
            SDLen5 = mvarSDLen5
        End Get
        Set(ByVal Value As Integer)
            mvarSDLen5 = Value
        End Set
    End Property

    Public Property SDPool5() As Integer
        Get
            SDPool5 = mvarSDPool5
        End Get
        Set(ByVal Value As Integer)
            mvarSDPool5 = Value
        End Set
    End Property

    Public Property SDDays5() As Integer
        Get
            SDDays5 = mvarSDDays5
        End Get
        Set(ByVal Value As Integer)
            mvarSDDays5 = Value
        End Set
    End Property

    Public Property SDInitDays5() As Integer
        Get
            SDInitDays5 = mvarSDInitDays5
        End Get
        Set(ByVal Value As Integer)
            mvarSDInitDays5 = Value
        End Set
    End Property

    Public Property SDUntilValidity() As GDeclaration.ESDUntilValidity
        Get
            SDUntilValidity = mvarSDUntilValidity
        End Get
        Set(ByVal Value As GDeclaration.ESDUntilValidity)
            mvarSDUntilValidity = Value
        End Set
    End Property

    Public Property SDEndValidity() As GDeclaration.ESDEndValidity
        Get
            SDEndValidity = mvarSDEndValidity
        End Get
        Set(ByVal Value As GDeclaration.ESDEndValidity)
            mvarSDEndValidity = Value
        End Set
    End Property

    ''' <summary>
    ''' The setter replaces the rate object created with the instance, so a Value set before on the
    ''' old object is lost.
    ''' </summary>
    Public Property GDailyInvoicingRate() As GBasic.GBDouble
        Get
            GDailyInvoicingRate = mvarGDailyInvoicingRate
        End Get
        Set(ByVal Value As GBasic.GBDouble)
            mvarGDailyInvoicingRate = Value
        End Set
    End Property

    ''' <summary>
    ''' Validates and then calls MACSki.AddNewMultiCredit with Me and GCommit. The result is False
    ''' without any MACSki call when validation fails.
    ''' </summary>
    Public Function AddNew(ByVal GCommit As Boolean) As Boolean
        Dim lRetour As Boolean

        lRetour = True

        lRetour = ValidateAddNew()
        If lRetour Then
            lRetour = GGlobal.MACSki.AddNewMultiCredit(Me, GCommit)
        End If
        AddNew = lRetour

    End Function

    ''' <summary>
    ''' Hands the key and this instance to MACSki.FindMultiCredit and returns its Boolean unchanged.
    ''' </summary>
    Public Function Find(ByVal SDInternalRef As Integer) As Boolean

        Find = GGlobal.MACSki.FindMultiCredit(SDInternalRef, Me)

    End Function

    ''' <summary>
    ''' Same validation as AddNew, then MACSki.UpdateMultiCredit receives Me and GCommit.
    ''' </summary>
    Public Function Update(ByVal GCommit As Boolean) As Boolean
        Dim lRetour As Boolean

        lRetour = True

        lRetour = ValidateUpdate()
        If lRetour Then
            lRetour = GGlobal.MACSki.UpdateMultiCredit(Me, GCommit)
        End If
        Update = lRetour

    End Function

    Private Function ValidateAddNew() As Boolean
        ValidateAddNew = Mandatory()
    End Function

    Private Function ValidateUpdate() As Boolean
        ValidateUpdate = Mandatory()
    End Function

    Private Function ValidateDelete() As Boolean
        ValidateDelete = True
    End Function

    ''' <summary>
    ''' Only the validity key is required. The five area groups are not checked, so all-zero areas
    ''' pass as long as the key is non-zero.
    ''' </summary>
    Private Function Mandatory() As Boolean
        Dim lRetour As Boolean

        lRetour = True

        If ACSkiValidity_SDInternalRef = 0 Then
            ' Passes TypeName(Me), which gives "GACSkiMultiCredit", and the error code 0 from this
            ' class's private enum.
            GGlobal.GSDControlI.Error.Init(GGlobal.MMessage, Error_Renamed.EMandatoryACSkiValidity_SDInternalRef, _
                                                0, GBasic.GDeclaration.EErrorLevel.ElFatal, TypeName(Me), _
                                                "Mandatory")
            lRetour = False
        End If

        Mandatory = lRetour

    End Function

    ''' <summary>
    ''' Sets its defaults directly in New. No finalizer is declared, so no reference is cleared at
    ''' collection time.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        mvarACSkiValidity_SDInternalRef = Nothing
        mvarSDRefUnit = GDeclaration.ESDRefUnit.ESDRUNone
        mvarSDNumberOfUnit = 0
        mvarSDNumZoneExtension = 0
        mvarSDLen1 = 0
        mvarSDPool1 = 0
        mvarSDDays1 = 0
        ' Each area's InitDays starts at -1, so InitialDays returns SDDays for every area until a
        ' value of 0 or more is stored.
        mvarSDInitDays1 = -1
        mvarSDLen2 = 0
        mvarSDPool2 = 0
        mvarSDDays2 = 0
        mvarSDInitDays2 = -1
        mvarSDLen3 = 0
        mvarSDPool3 = 0
        mvarSDDays3 = 0
        mvarSDInitDays3 = -1
        mvarSDLen4 = 0
        mvarSDPool4 = 0
        mvarSDDays4 = 0
        mvarSDInitDays4 = -1
        mvarSDLen5 = 0
        mvarSDPool5 = 0
        mvarSDDays5 = 0
        mvarSDInitDays5 = -1
        mvarSDEndValidity = GDeclaration.ESDEndValidity.ESDEVEndSeason
        mvarSDUntilValidity = GDeclaration.ESDUntilValidity.ESDUVEndSeason

        ' The rate object already exists from its field declaration; only its Value is set to 1.
        mvarGDailyInvoicingRate.Value = 1

    End Sub

    ''' <summary>
    ''' Error codes private to this class; the single member has value 0.
    ''' </summary>
    Private Enum Error_Renamed
        EMandatoryACSkiValidity_SDInternalRef
    End Enum

End Class
''' <summary>
''' Holds its data in public fields rather than properties. AddNew goes straight to
''' MACSki.AddNewPeriodGroup with no Mandatory check, so a group whose SDInternalRef is 0 is sent as
''' is.
''' </summary>
Public Class GACSkiPeriodGroup

    Public SDInternalRef As Integer
    Public SDDomainCode As Short
    ''' <summary>
    ''' A label object is created per instance; its content is left as the GBString default.
    ''' </summary>
    Public SDLabel As New GBasic.GBString

    ''' <summary>
    ''' Returns whatever MACSki.AddNewPeriodGroup returns for Me and GCommit. No validation or error
    ''' setup happens in this class.
    ''' </summary>
    Public Function AddNew(ByVal GCommit As Boolean) As Boolean

        AddNew = GGlobal.MACSki.AddNewPeriodGroup(Me, GCommit)

    End Function
End Class
''' <summary>
''' Holds a point credit with the same validity key, Mandatory rule and storage path as the other
''' credit classes, but it has no daily invoicing rate.
''' </summary>
Public Class GACSkiPointCredit
    Private mvarACSkiValidity_SDInternalRef As Integer
    Private mvarSDRefUnit As GDeclaration.ESDRefUnit
    Private mvarSDNumberOfUnit As Integer
    Private mvarSDNumberOfPoint As Integer
    ''' <summary>
    ''' Starts as ESDONoCan in New and is otherwise stored as given.
    ''' </summary>
    Private mvarSDOverhaul As GDeclaration.ESDOverhaul
    Private mvarSDEndValidity As GDeclaration.ESDEndValidity
    Public Property ACSkiValidity_SDInternalRef() As Integer
        Get
            ACSkiValidity_SDInternalRef = mvarACSkiValidity_SDInternalRef
        End Get
        Set(ByVal Value As Integer)
            mvarACSkiValidity_SDInternalRef = Value
        End Set
    End Property
    Public Property SDRefUnit() As GDeclaration.ESDRefUnit
        Get
            SDRefUnit = mvarSDRefUnit
        End Get
        Set(ByVal Value As GDeclaration.ESDRefUnit)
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
    Public Property SDNumberOfPoint() As Integer
        Get
            SDNumberOfPoint = mvarSDNumberOfPoint
        End Get
        Set(ByVal Value As Integer)
            mvarSDNumberOfPoint = Value
        End Set
    End Property
    Public Property SDOverhaul() As GDeclaration.ESDOverhaul
        Get
            SDOverhaul = mvarSDOverhaul
        End Get
        Set(ByVal Value As GDeclaration.ESDOverhaul)
            mvarSDOverhaul = Value
        End Set
    End Property
    Public Property SDEndValidity() As GDeclaration.ESDEndValidity
        Get
            SDEndValidity = mvarSDEndValidity
        End Get
        Set(ByVal Value As GDeclaration.ESDEndValidity)
            mvarSDEndValidity = Value
        End Set
    End Property
    ''' <summary>
    ''' Validates, then calls MACSki.AddNewPointCredit with Me and GCommit. A validation failure
    ''' returns False without any call.
    ''' </summary>
    Public Function AddNew(ByVal GCommit As Boolean) As Boolean
        Dim lRetour As Boolean

        lRetour = True

        lRetour = ValidateAddNew
        If lRetour Then
            lRetour = GGlobal.MACSki.AddNewPointCredit(Me, GCommit)
        End If
        AddNew = lRetour

    End Function

    ''' <summary>
    ''' Delegates to MACSki.FindPointCredit with the key and Me and returns its Boolean directly.
    ''' </summary>
    Public Function Find(ByVal SDInternalRef As Integer) As Boolean

        Find = GGlobal.MACSki.FindPointCredit(SDInternalRef, Me)

    End Function

    ''' <summary>
    ''' Same validation path as AddNew, then MACSki.UpdatePointCredit is called.
    ''' </summary>
    Public Function Update(ByVal GCommit As Boolean) As Boolean
        Dim lRetour As Boolean

        lRetour = True

        lRetour = ValidateUpdate
        If lRetour Then
            lRetour = GGlobal.MACSki.UpdatePointCredit(Me, GCommit)
        End If
        Update = lRetour

    End Function


    Private Function ValidateAddNew() As Boolean
        ValidateAddNew = Mandatory
    End Function

    Private Function ValidateUpdate() As Boolean
        ValidateUpdate = Mandatory
    End Function

    Private Function ValidateDelete() As Boolean
        ValidateDelete = True
    End Function

    ''' <summary>
    ''' Rejects only a validity key of 0; the point count and the other settings may be 0.
    ''' </summary>
    Private Function Mandatory() As Boolean
        Dim lRetour As Boolean

        lRetour = True

        If ACSkiValidity_SDInternalRef = 0 Then
            ' TypeName(Me) yields "GACSkiPointCredit" for the error; the code is 0, the first
            ' member of this class's enum.
            GGlobal.GSDControlI.Error.Init(GGlobal.MMessage, Error_Renamed.EMandatoryACSkiValidity_SDInternalRef, _
                                                0, GBasic.GDeclaration.EErrorLevel.ElFatal, TypeName(Me), _
                                                "Mandatory")
            lRetour = False
        End If
        Mandatory = lRetour

    End Function

    ''' <summary>
    ''' All numeric fields start at 0 and the key at 0, so a fresh instance fails Mandatory until
    ''' its key is set.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        mvarACSkiValidity_SDInternalRef = Nothing
        mvarSDRefUnit = GDeclaration.ESDRefUnit.ESDRUNone
        mvarSDNumberOfUnit = 0
        mvarSDNumberOfPoint = 0
        mvarSDOverhaul = GDeclaration.ESDOverhaul.ESDONoCan
        mvarSDEndValidity = GDeclaration.ESDEndValidity.ESDEVEndSeason

    End Sub


    Private Enum Error_Renamed
        EMandatoryACSkiValidity_SDInternalRef
    End Enum

End Class
''' <summary>
''' Identified by its own section code rather than by a validity key. It offers only AddNew and
''' Find.
''' </summary>
Public Class GACSkiSection
    Private mvarSDCode As Integer
    Private mvarSDLabel As New GBasic.GBString
    Public Property SDCode() As Integer
        Get
            'Return the section code
            SDCode = mvarSDCode
        End Get
        Set(ByVal Value As Integer)
            'Set the section code
            mvarSDCode = Value
        End Set
    End Property
    Public Property SDLabel() As GBasic.GBString
        Get
            'Return the section aheading
            SDLabel = mvarSDLabel
        End Get
        Set(ByVal Value As GBasic.GBString)
            'Set the aheading of this section
            mvarSDLabel = Value
        End Set
    End Property
    ''' <summary>
    ''' GCommit is passed ByRef, so MACSki.AddNewSection receives the caller's variable itself
    ''' rather than a copy of its value.
    ''' </summary>
    Public Function AddNew(ByRef GCommit As Boolean) As Boolean
        Dim lRetour As Boolean

        lRetour = True

        lRetour = ValidateAddNew
        If lRetour Then
            lRetour = GGlobal.MACSki.AddNewSection(Me, GCommit)
        End If
        AddNew = lRetour

    End Function
    ''' <summary>
    ''' The ByRef SDCode parameter hides the SDCode property inside this function. The caller's key,
    ''' not this object's own code, is passed to MACSki.FindSection, along with the caller's
    ''' variable.
    ''' </summary>
    Public Function Find(ByRef SDCode As Integer) As Boolean

        Find = GGlobal.MACSki.FindSection(SDCode, Me)

    End Function

    Private Function ValidateAddNew() As Boolean
        ValidateAddNew = Mandatory
    End Function

    ''' <summary>
    ''' Rejects a section code of 0. The error code is EMandatorySDSection, value 0, and the type
    ''' name passed is "GACSkiSection".
    ''' </summary>
    Private Function Mandatory() As Boolean
        Dim lRetour As Boolean

        lRetour = True

        If SDCode = 0 Then
            GGlobal.GSDControlI.Error.Init(GGlobal.MMessage, Error_Renamed.EMandatorySDSection, _
                                                0, GBasic.GDeclaration.EErrorLevel.ElFatal, _
                                                TypeName(Me), "Mandatory")
            lRetour = False
        End If
        Mandatory = lRetour

    End Function
    ''' <summary>
    ''' Sets the defaults run from New: code 0, which fails Mandatory, and an empty label.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()

        ' Donnees fichier
        mvarSDCode = 0
        ' The label object exists from its declaration; only its Value is emptied here.
        mvarSDLabel.Value = ""

    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub
    ''' <summary>
    ''' Runs from Finalize and only drops the label reference.
    ''' </summary>
    Private Sub Class_Terminate_Renamed()

        ' Liberation de la memoire
        mvarSDLabel = Nothing

    End Sub
    ''' <summary>
    ''' Runs when the garbage collector finalizes the instance, then calls the base Finalize.
    ''' </summary>
    Protected Overrides Sub Finalize()
        Class_Terminate_Renamed()
        MyBase.Finalize()
    End Sub


    ''' <summary>
    ''' Error codes private to this class; the single member has value 0.
    ''' </summary>
    Private Enum Error_Renamed
        EMandatorySDSection
    End Enum
End Class
''' <summary>
''' Holds up to seven section slots. Each slot pairs a Short section code with an Integer
''' SDNumSection value. Slots are reached by numbered properties or by indexed properties that take
''' a section-number constant, and both views share the same fields.
''' </summary>
Public Class GACSkiSectionCredit
    Private mvarACSkiValidity_SDInternalRef As Integer
    Private mvarSDRefUnit As GDeclaration.ESDRefUnit
    Private mvarSDNumberOfUnit As Integer
    Private mvarSDSection1 As Short
    Private mvarSDNumSection1 As Integer
    Private mvarSDSection2 As Short
    Private mvarSDNumSection2 As Integer
    Private mvarSDSection3 As Short
    Private mvarSDNumSection3 As Integer
    Private mvarSDSection4 As Short
    Private mvarSDNumSection4 As Integer
    Private mvarSDSection5 As Short
    Private mvarSDNumSection5 As Integer
    Private mvarSDSection6 As Short
    Private mvarSDNumSection6 As Integer
    Private mvarSDSection7 As Short
    Private mvarSDNumSection7 As Integer
    Private mvarSDUntilValidity As GDeclaration.ESDUntilValidity
    Private mvarSDEndValidity As GDeclaration.ESDEndValidity
    ''' <summary>
    ''' nSection must match one of the seven EConstSectionNumber constants. An unknown number reads
    ''' as 0 and, in the setter, changes nothing.
    ''' </summary>
    Public Property SDSection(ByVal nSection As Integer) As Short
        Get
            'Return the section code
            Select Case nSection

                Case GDeclaration.EConstSectionNumber.EConstSectionNumber1
                    SDSection = mvarSDSection1
                Case GDeclaration.EConstSectionNumber.EConstSectionNumber2
                    SDSection = mvarSDSection2
                Case GDeclaration.EConstSectionNumber.EConstSectionNumber3
                    SDSection = mvarSDSection3
                Case GDeclaration.EConstSectionNumber.EConstSectionNumber4
                    SDSection = mvarSDSection4
                Case GDeclaration.EConstSectionNumber.EConstSectionNumber5
                    SDSection = mvarSDSection5
                Case GDeclaration.EConstSectionNumber.EConstSectionNumber6
                    SDSection = mvarSDSection6
                Case GDeclaration.EConstSectionNumber.EConstSectionNumber7
                    SDSection = mvarSDSection7
                Case Else
                    ' Nothing becomes 0 for a Short, the same as an empty slot.
                    SDSection = Nothing
            End Select

        End Get
        Set(ByVal Value As Short)
            'Set the section code
            Select Case nSection

                Case GDeclaration.EConstSectionNumber.EConstSectionNumber1
                    mvarSDSection1 = Value
                Case GDeclaration.EConstSectionNumber.EConstSectionNumber2
                    mvarSDSection2 = Value
                Case GDeclaration.EConstSectionNumber.EConstSectionNumber3
                    mvarSDSection3 = Value
                Case GDeclaration.EConstSectionNumber.EConstSectionNumber4
                    mvarSDSection4 = Value
                Case GDeclaration.EConstSectionNumber.EConstSectionNumber5
                    mvarSDSection5 = Value
                Case GDeclaration.EConstSectionNumber.EConstSectionNumber6
                    mvarSDSection6 = Value
                Case GDeclaration.EConstSectionNumber.EConstSectionNumber7
                    mvarSDSection7 = Value
            End Select

        End Set
    End Property


    ''' <summary>
    ''' Uses the same seven-way mapping for the SDNumSection fields. An unknown slot reads as 0, and
    ''' writes to it are dropped without error.
    ''' </summary>
    Public Property SDNumSection(ByVal nSection As Integer) As Integer
        Get

            Select Case nSection
                Case GDeclaration.EConstSectionNumber.EConstSectionNumber1
                    SDNumSection = mvarSDNumSection1
                Case GDeclaration.EConstSectionNumber.EConstSectionNumber2
                    SDNumSection = mvarSDNumSection2
                Case GDeclaration.EConstSectionNumber.EConstSectionNumber3
                    SDNumSection = mvarSDNumSection3
                Case GDeclaration.EConstSectionNumber.EConstSectionNumber4
                    SDNumSection = mvarSDNumSection4
                Case GDeclaration.EConstSectionNumber.EConstSectionNumber5
                    SDNumSection = mvarSDNumSection5
                Case GDeclaration.EConstSectionNumber.EConstSectionNumber6
                    SDNumSection = mvarSDNumSection6
                Case GDeclaration.EConstSectionNumber.EConstSectionNumber7
                    SDNumSection = mvarSDNumSection7
                Case Else
                    SDNumSection = Nothing
            End Select

        End Get
        Set(ByVal Value As Integer)

            Select Case nSection
                Case GDeclaration.EConstSectionNumber.EConstSectionNumber1
                    mvarSDNumSection1 = Value
                Case GDeclaration.EConstSectionNumber.EConstSectionNumber2
                    mvarSDNumSection2 = Value
                Case GDeclaration.EConstSectionNumber.EConstSectionNumber3
                    mvarSDNumSection3 = Value
                Case GDeclaration.EConstSectionNumber.EConstSectionNumber4
                    mvarSDNumSection4 = Value
                Case GDeclaration.EConstSectionNumber.EConstSectionNumber5
                    mvarSDNumSection5 = Value
                Case GDeclaration.EConstSectionNumber.EConstSectionNumber6
                    mvarSDNumSection6 = Value
                Case GDeclaration.EConstSectionNumber.EConstSectionNumber7
                    mvarSDNumSection7 = Value
            End Select

        End Set
    End Property
    ''' <summary>
    ''' Key checked by Mandatory; the seven slots are never validated.
    ''' </summary>
    Public Property ACSkiValidity_SDInternalRef() As Integer
        Get
            ACSkiValidity_SDInternalRef = mvarACSkiValidity_SDInternalRef
        End Get
        Set(ByVal Value As Integer)
            mvarACSkiValidity_SDInternalRef = Value
        End Set
    End Property
    Public Property SDRefUnit() As GDeclaration.ESDRefUnit
        Get
            SDRefUnit = mvarSDRefUnit
        End Get
        Set(ByVal Value As GDeclaration.ESDRefUnit)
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
    ''' <summary>
    ''' Shares mvarSDSection1 with SDSection when SDSection is given the slot-1 constant. The same
    ''' pairing holds for slots 2 through 7 below.
    ''' </summary>
    Public Property SDSection1() As Short
        Get
            SDSection1 = mvarSDSection1
        End Get
        Set(ByVal Value As Short)
            mvarSDSection1 = Value
        End Set
    End Property
    ''' <summary>
    ''' Shares mvarSDNumSection1 with SDNumSection for slot 1.
    ''' </summary>
    Public Property SDNumSection1() As Integer
        Get
            SDNumSection1 = mvarSDNumSection1
        End Get
        Set(ByVal Value As Integer)
            mvarSDNumSection1 = Value
        End Set
    End Property
    Public Property SDSection2() As Short
        Get
            SDSection2 = mvarSDSection2
        End Get
        Set(ByVal Value As Short)
            mvarSDSection2 = Value
        End Set
    End Property
    Public Property SDNumSection2() As Integer
        Get
            SDNumSection2 = mvarSDNumSection2
        End Get
        Set(ByVal Value As Integer)
            mvarSDNumSection2 = Value
        End Set
    End Property
    Public Property SDSection3() As Short
        Get
            SDSection3 = mvarSDSection3
        End Get
        Set(ByVal Value As Short)
            mvarSDSection3 = Value
        End Set
    End Property
    Public Property SDNumSection3() As Integer
        Get
            SDNumSection3 = mvarSDNumSection3
        End Get
        Set(ByVal Value As Integer)
            mvarSDNumSection3 = Value
        End Set
    End Property
    Public Property SDSection4() As Short
        Get
            SDSection4 = mvarSDSection4
        End Get
        Set(ByVal Value As Short)
            mvarSDSection4 = Value
        End Set
    End Property
    Public Property SDNumSection4() As Integer
        Get
            SDNumSection4 = mvarSDNumSection4
        End Get
        Set(ByVal Value As Integer)
            mvarSDNumSection4 = Value
        End Set
    End Property
    Public Property SDSection5() As Short
        Get
            SDSection5 = mvarSDSection5
        End Get
        Set(ByVal Value As Short)
            mvarSDSection5 = Value
        End Set
    End Property
    Public Property SDNumSection5() As Integer
        Get
            SDNumSection5 = mvarSDNumSection5
        End Get
        Set(ByVal Value As Integer)
            mvarSDNumSection5 = Value
        End Set
    End Property
    Public Property SDSection6() As Short
        Get
            SDSection6 = mvarSDSection6
        End Get
        Set(ByVal Value As Short)
            mvarSDSection6 = Value
        End Set
    End Property
    Public Property SDNumSection6() As Integer
        Get
            SDNumSection6 = mvarSDNumSection6
        End Get
        Set(ByVal Value As Integer)
            mvarSDNumSection6 = Value
        End Set
    End Property
    Public Property SDSection7() As Short
        Get
            SDSection7 = mvarSDSection7
        End Get
        Set(ByVal Value As Short)
            mvarSDSection7 = Value
        End Set
    End Property
    Public Property SDNumSection7() As Integer
        Get
            SDNumSection7 = mvarSDNumSection7
        End Get
        Set(ByVal Value As Integer)
            mvarSDNumSection7 = Value
        End Set
    End Property
    ''' <summary>
    ''' Starts as ESDUVEndSeason, set in New.
    ''' </summary>
    Public Property SDUntilValidity() As GDeclaration.ESDUntilValidity
        Get
            SDUntilValidity = mvarSDUntilValidity
        End Get
        Set(ByVal Value As GDeclaration.ESDUntilValidity)
            mvarSDUntilValidity = Value
        End Set
    End Property
    Public Property SDEndValidity() As GDeclaration.ESDEndValidity
        Get
            SDEndValidity = mvarSDEndValidity
        End Get
        Set(ByVal Value As GDeclaration.ESDEndValidity)
            mvarSDEndValidity = Value
        End Set
    End Property
    ''' <summary>
    ''' Validates, then calls MACSki.AddNewSectionCredit with Me and GCommit. The result is False
    ''' with no call when the key is 0.
    ''' </summary>
    Public Function AddNew(ByVal GCommit As Boolean) As Boolean
        Dim lRetour As Boolean

        lRetour = True
        lRetour = ValidateAddNew

        If lRetour Then
            lRetour = GGlobal.MACSki.AddNewSectionCredit(Me, GCommit)
        End If

        AddNew = lRetour

    End Function

    ''' <summary>
    ''' Delegates to MACSki.FindSectionCredit with the key and Me and returns its result unchanged.
    ''' </summary>
    Public Function Find(ByVal SDInternalRef As Integer) As Boolean

        Find = GGlobal.MACSki.FindSectionCredit(SDInternalRef, Me)

    End Function

    ''' <summary>
    ''' Same validation as AddNew, then MACSki.UpdateSectionCredit is called.
    ''' </summary>
    Public Function Update(ByVal GCommit As Boolean) As Boolean
        Dim lRetour As Boolean

        lRetour = True
        lRetour = ValidateUpdate

        If lRetour Then
            lRetour = GGlobal.MACSki.UpdateSectionCredit(Me, GCommit)
        End If

        Update = lRetour

    End Function

    Private Function ValidateAddNew() As Boolean

        ValidateAddNew = Mandatory
    End Function

    Private Function ValidateUpdate() As Boolean

        ValidateUpdate = Mandatory
    End Function

    ''' <summary>
    ''' Returns True with no checks at all.
    ''' </summary>
    Private Function ValidateDelete() As Boolean

        ValidateDelete = True
    End Function

    ''' <summary>
    ''' Only the validity key is required. All seven slots may be 0 and still pass.
    ''' </summary>
    Private Function Mandatory() As Boolean
        Dim lRetour As Boolean

        lRetour = True

        If ACSkiValidity_SDInternalRef = 0 Then
            ' The error carries the type name "GACSkiSectionCredit" and code 0 from this class's
            ' private enum.
            GGlobal.GSDControlI.Error.Init(GGlobal.MMessage, Error_Renamed.EMandatoryACSkiValidity_SDInternalRef, _
                                                0, GBasic.GDeclaration.EErrorLevel.ElFatal, TypeName(Me), _
                                                "Mandatory")
            lRetour = False
        End If

        Mandatory = lRetour

    End Function
    ''' <summary>
    ''' Every slot starts at 0 for both its code and its value, and the key starts at 0, so
    ''' Mandatory fails until the key is set.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        mvarACSkiValidity_SDInternalRef = Nothing
        mvarSDRefUnit = GDeclaration.ESDRefUnit.ESDRUNone
        mvarSDNumberOfUnit = 0
        mvarSDSection1 = 0
        mvarSDNumSection1 = 0
        mvarSDSection2 = 0
        mvarSDNumSection2 = 0
        mvarSDSection3 = 0
        mvarSDNumSection3 = 0
        mvarSDSection4 = 0
        mvarSDNumSection4 = 0
        mvarSDSection5 = 0
        mvarSDNumSection5 = 0
        mvarSDSection6 = 0
        mvarSDNumSection6 = 0
        mvarSDSection7 = 0
        mvarSDNumSection7 = 0
        mvarSDEndValidity = GDeclaration.ESDEndValidity.ESDEVEndSeason
        mvarSDUntilValidity = GDeclaration.ESDUntilValidity.ESDUVEndSeason

    End Sub


    ''' <summary>
    ''' Error codes private to this class; the single member has value 0.
    ''' </summary>
    Private Enum Error_Renamed
        EMandatoryACSkiValidity_SDInternalRef
    End Enum

End Class
