' Holds a ski ticket's references and code type, and runs its add, update and delete through
' GGlobal.MACSki, passing Me and the caller's GCommit flag along. AddNew and Update first require
' a non-zero SDInternalRef. On failure they report through GGlobal.GSDControlI.Error and return
' False without calling MACSki. GCodeType picks which code record (standard, freetime or temposki)
' is created after the ticket or removed before it, keyed by the same SDInternalRef. Each step
' runs only if the previous one returned True, so a False result may come from validation, the
' ticket call or the code record call.
Option Strict Off
Option Explicit On
Public Class GACSkiTicket

    ''' <summary>
    ''' TicketId, DepotTicketId and RestrictionId are public nullable fields that no method here
    ''' sets or reads, so they start as Nothing.
    ''' </summary>
    Public TicketId As Integer?
    Public DepotTicketId as Integer?
    Public RestrictionId as Integer?
    
    Private mvarSDInternalRef As Integer

    Private Enum Error_Renamed
        EMandatorySDInternalRef = 0
    End Enum

    Public Property SDInternalRef() As Integer
        Get
            SDInternalRef = mvarSDInternalRef
        End Get

        Set(ByVal Value As Integer)
            mvarSDInternalRef = Value
        End Set
    End Property
    Private mvarACSkiCustomerType_SDInternalRef As Integer

    Public Property ACSkiCustomerType_SDInternalRef() As Integer
        Get
            ACSkiCustomerType_SDInternalRef = mvarACSkiCustomerType_SDInternalRef
        End Get

        Set(ByVal Value As Integer)
            mvarACSkiCustomerType_SDInternalRef = Value
        End Set
    End Property
    Private mvarACSkiValidity_SDInternalRef As Integer

    Public Property ACSkiValidity_SDInternalRef() As Integer
        Get
            ACSkiValidity_SDInternalRef = mvarACSkiValidity_SDInternalRef
        End Get

        Set(ByVal Value As Integer)
            mvarACSkiValidity_SDInternalRef = Value
        End Set
    End Property
    Private mvarSDEmiterDomain As Short

    Public Property SDEmiterDomain() As Short
        Get
            SDEmiterDomain = mvarSDEmiterDomain
        End Get

        Set(ByVal Value As Short)
            mvarSDEmiterDomain = Value
        End Set
    End Property
    ''' <summary>
    ''' Defaults to EGCTNone in Class_Initialize_Renamed, so a ticket whose type is never set gets
    ''' no code record on AddNew or Delete.
    ''' </summary>
    Private mvarGCodeType As GDeclaration.EGCodeType

    Public Property GCodeType() As GDeclaration.EGCodeType
        Get
            GCodeType = mvarGCodeType
        End Get

        Set(ByVal Value As GDeclaration.EGCodeType)
            mvarGCodeType = Value
        End Set
    End Property

    ''' <summary>
    ''' Forwards straight to MACSki without the Mandatory check, so it also runs when SDInternalRef
    ''' is 0.
    ''' </summary>
    Public Function DeleteAllCodeParameters(ByRef GCommit As Boolean) As Boolean
        DeleteAllCodeParameters = GGlobal.MACSki.DeleteTicketAllCodeParameters(Me, GCommit)
    End Function
    ''' <summary>
    ''' Order is validate, add the ticket, then add the code record. The code record copies
    ''' SDInternalRef after AddNewTicket returns, so it gets whatever value Me holds at that point.
    ''' If the ticket call succeeds but the code record fails, the result is False although the
    ''' ticket call has already run with the same GCommit.
    ''' </summary>
    Public Function AddNew(ByRef GCommit As Boolean) As Boolean
        Dim GSkiTicketCodeStandard As GACSkiTicketCodeStandard
        Dim GSkiTicketCodeFreetime As GACSkiTicketCodeFreetime
        Dim GSkiTicketCodeTemposki As GACSkiTicketCodeTemposki

        AddNew = ValidateAddNew()
        If AddNew Then
            AddNew = GGlobal.MACSki.AddNewTicket(Me, GCommit)
        End If

        If AddNew Then
            ' Example: EGCTFreetimeCreation creates a GACSkiTicketCodeFreetime, while
            ' EGCTRenewal10 or any unlisted value ends with True and creates nothing.
            Select Case GCodeType
                Case GDeclaration.EGCodeType.EGCTStandard
                    GSkiTicketCodeStandard = New GACSkiTicketCodeStandard
                    GSkiTicketCodeStandard.SDInternalRef = SDInternalRef
                    AddNew = GSkiTicketCodeStandard.AddNew(GCommit)
                Case GDeclaration.EGCodeType.EGCTFreeTime, GDeclaration.EGCodeType.EGCTFreetimeCreation, GDeclaration.EGCodeType.EGCTFreetimeComplement
                    GSkiTicketCodeFreetime = New GACSkiTicketCodeFreetime
                    GSkiTicketCodeFreetime.SDInternalRef = SDInternalRef
                    AddNew = GSkiTicketCodeFreetime.AddNew(GCommit)
                Case GDeclaration.EGCodeType.EGCTHourNonConsumed
                    GSkiTicketCodeTemposki = New GACSkiTicketCodeTemposki
                    GSkiTicketCodeTemposki.SDInternalRef = SDInternalRef
                    AddNew = GSkiTicketCodeTemposki.AddNew(GCommit)
                Case GDeclaration.EGCodeType.EGCTNone, GDeclaration.EGCodeType.EGCTRenewal10, GDeclaration.EGCodeType.EGCTExtension
                    AddNew = True
                Case Else
                    AddNew = True
            End Select
        End If

    End Function
    ''' <summary>
    ''' Updates only the ticket itself; no code record is touched, even if GCodeType has changed.
    ''' </summary>
    Public Function Update(ByRef GCommit As Boolean) As Boolean
        Update = ValidateUpdate()
        If Update Then
            Update = GGlobal.MACSki.UpdateTicket(Me, GCommit)
        End If
    End Function
    ''' <summary>
    ''' Reverses AddNew: the code record for GCodeType is deleted first, and the ticket only if that
    ''' returned True. A failed code record deletion therefore leaves DeleteTicket uncalled.
    ''' ValidateDelete always returns True, so a zero SDInternalRef is not caught here.
    ''' </summary>
    Public Function Delete(ByRef GCommit As Boolean) As Boolean
        Dim GSkiTicketCodeStandard As GACSkiTicketCodeStandard
        Dim GSkiTicketCodeFreetime As GACSkiTicketCodeFreetime
        Dim GSkiTicketCodeTemposki As GACSkiTicketCodeTemposki

        Delete = ValidateDelete()
        If Delete Then
            ' GCodeType must still hold the type used at creation, because it alone decides which
            ' code record class is deleted.
            Select Case GCodeType
                Case GDeclaration.EGCodeType.EGCTStandard
                    GSkiTicketCodeStandard = New GACSkiTicketCodeStandard
                    GSkiTicketCodeStandard.SDInternalRef = SDInternalRef
                    Delete = GSkiTicketCodeStandard.Delete(GCommit)

                Case GDeclaration.EGCodeType.EGCTFreeTime, GDeclaration.EGCodeType.EGCTFreetimeCreation, GDeclaration.EGCodeType.EGCTFreetimeComplement
                    GSkiTicketCodeFreetime = New GACSkiTicketCodeFreetime
                    GSkiTicketCodeFreetime.SDInternalRef = SDInternalRef
                    Delete = GSkiTicketCodeFreetime.Delete(GCommit)

                Case GDeclaration.EGCodeType.EGCTHourNonConsumed
                    GSkiTicketCodeTemposki = New GACSkiTicketCodeTemposki
                    GSkiTicketCodeTemposki.SDInternalRef = SDInternalRef
                    Delete = GSkiTicketCodeTemposki.Delete(GCommit)

                Case GDeclaration.EGCodeType.EGCTNone, GDeclaration.EGCodeType.EGCTRenewal10, GDeclaration.EGCodeType.EGCTExtension
                    Delete = True
                Case Else
                    Delete = True
            End Select

            If Delete Then
                Delete = GGlobal.MACSki.DeleteTicket(Me, GCommit)
            End If
        End If

    End Function
    ''' <summary>
    ''' The result comes straight from MACSki.FindSkiTicket, which receives Me. The right code ref
    ''' is passed before the left one.
    ''' </summary>
    Public Function FindTicket(ByVal RightCodeInternalRef As Integer, ByVal LeftCodeInternalRef As Integer) As Boolean
        Return GGlobal.MACSki.FindSkiTicket(RightCodeInternalRef, LeftCodeInternalRef, Me)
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
    ''' Only SDInternalRef is required, so the customer type and validity refs may stay 0.
    ''' </summary>
    Private Function Mandatory() As Boolean

        Dim GoodToGo As Boolean
        GoodToGo = True

        ' Zero is the only rejected value; negative refs pass. Error.Init gets the ticket domain
        ' and EMandatorySDInternalRef, so this message can be told apart from those of the code
        ' record classes.
        If SDInternalRef = 0 Then
            GGlobal.GSDControlI.Error.Init(GGlobal.MMessage, GDeclaration.EGSDDomain.EGSDACSkiTicket, Error_Renamed.EMandatorySDInternalRef, GBasic.GDeclaration.EErrorLevel.ElError, "GACSkiTicket", "Mandatory", "", "", 0, "")
            GoodToGo = False
        End If

        Mandatory = GoodToGo
    End Function
    ''' <summary>
    ''' Leaves ACSkiPeriodGroup_SDInternalRef alone; New creates that object before calling this.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        mvarSDInternalRef = 0
        mvarACSkiCustomerType_SDInternalRef = 0
        mvarACSkiValidity_SDInternalRef = 0
        mvarSDEmiterDomain = 0
        mvarGCodeType = GDeclaration.EGCodeType.EGCTNone
    End Sub

	Public Sub New()
		MyBase.New()
		' Created here so the property never returns Nothing on a new instance.
		mvarACSkiPeriodGroup_SDInternalRef = New GBasic.GBLong
		Class_Initialize_Renamed()
	End Sub

    Private mvarACSkiPeriodGroup_SDInternalRef As GBasic.GBLong

    Public Property ACSkiPeriodGroup_SDInternalRef() As GBasic.GBLong
        Get
            ACSkiPeriodGroup_SDInternalRef = mvarACSkiPeriodGroup_SDInternalRef
        End Get

        Set(ByVal Value As GBasic.GBLong)
            mvarACSkiPeriodGroup_SDInternalRef = Value
        End Set
    End Property
End Class
