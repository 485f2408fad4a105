Imports GBasic
Imports GKDLibCS.Coding.Ski
Public Class GOccKeyFinder
	Implements IKeyFinder

	''' <summary>
	''' Holds the single instance that MyInstance creates on first access and returns from then on;
	''' the private New keeps other code from creating more.
	''' </summary>
	Private Shared _occKeyFinder As GOccKeyFinder

	Private Sub New()

	End Sub
	Public Shared ReadOnly Property MyInstance As GOccKeyFinder
		Get
			If _occKeyFinder Is Nothing Then
				_occKeyFinder = New GOccKeyFinder
			End If
			Return _occKeyFinder
		End Get
	End Property
	''' <summary>
	''' Both key lookups pass the region and workstation to GOccKey.GetKeyValue and differ only in
	''' the key type they request.
	''' </summary>
	Function GetPrivateKey(regionId As Integer, workstationId As Integer) As String Implements IKeyFinder.GetPrivateKey
		Return GOccKey.GetKeyValue(regionId, workstationId, OccKeyType.RsaPrivate)

	End Function

	Function GetPublicKey(regionId As Integer, workstationId As Integer) As String Implements IKeyFinder.GetPublicKey
		Return GOccKey.GetKeyValue(regionId, workstationId, OccKeyType.RsaPublic)
	End Function

	''' <summary>
	''' Groups a region, a workstation and a key type into one object.
	''' </summary>
	Private Class TKey
		Public RegionId As Integer
		Public WorkstationId As Integer
		Public KeyType As OccKeyType

		Public Sub New(regionId As Integer, workstationId As Integer, keyType As OccKeyType)
			Me.RegionId = regionId
			Me.WorkstationId = workstationId
			Me.KeyType = keyType
		End Sub

	End Class


End Class
