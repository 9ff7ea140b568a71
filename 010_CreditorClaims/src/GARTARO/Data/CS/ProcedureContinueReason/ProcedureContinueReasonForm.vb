' Dialog that lets the user check extension reasons and type free text for the other reason. The
' constructor turns the incoming enum value into checked list items. After the dialog closes, the
' interface properties read the checked items back as flags, and the helper turns those flags into
' the joined wording.
Imports GALRIRIX.GARTARO.Data

Namespace GARTARO.Data.CS.ProcedureContinueReason
''' <summary>Picks the reasons a procedure is extended for and, for "иная причина", the user's own text.</summary>
Public Class ProcedureContinueReasonForm
    Inherits Form
    Implements [Interface].IContinueReasonFormInfo

    Private ReadOnly _procedureType As DBCommon.ManagerProcedureType
    Private ReadOnly _reasons As New CheckedListBox() With {.CheckOnClick = True, .Dock = DockStyle.Top, .Height = 150}
    Private ReadOnly _customText As New TextBox() With {.Multiline = True, .Dock = DockStyle.Fill}

    Public Sub New(procedureType As DBCommon.ManagerProcedureType, reason As [Enum], customText As String)
        _procedureType = procedureType
        ' Any enum is taken by its integer value, so 5 checks the first and third items; Nothing
        ' checks none.
        Dim flags As ContinueReasonEnum = If(reason Is Nothing, ContinueReasonEnum.None, CType(Convert.ToInt32(reason), ContinueReasonEnum))
        For Each value As ContinueReasonEnum In [Enum].GetValues(GetType(ContinueReasonEnum))
            ' None is skipped because HasFlag(None) is always true; GetValues returns ascending
            ' values, which sets the list order.
            If value <> ContinueReasonEnum.None Then _reasons.Items.Add(New KeyValuePair(Of ContinueReasonEnum, String)(value, ProcedureContinueReasonHelper.GetDescription(value)), flags.HasFlag(value))
        Next
        ' Each item is a KeyValuePair, so showing Value displays the description.
        _reasons.DisplayMember = "Value"
        _customText.Text = customText
        Dim buttons As New FlowLayoutPanel() With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .Height = 35}
        Dim btnCancel As New Button() With {.Text = "Отмена", .DialogResult = DialogResult.Cancel}
        Dim btnOk As New Button() With {.Text = "OK", .DialogResult = DialogResult.OK}
        ' With right-to-left flow, Cancel sits at the far right and OK to its left.
        buttons.Controls.AddRange(New Control() {btnCancel, btnOk})
        ' Docking runs from the last control added to the first, so the text box is docked last
        ' and fills whatever space the list and the button bar leave.
        Controls.AddRange(New Control() {_customText, _reasons, buttons})
        AcceptButton = btnOk
        CancelButton = btnCancel
        Text = "Причины продления процедуры"
        ClientSize = New Size(480, 300)
        StartPosition = FormStartPosition.CenterParent
    End Sub

    Public ReadOnly Property ContinueReason As ContinueReasonEnum Implements [Interface].IContinueReasonFormInfo.ContinueReason
        Get
            Dim flags = ContinueReasonEnum.None
            For Each item As KeyValuePair(Of ContinueReasonEnum, String) In _reasons.CheckedItems
                ' Checked items are Or-ed together, e.g. checking 2 and 64 gives 66.
                flags = flags Or item.Key
            Next
            Return flags
        End Get
    End Property

    Public ReadOnly Property CustomText As String Implements [Interface].IContinueReasonFormInfo.CustomText
        Get
            Return _customText.Text
        End Get
    End Property

    Public ReadOnly Property FormulationText As String Implements [Interface].IContinueReasonFormInfo.FormulationText
        Get
            Return ProcedureContinueReasonHelper.GetTextByContinueReason(_procedureType, ContinueReason, CustomText, ", ")
        End Get
    End Property

    Public ReadOnly Property SelectedReasonCount As Integer Implements [Interface].IContinueReasonFormInfo.SelectedReasonCount
        Get
            ' Counts checked items, the "иная причина" item included.
            Return _reasons.CheckedItems.Count
        End Get
    End Property

    ''' <summary>
    ''' Kept private because Form already has a DialogResult property; callers using the interface
    ''' still get the form's result.
    ''' </summary>
    Private ReadOnly Property DialogResultInfo As DialogResult Implements [Interface].IContinueReasonFormInfo.DialogResult
        Get
            Return DialogResult
        End Get
    End Property
End Class
End Namespace
