' Event data carrying one Boolean flag, Handled, that code receiving the event can set.
Namespace CreditorClaims


    Public Class AccountHandledArgs
        Inherits EventArgs
        Public Property Handled As Boolean

    End Class


End Namespace
