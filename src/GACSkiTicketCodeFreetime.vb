' Freetime code record tied to a ticket by SDInternalRef, with an optional point credit. Find,
' AddNew, Update and Delete forward Me and GCommit to the matching GGlobal.MACSki methods. AddNew
' and Update need a non-zero SDInternalRef, and Delete has no check. GACSkiTicket creates one of
' these for its three freetime code types.
Option Strict Off
Option Explicit On
Public Class GACSkiTicketCodeFreetime

    ''' <summary>
    ''' Passed as the error domain to Error.Init in Mandatory, where the ticket and validity classes
    ''' use a GDeclaration.EGSDDomain member.
    ''' </summary>
    Private Const MyDomain As Integer = 18

    Private Enum Error_Renamed
        EMandatorySDInternalRef = 0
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
    Private mvarSDPointCredit As GBasic.GBLong

    Public Property SDPointCredit() As GBasic.GBLong
        Get
            SDPointCredit = mvarSDPointCredit
        End Get

        Set(ByVal Value As GBasic.GBLong)
            mvarSDPointCredit = Value
        End Set
    End Property

    ''' <summary>
    ''' SDInternalRef is passed ByRef, so MACSki can change the caller's variable. The property on
    ''' Me is not set from it here.
    ''' </summary>
    Public Function Find(ByRef SDInternalRef As Integer) As Boolean
        Find = GGlobal.MACSki.FindTicketCodeFreetime(SDInternalRef, Me)
    End Function
    Public Function AddNew(ByRef GCommit As Boolean) As Boolean
        AddNew = ValidateAddNew()
        If AddNew Then
            AddNew = GGlobal.MACSki.AddNewTicketCodeFreetime(Me, GCommit)
        End If
    End Function
    Public Function Update(ByRef GCommit As Boolean) As Boolean
        Update = ValidateUpdate()
        If Update Then
            Update = GGlobal.MACSki.UpdateTicketCodeFreetime(Me, GCommit)
        End If
    End Function
    Public Function Delete(ByRef GCommit As Boolean) As Boolean
        Delete = ValidateDelete()
        If Delete Then
            Delete = GGlobal.MACSki.DeleteTicketCodeFreetime(Me, GCommit)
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
    Private Function Mandatory() As Boolean

        Dim GoodToGo As Boolean
        GoodToGo = True

        If SDInternalRef = 0 Then
            GGlobal.GSDControlI.Error.Init(GGlobal.MMessage, MyDomain, Error_Renamed.EMandatorySDInternalRef, GBasic.GDeclaration.EErrorLevel.ElError, "GACSkiTicketCodeFreetime", "Mandatory", "", "", 0, "")
            GoodToGo = False
        End If

        Mandatory = GoodToGo
    End Function
    Private Sub Class_Initialize_Renamed()
        mvarSDInternalRef = 0
        ' Needs mvarSDPointCredit to exist already. New creates it first, so swapping those two
        ' lines there would throw a NullReferenceException. The credit then starts null rather
        ' than 0.
        mvarSDPointCredit.SetNull()
    End Sub

	Public Sub New()
		MyBase.New()
		mvarSDPointCredit = New GBasic.GBLong
		Class_Initialize_Renamed()
	End Sub
    Private Sub Class_Terminate_Renamed()
        mvarSDPointCredit = Nothing
    End Sub
    Protected Overrides Sub Finalize()
        Class_Terminate_Renamed()
        MyBase.Finalize()
    End Sub
End Class
