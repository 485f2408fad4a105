' Standard code record of a ski ticket, keyed by SDInternalRef. It holds a code type, a set of
' GBBoolean check flags, end validity and credit rules, and a credit ratio. AddNew and Update
' validate, then forward Me and GCommit to the GGlobal.MACSki standard code methods.
' Class_Initialize_Renamed builds every wrapper object and sets defaults, so no property returns
' Nothing on a new instance. GACSkiTicket creates one with only SDInternalRef set, so a standard
' ticket's code record starts with these defaults.
Option Strict Off
Option Explicit On
Public Class GACSkiTicketCodeStandard

    Private Const MyDomain As Integer = 20

    Private Enum Error_Renamed
        EMandatorySDInternalRef = 0
    End Enum

    Private mvarSDInternalRef  As Integer
    Public Property SDInternalRef() As Integer
        Get
            SDInternalRef = mvarSDInternalRef
        End Get

        Set(ByVal Value As Integer)
            mvarSDInternalRef = Value
        End Set
    End Property
    ''' <summary>
    ''' Values are tested bitwise by IsCodeTypeInitial and IsCodeTypeExpand, so ESCTInit and
    ''' ESCTExpand act as flags that can be combined.
    ''' </summary>
    Public Enum EStandardCodeType
        ESCTNone = 0
        ESCTInit = 1
        ESCTExpand = 2
    End Enum

    Public Enum EStandardCreditType
        ESCTUseValidity = 0
        ESCTAddPriceFromSale = 1
    End Enum

    Public Enum EStandardEndValidity
        ESEVKeepOriginal = 0
        ESEVUpdate = 1
        ESEVIncrease = 2
    End Enum


    Private mvarCodeType As EStandardCodeType

    Public Property CodeType() As EStandardCodeType
        Get
            CodeType = mvarCodeType
        End Get

        Set(ByVal Value As EStandardCodeType)
            mvarCodeType = Value
        End Set
    End Property
    ''' <summary>
    ''' Masks with ESCTInit: a CodeType of 1 or 3 gives True, and 0 or 2 gives False.
    ''' </summary>
    Public ReadOnly Property IsCodeTypeInitial() As Boolean
        Get
            IsCodeTypeInitial = ((mvarCodeType And EStandardCodeType.ESCTInit) = EStandardCodeType.ESCTInit)
        End Get
    End Property
    ''' <summary>
    ''' Masks with ESCTExpand: 2 And 2 = 2 gives True, and 1 And 2 = 0 gives False. A combined value
    ''' of 3 makes both properties True.
    ''' </summary>
    Public ReadOnly Property IsCodeTypeExpand() As Boolean
        Get
            IsCodeTypeExpand = ((mvarCodeType And EStandardCodeType.ESCTExpand) = EStandardCodeType.ESCTExpand)
        End Get
    End Property


    Private mvarNoExpandable As GBasic.GBBoolean

    Public Property NoExpandable() As GBasic.GBBoolean
        Get
            NoExpandable = mvarNoExpandable
        End Get

        Set(ByVal Value As GBasic.GBBoolean)
            mvarNoExpandable = Value
        End Set
    End Property
    Private mvarCheckCustomerCategory As GBasic.GBBoolean

    Public Property CheckCustomerCategory() As GBasic.GBBoolean
        Get
            CheckCustomerCategory = mvarCheckCustomerCategory
        End Get

        Set(ByVal Value As GBasic.GBBoolean)
            mvarCheckCustomerCategory = Value
        End Set
    End Property
    Private mvarCheckValidity As GBasic.GBBoolean

    Public Property CheckValidity() As GBasic.GBBoolean
        Get
            CheckValidity = mvarCheckValidity
        End Get

        Set(ByVal Value As GBasic.GBBoolean)
            mvarCheckValidity = Value
        End Set
    End Property
    Private mvarCheckNotValidTicket As GBasic.GBBoolean

    Public Property CheckNotValidTicket() As GBasic.GBBoolean
        Get
            CheckNotValidTicket = mvarCheckNotValidTicket
        End Get

        Set(ByVal Value As GBasic.GBBoolean)
            mvarCheckNotValidTicket = Value
        End Set
    End Property
    Private mvarKeepOriginalTicketCode As GBasic.GBBoolean

    Public Property KeepOriginalTicketCode() As GBasic.GBBoolean
        Get
            KeepOriginalTicketCode = mvarKeepOriginalTicketCode
        End Get

        Set(ByVal Value As GBasic.GBBoolean)
            mvarKeepOriginalTicketCode = Value
        End Set
    End Property
    Private mvarEndValidity As EStandardEndValidity

    Public Property EndValidity() As EStandardEndValidity
        Get
            EndValidity = mvarEndValidity
        End Get

        Set(ByVal Value As EStandardEndValidity)
            mvarEndValidity = Value
        End Set
    End Property
    Private mvarCreditType As EStandardCreditType

    Public Property CreditType() As EStandardCreditType
        Get
            CreditType = mvarCreditType
        End Get

        Set(ByVal Value As EStandardCreditType)
            mvarCreditType = Value
        End Set
    End Property
    ''' <summary>
    ''' Starts as a GBDouble with Value 1, set in Class_Initialize_Renamed.
    ''' </summary>
    Private mvarCreditRatio As GBasic.GBDouble


    Public Property CreditRatio() As GBasic.GBDouble
        Get
            CreditRatio = mvarCreditRatio
        End Get

        Set(ByVal Value As GBasic.GBDouble)
            mvarCreditRatio = Value
        End Set
    End Property
    Private mvarDeleteIfEmpty As GBasic.GBBoolean

    Public Property DeleteIfEmpty() As GBasic.GBBoolean
        Get
            DeleteIfEmpty = mvarDeleteIfEmpty
        End Get

        Set(ByVal Value As GBasic.GBBoolean)
            mvarDeleteIfEmpty = Value
        End Set
    End Property

    ''' <summary>
    ''' Receives SDInternalRef ByRef and hands it to MACSki together with Me; the result is
    ''' MACSki's.
    ''' </summary>
    Public Function Find(ByRef SDInternalRef As Integer) As Boolean
        Find = GGlobal.MACSki.FindTicketCodeStandard(SDInternalRef, Me)
    End Function
    Public Function AddNew(ByRef GCommit As Boolean) As Boolean
        AddNew = ValidateAddNew()
        If AddNew Then
            AddNew = GGlobal.MACSki.AddNewTicketCodeStandard(Me, GCommit)
        End If
    End Function
    Public Function Update(ByRef GCommit As Boolean) As Boolean
        Update = ValidateUpdate()
        If Update Then
            Update = GGlobal.MACSki.UpdateTicketCodeStandard(Me, GCommit)
        End If
    End Function
    ''' <summary>
    ''' ValidateDelete always passes, so Delete reaches MACSki even with SDInternalRef 0.
    ''' </summary>
    Public Function Delete(ByRef GCommit As Boolean) As Boolean
        Delete = ValidateDelete()
        If Delete Then
            Delete = GGlobal.MACSki.DeleteTicketCodeStandard(Me, GCommit)
        End If
    End Function
    Private Function ValidateAddNew() As Boolean
        Return Mandatory()
    End Function
    Private Function ValidateUpdate() As Boolean
        Return Mandatory()
    End Function
    Private Function ValidateDelete() As Boolean
        Return True
    End Function
    ''' <summary>
    ''' Rejects only SDInternalRef 0. It reports under MyDomain, with this class name and
    ''' "Mandatory" as the source.
    ''' </summary>
    Private Function Mandatory() As Boolean

        Dim GoodToGo As Boolean
        GoodToGo = True

        If SDInternalRef = 0 Then
            GGlobal.GSDControlI.Error.Init(GGlobal.MMessage, MyDomain, Error_Renamed.EMandatorySDInternalRef, GBasic.GDeclaration.EErrorLevel.ElError, "GACSkiTicketCodeStandard", "Mandatory", "", "", 0, "")
            GoodToGo = False
        End If

        Mandatory = GoodToGo
    End Function
    ''' <summary>
    ''' Defaults are CodeType ESCTInit, every check flag and DeleteIfEmpty False, EndValidity
    ''' ESEVKeepOriginal, CreditType ESCTUseValidity and CreditRatio 1. Unlike the freetime and
    ''' temposki classes, this class creates its wrapper objects here, so New needs no earlier
    ''' setup.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        mvarSDInternalRef = 0
        mvarCodeType = EStandardCodeType.ESCTInit
        mvarNoExpandable = New GBasic.GBBoolean(False)
        mvarCheckCustomerCategory = New GBasic.GBBoolean(False)
        mvarCheckValidity = New GBasic.GBBoolean(False)
        mvarCheckNotValidTicket = New GBasic.GBBoolean(False)
        mvarKeepOriginalTicketCode = New GBasic.GBBoolean(False)
        mvarEndValidity = EStandardEndValidity.ESEVKeepOriginal
        mvarCreditType = EStandardCreditType.ESCTUseValidity
        mvarCreditRatio = New GBasic.GBDouble
        mvarCreditRatio.Value = 1
        mvarDeleteIfEmpty = New GBasic.GBBoolean(False)
    End Sub

    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub
End Class
