''' <summary>
''' Contract for a reader that reads a data carrier for a company and paper source and ends that
''' read. Its nested ReadPermissionData carries the outcome: success flag, error text, carrier
''' identity, permissions and optional customer and rental data.
''' </summary>
Public Interface IReaderPermission
    Function ReadPermission(ByVal CompanyCode As String, ByVal PaperSource As GDevice.GDeclaration.EPaperSource) As ReadPermissionData
    Function EndReadPermission(ByVal PaperSource As GDevice.GDeclaration.EPaperSource) As Boolean

    ' contains the reader data (result, error status, data carier Id, persoClient and permissions)
    Class ReadPermissionData
        ''' <summary>
        ''' False only through the message-only constructor, which NotReaded uses. Every other
        ''' constructor sets True, even those carrying an error message.
        ''' </summary>
        Private _readedOk As Boolean
        Private _errorStatus As String
        Private _dataCarrierId As DataCarrierIdView
        ''' <summary>
        ''' Stays Nothing unless a constructor taking permissions was used.
        ''' </summary>
        Private _permissions As PermissionView()
        Private _persoClient As GDevice.GPersoClient
        Private _rental As GDevice.GPermissionRental
        ''' <summary>
        ''' Set only by the RFDataCarrier constructors, which also build _dataCarrierId from its
        ''' Descriptor. Passing Nothing there throws a NullReferenceException.
        ''' </summary>
        Private _RFDataCarrier As GKDLibCS.RFDataCarrier

        ''' <summary>
        ''' No carrier is stored, so the derived properties return an empty string or 0.
        ''' </summary>
        Public Sub New(ByVal errorMessage As String)
            _errorStatus = errorMessage
            _readedOk = False
        End Sub

        Public Sub New(ByVal dataCarrierId As DataCarrierIdView)
            _readedOk = True
            _dataCarrierId = dataCarrierId
        End Sub

        Public Sub New(ByVal RFDataCarrier As GKDLibCS.RFDataCarrier)
            _readedOk = True
            _RFDataCarrier = RFDataCarrier
            _dataCarrierId = New DataCarrierIdView(RFDataCarrier.Descriptor)
        End Sub

        Public Sub New(ByVal dataCarrierId As DataCarrierIdView, ByVal permissions As PermissionView())
            _readedOk = True
            _dataCarrierId = dataCarrierId
            _permissions = permissions
        End Sub

        Public Sub New(ByVal RFDataCarrier As GKDLibCS.RFDataCarrier, ByVal permissions As PermissionView())
            _readedOk = True
            _RFDataCarrier = RFDataCarrier
            _dataCarrierId = New DataCarrierIdView(RFDataCarrier.Descriptor)
            _permissions = permissions
        End Sub

        ''' <summary>
        ''' Carrier identified but an error reported: ReadedOk is True and ErrorStatus is set, so
        ''' callers check both.
        ''' </summary>
        Public Sub New(ByVal dataCarrierId As DataCarrierIdView, ByVal errorMessage As String)
            _readedOk = True
            _dataCarrierId = dataCarrierId
            _errorStatus = errorMessage
        End Sub

        Public Sub New(ByVal RFDataCarrier As GKDLibCS.RFDataCarrier, ByVal errorMessage As String)
            _readedOk = True
            _RFDataCarrier = RFDataCarrier
            _dataCarrierId = New DataCarrierIdView(RFDataCarrier.Descriptor)
            _errorStatus = errorMessage
        End Sub

        Public ReadOnly Property ReadedOk() As Boolean
            Get
                Return _readedOk
            End Get
        End Property

        Public ReadOnly Property ErrorStatus() As String
            Get
                Return _errorStatus
            End Get
        End Property

        Public ReadOnly Property DataCarrierId() As DataCarrierIdView
            Get
                Return _dataCarrierId
            End Get
        End Property

        Public ReadOnly Property RFDataCarrier() As GKDLibCS.RFDataCarrier
            Get
                Return _RFDataCarrier
            End Get
        End Property

        ''' <summary>
        ''' This, ChipId and SerialNumber come from the carrier id. Without one they give an empty
        ''' string or 0, e.g. for NotReaded.
        ''' </summary>
        Public ReadOnly Property SerialNumberAndChipId() As String
            Get
                If _dataCarrierId Is Nothing Then
                    Return String.Empty
                End If

                Return _dataCarrierId.ToString
            End Get
        End Property


        Public ReadOnly Property ChipId() As GDevice.GDeclaration.EChipType
            Get
                If _dataCarrierId Is Nothing Then
                    Return 0
                End If

                Return _dataCarrierId.ChipType
            End Get
        End Property


        Public ReadOnly Property SerialNumber() As String
            Get
                If _dataCarrierId Is Nothing Then
                    Return String.Empty
                End If

                Return _dataCarrierId.SerialNumber
            End Get
        End Property

        Public ReadOnly Property Permissions() As PermissionView()
            Get
                Return _permissions
            End Get
        End Property

        ''' <summary>
        ''' PersoClient and Rental are the only members settable after construction, and no
        ''' constructor fills them.
        ''' </summary>
        Public Property PersoClient() As GDevice.GPersoClient
            Get
                Return _persoClient
            End Get
            Set(ByVal Value As GDevice.GPersoClient)
                _persoClient = Value
            End Set
        End Property

        Public Property Rental() As GDevice.GPermissionRental
            Get
                Return _rental
            End Get
            Set(ByVal Value As GDevice.GPermissionRental)
                _rental = Value
            End Set
        End Property


        ''' <summary>
        ''' A new instance on each access, with an empty error status and ReadedOk False.
        ''' </summary>
        Public Shared ReadOnly Property NotReaded() As ReadPermissionData
            Get
                Return (New ReadPermissionData(String.Empty))
            End Get
        End Property
    End Class
End Interface
