Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO

Namespace CreditorClaims
''' <summary>
''' The grid state of the procedure's actions with their templates (ActionController's grids):
''' one row per action and template, plus each action's row for adding a template.
''' </summary>
Public Class ActionGridViewState
    Inherits GridViewState

    ''' <summary>The document name of the row that adds a template to its action (DocumentsGridView shows it so).</summary>
    Public Const AddTemplateRowName As String = "Добавить шаблон документа"

    ''' <summary>The last current row any action grid had, for commands run after the grid lost it.</summary>
    Public Shared Property LastDocumentRow As ViewDocumentsDS.ViewDocumentsRow

    Public Sub New(ByVal view As IView)
        MyBase.New(view)
    End Sub

    Public Overrides ReadOnly Property DataSource As DataTable
        Get
            Return ViewDocumentsBO.GetByManProcId(GARTAROState.ManProcId, AddTemplateRowName).ViewDocuments
        End Get
    End Property

    Public Overrides ReadOnly Property IndexColumnName As String
        Get
            Return "action_id"
        End Get
    End Property

    Public ReadOnly Property CurrentDocumentRow As ViewDocumentsDS.ViewDocumentsRow
        Get
            Dim row = TryCast(CurrentRow, ViewDocumentsDS.ViewDocumentsRow)
            If row IsNot Nothing Then LastDocumentRow = row
            Return row
        End Get
    End Property
End Class
End Namespace
