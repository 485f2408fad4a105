Option Strict On
Option Explicit On
Imports GDevice.GDeclaration

Public Enum DataCarrierStatusEnum
    Unknown = 0
    Blocked = 1
    Unblocked = 2
End Enum


#Region "POCO definitions"
Public Structure EncodeKeycardResponseView
    Private _result As Boolean
    Private _eraseTRWNeeded As Boolean

    Public Sub New(ByVal result As Boolean)
        _result = result
        _eraseTRWNeeded = False
    End Sub

    Public Sub New(ByVal result As Boolean, ByVal eraseTRWNeeded As Boolean)
        _result = result
        _eraseTRWNeeded = eraseTRWNeeded
    End Sub

    Public ReadOnly Property Result() As Boolean
        Get
            Return _result
        End Get
    End Property

    Public ReadOnly Property EraseTRWNeeded() As Boolean
        Get
            Return _eraseTRWNeeded
        End Get
    End Property
End Structure

Public Structure CreateBarcodePermissionsView
    Private _status As CreateBarcodePermissionsStatusEnum
    Private _barcodePrintData As GDevice.GRField
    Private _humanReadableInformation As String

    Public Sub New(ByVal status As CreateBarcodePermissionsStatusEnum, ByVal barcodePrintData As GDevice.GRField, ByVal humanReadableInformation As String)
        _status = status
        _barcodePrintData = barcodePrintData
        _humanReadableInformation = humanReadableInformation
    End Sub

    Public Sub New(ByVal status As CreateBarcodePermissionsStatusEnum, ByVal barcodePrintData As GDevice.GRField)
        _status = status
        _barcodePrintData = barcodePrintData
        _humanReadableInformation = String.Empty
    End Sub


    Public Sub New(ByVal status As CreateBarcodePermissionsStatusEnum)
        _status = status
        _barcodePrintData = Nothing
        _humanReadableInformation = String.Empty
    End Sub

    Public ReadOnly Property Status() As CreateBarcodePermissionsStatusEnum
        Get
            Return _status
        End Get
    End Property

    Public ReadOnly Property BarcodePrintData() As GDevice.GRField
        Get
            Return _barcodePrintData
        End Get
    End Property

    Public ReadOnly Property HumanReadableInformation() As String
        Get
            Return _humanReadableInformation
        End Get
    End Property
End Structure

#End Region
