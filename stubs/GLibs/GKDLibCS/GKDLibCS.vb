' Stand-in for the maker's GKDLibCS assembly: the keycard read by the cash desk's coder and the
' device types the drivers are handed. Keycards are real hardware: these only carry what was read.
Namespace GKDLibCS

    ''' <summary>Options of a keycard read.</summary>
    <Flags>
    Public Enum ReadFlags
        None = 0
        ReadOnlyMode = 1
        OnCardCompatibility = 2
        CompatibilityChipIdISO14443 = 4
        ReverseUidISO14443A = 8
    End Enum

    ''' <summary>Which keycard was read: its chip type and serial number.</summary>
    Public Class RFDataCarrierDescriptor
        Public ChipId As Integer
        Public SerialNumber As String = ""
    End Class

    ''' <summary>A keycard as read by the coder.</summary>
    Public Class RFDataCarrier
        Public ReadOnly Descriptor As New RFDataCarrierDescriptor
    End Class

    ''' <summary>Writes to a keycard; the coder hands it in.</summary>
    Public Interface IDataCarrierUpdater
    End Interface

    ''' <summary>The keycard coder; the cash desk hands it in.</summary>
    Public Class BLLDevice
        Implements IDataCarrierUpdater
    End Class

    ''' <summary>An application area on a keycard.</summary>
    Public Class Directory
    End Class

    Namespace Coding.Ski
        ''' <summary>Gives the RSA keys of OCC coding per region and workstation.</summary>
        Public Interface IKeyFinder
            Function GetPrivateKey(ByVal RegionId As Integer, ByVal WorkstationId As Integer) As String
            Function GetPublicKey(ByVal RegionId As Integer, ByVal WorkstationId As Integer) As String
        End Interface
    End Namespace

End Namespace
