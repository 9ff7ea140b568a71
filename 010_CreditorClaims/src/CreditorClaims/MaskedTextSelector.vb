Namespace CreditorClaims
    Partial Public Class ItemEditForm

        ''' <summary>Puts the caret at the start of an empty date box (OnDateMaskChanged, after the box's own handling).</summary>
        Private Class MaskedTextSelector
            Public Property MaskedBox As MaskedTextBox

            Public Sub SelectStart()
                MaskedBox.Select(0, 0)
            End Sub
        End Class

    End Class
End Namespace
