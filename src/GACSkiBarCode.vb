Imports GBasic
Imports GData
Imports GSafe
Imports GDevice

Public Class GACSkiBarCode
    ''' <summary>
    ''' Printer type and paper source are the two values Mandatory requires; zero in either counts
    ''' as unset, and zero is also what the constructor leaves in both.
    ''' </summary>
    Private mvarGPrinterType As GDevice.GDeclaration.EPrinterType
    Private mvarGPaperSource As Integer
    ''' <summary>
    ''' Position and size fields are Short, so each holds -32768 to 32767; no method here checks
    ''' them, and only GXDim and GYDim start at nonzero values (1 and 2).
    ''' </summary>
    Private mvarGXPos As Short
    Private mvarGYPos As Short
    Private mvarGXDim As Short
    Private mvarGYDim As Short
    Private mvarGWritingDirection As GDevice.GDeclaration.EFieldWritingDirection
    Private mvarGStyle As GDevice.GDeclaration.EBarCodeStyle

    Public Property GPrinterType() As GDevice.GDeclaration.EPrinterType
        Get
            GPrinterType = mvarGPrinterType
        End Get
        Set(ByVal Value As GDevice.GDeclaration.EPrinterType)
            mvarGPrinterType = Value
        End Set
    End Property

    Public Property GPaperSource() As Integer
        Get
            GPaperSource = mvarGPaperSource
        End Get
        Set(ByVal Value As Integer)
            mvarGPaperSource = Value
        End Set
    End Property

    Public Property GXPos() As Short
        Get
            GXPos = mvarGXPos
        End Get
        Set(ByVal Value As Short)
            mvarGXPos = Value
        End Set
    End Property

    Public Property GYPos() As Short
        Get
            GYPos = mvarGYPos
        End Get
        Set(ByVal Value As Short)
            mvarGYPos = Value
        End Set
    End Property

    Public Property GXDim() As Short
        Get
            GXDim = mvarGXDim
        End Get
        Set(ByVal Value As Short)
            mvarGXDim = Value
        End Set
    End Property

    Public Property GYDim() As Short
        Get
            GYDim = mvarGYDim
        End Get
        Set(ByVal Value As Short)
            mvarGYDim = Value
        End Set
    End Property

    Public Property GWritingDirection() As GDevice.GDeclaration.EFieldWritingDirection
        Get
            GWritingDirection = mvarGWritingDirection
        End Get
        Set(ByVal Value As GDevice.GDeclaration.EFieldWritingDirection)
            mvarGWritingDirection = Value
        End Set
    End Property

    Public Property GStyle() As GDevice.GDeclaration.EBarCodeStyle
        Get
            GStyle = mvarGStyle
        End Get
        Set(ByVal Value As GDevice.GDeclaration.EBarCodeStyle)
            mvarGStyle = Value
        End Set
    End Property

    ''' <summary>
    ''' Validation runs first and the store is called only if it passes, so with a missing printer
    ''' type AddNew returns False without touching the store. GCommit is passed by reference
    ''' straight through, so the store call may change the caller's variable.
    ''' </summary>
    Public Function AddNew(ByRef GCommit As Boolean) As Boolean
        Dim mResult As Boolean
        mResult = True
        mResult = ValidateAddNew()
        If mResult Then
            mResult = GGlobal.MACSki.AddNewBarCode(Me, GCommit)
        End If
        AddNew = mResult
    End Function

    ''' <summary>
    ''' Delete uses the same validate-then-store pattern, but ValidateDelete always returns True, so
    ''' the result is whatever DeleteBarCode returns.
    ''' </summary>
    Public Function Delete(ByRef GCommit As Boolean) As Boolean
        Dim mResult As Boolean
        mResult = True
        mResult = ValidateDelete()
        If mResult Then
            mResult = GGlobal.MACSki.DeleteBarCode(Me, GCommit)
        End If
        Delete = mResult
    End Function

    ''' <summary>
    ''' Update applies the same Mandatory rules as AddNew, so a False result comes either from
    ''' validation or from UpdateBarCode.
    ''' </summary>
    Public Function Update(ByRef GCommit As Boolean) As Boolean
        Dim mResult As Boolean
        mResult = True
        mResult = ValidateUpdate()
        If mResult Then
            mResult = GGlobal.MACSki.UpdateBarCode(Me, GCommit)
        End If
        Update = mResult
    End Function

    Private Function ValidateAddNew() As Boolean
        Dim mResult As Boolean
        mResult = Mandatory()
        ValidateAddNew = mResult
    End Function

    Private Function ValidateUpdate() As Boolean
        Dim mResult As Boolean
        mResult = Mandatory()
        ValidateUpdate = mResult
    End Function

    Private Function ValidateDelete() As Boolean
        Dim mResult As Boolean
        mResult = True
        ValidateDelete = mResult
    End Function

    ''' <summary>
    ''' Checks run in order, and the paper-source test runs only while mResult is still True, so at
    ''' most one warning is raised. Example: with GPrinterType 0 and GPaperSource 0, only
    ''' EMandatoryPrinterType is reported, and the paper source is flagged only after the printer
    ''' type is set.
    ''' </summary>
    Private Function Mandatory() As Boolean
        Dim mResult As Boolean
        mResult = True
        If GPrinterType = 0 Then
            GGlobal.GSDControlI.Error.Init(GGlobal.MMessage, GDeclaration.EGSDDomain.EGSDACSkiBarCode, Error_Renamed.EMandatoryPrinterType, GBasic.GDeclaration.EErrorLevel.ElWarning, "GACSkiBarCode", "Mandatory", "", "", 0, "")
            mResult = False
        End If
        If mResult And GPaperSource = 0 Then
            GGlobal.GSDControlI.Error.Init(GGlobal.MMessage, GDeclaration.EGSDDomain.EGSDACSkiBarCode, Error_Renamed.EMandatoryPaperSource, GBasic.GDeclaration.EErrorLevel.ElWarning, "GACSkiBarCode", "Mandatory", "", "", 0, "")
            mResult = False
        End If
        Mandatory = mResult
    End Function

    ''' <summary>
    ''' Members take the default values 0 and 1, which are the codes passed to Error.Init after the
    ''' domain.
    ''' </summary>
    Private Enum Error_Renamed
        EMandatoryPrinterType
        EMandatoryPaperSource
    End Enum

    ''' <summary>
    ''' Sets the defaults that New relies on; because printer type and paper source start at 0, a
    ''' fresh object fails AddNew and Update until both are assigned.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        mvarGPrinterType = 0
        mvarGPaperSource = 0
        mvarGXPos = 0
        mvarGYPos = 0
        mvarGXDim = 1
        mvarGYDim = 2
        mvarGWritingDirection = 0
        mvarGStyle = 0
    End Sub

    Public Sub New()
		Class_Initialize_Renamed()
	End Sub
End Class
