Namespace GARTARO.Data.CS.ProcedureContinueReason.Interface
''' <summary>What the continue-reason form hands back: the reasons chosen, the user's own text and their wording.</summary>
Public Interface IContinueReasonFormInfo
    ReadOnly Property DialogResult As System.Windows.Forms.DialogResult
    ReadOnly Property ContinueReason As ContinueReasonEnum
    ReadOnly Property CustomText As String
    ReadOnly Property FormulationText As String
    ReadOnly Property SelectedReasonCount As Integer
End Interface
End Namespace
