' Builds the wording of the chosen extension reasons and shows the dialog that picks them.
' GetTextByContinueReason and the dialog both call GetDescription for the text of each flag.
Imports System.ComponentModel
Imports GALRIRIX.GARTARO.Data

Namespace GARTARO.Data.CS.ProcedureContinueReason
''' <summary>The wording of the reasons a procedure is extended for, and the form that picks them.</summary>
Public Class ProcedureContinueReasonHelper

    ''' <summary>The chosen reasons' texts and the user's own text, joined by separator ("" when nothing is chosen).</summary>
    Public Shared Function GetTextByContinueReason(procedureType As DBCommon.ManagerProcedureType, reason As [Enum], customText As String, separator As String) As String
        Dim parts As New List(Of String)
        Dim flags As ContinueReasonEnum = If(reason Is Nothing, ContinueReasonEnum.None, CType(Convert.ToInt32(reason), ContinueReasonEnum))
        For Each value As ContinueReasonEnum In [Enum].GetValues(GetType(ContinueReasonEnum))
            ' The fixed reasons come first in ascending flag order; Other is left out here because
            ' its own wording is replaced by the user's text.
            If value <> ContinueReasonEnum.None AndAlso value <> ContinueReasonEnum.Other AndAlso flags.HasFlag(value) Then parts.Add(GetDescription(value))
        Next
        ' Example: flags 66 with text "x" give "не рассмотрены требования кредиторов, x"; blank
        ' text adds nothing for Other.
        If flags.HasFlag(ContinueReasonEnum.Other) AndAlso Not String.IsNullOrWhiteSpace(customText) Then parts.Add(customText.Trim())
        Return String.Join(separator, parts)
    End Function

    Public Shared Function ShowProcedureContinueForm(procedureType As DBCommon.ManagerProcedureType, reason As [Enum], customText As String, owner As IWin32Window) As [Interface].IContinueReasonFormInfo
        Dim form As New ProcedureContinueReasonForm(procedureType, reason, customText)
        ' A form shown with ShowDialog is hidden rather than disposed on close, so its properties
        ' can still be read.
        form.ShowDialog(owner)
        Return form
    End Function

    Friend Shared Function GetDescription(value As ContinueReasonEnum) As String
        ' Needs a single defined member; a combined value's ToString matches no field.
        Dim attributes = GetType(ContinueReasonEnum).GetField(value.ToString()).GetCustomAttributes(GetType(DescriptionAttribute), False)
        Return If(attributes.Length > 0, CType(attributes(0), DescriptionAttribute).Description, value.ToString())
    End Function
End Class
End Namespace
