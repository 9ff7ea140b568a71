Namespace CreditorClaims
''' <summary>The support period of the licence as the forms that need support read it (GartaroState.MaxSupportDate).</summary>
Public Class SupportInfo
    Public ReadOnly Property MaxSupportDate As Date = GartaroState.MaxSupportDate
End Class
End Namespace
