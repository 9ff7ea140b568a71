' Adds one event-raising check box field to the partial edit form.
Namespace CreditorClaims
Partial Public Class ItemEditForm
Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' WithEvents lets methods declared with Handles cbItemSold receive its events.
    ''' </summary>
    Public WithEvents cbItemSold As System.Windows.Forms.CheckBox

End Class
End Namespace
