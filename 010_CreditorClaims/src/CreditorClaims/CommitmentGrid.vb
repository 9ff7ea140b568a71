' Grid page over every row from CommitmentBO.GetAll, sorted by commitment_name. New entries are
' made through NewKindDialog, which gets kind code "C" and the flag passed to the constructor.
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.Common.UI.Grids

Namespace CreditorClaims
Public Class CommitmentGrid
    Inherits GridPageBase

    ''' <summary>
    ''' Set only by the constructor, where it defaults to False. It is handed unchanged to each
    ''' NewKindDialog this page creates.
    ''' </summary>
    Private _isCommitmentLoaded As Boolean

    Public Sub New(Optional ByVal isCommitmentLoaded As Boolean = False)
        Title = "Виды обязательств"
        IsCreateNewObject = True
        _isCommitmentLoaded = isCommitmentLoaded
        Columns = {
                     New ColumnInfo("commitment_name", "Обязательство", 100, True, True, GridColumnTypes.Text, Xceed.Grid.SortDirection.Ascending, 0)
                 }
    End Sub

    Public Overrides Function LoadData() As DataTable
        CheckGARTAROState()
        Return CommitmentBO.GetAll().Commitment
    End Function


    Public Overrides Function CreateDialogNewObject() As System.Windows.Forms.Form
        Return New NewKindDialog("C", _isCommitmentLoaded)
    End Function
End Class
End Namespace
