' Bundles a display caption, four GUIDs and a tag string into one record, with the GUIDs held
' together in an IdentityGuids object and the caption returned as the record's text form.
Namespace CreditorClaims
Public Class DeviceIdentity

	''' <summary>
	''' Leaves Identity as Nothing and Tag empty, so callers must check Identity before reading its
	''' GUIDs.
	''' </summary>
	Public Sub New()

	End Sub

	Public Sub New(ByVal caption As String, ByVal first As Guid, ByVal second As Guid,
				   ByVal third As Guid, ByVal fourth As Guid, ByVal tagValue As String)
		MyBase.New()
		DisplayName = caption
		Identity = New IdentityGuids(first, second, third, fourth)
		Tag = tagValue
	End Sub

	Public Overrides Function ToString() As String
		Return DisplayName
	End Function

	Public DisplayName As String
	Public Identity As IdentityGuids = Nothing
	Public Tag As String = String.Empty
End Class

Public Class IdentityGuids

	Public Sub New(ByVal first As Guid, ByVal second As Guid,
				   ByVal third As Guid, ByVal fourth As Guid)
		MyBase.New()
		FirstGuid = first
		SecondGuid = second
		ThirdGuid = third
		FourthGuid = fourth
	End Sub

	Public FirstGuid As Guid = Guid.Empty
	Public SecondGuid As Guid = Guid.Empty
	Public ThirdGuid As Guid = Guid.Empty
	Public FourthGuid As Guid = Guid.Empty
End Class
End Namespace
