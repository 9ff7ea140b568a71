' Holds up to two named database filters and gives them one combined name.
Imports GALRIRIX.Filters.Interface

Namespace CreditorClaims
Public Class FilterPair
	Public Property First() As GALRIRIX.Filters.Interface.NamedCustomDBFilter
	Public Property Second() As GALRIRIX.Filters.Interface.NamedCustomDBFilter
	Public ReadOnly Property Name() As String
		Get
			' Without First the name is empty even if Second is set; with both, names "a" and "b"
			' give "a;b".
			If First Is Nothing Then Return [String].Empty
			If Second Is Nothing Then Return First.Name
			Return [String].Join(";", New String(1) {First.Name, Second.[Name]})
		End Get
	End Property

	Public Sub New()
	End Sub

End Class
End Namespace
