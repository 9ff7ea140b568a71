Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO

Namespace CreditorClaims
''' <summary>
''' Opens a template of the action grid where it already has a place of its own: a register
''' template in the register form, a document already made for the action from the archive.
''' </summary>
Public Class TemplateEditor

    ''' <summary>A register template: the procedure's register form is shown and True returned.</summary>
    Public Shared Function IsTemplateAllreadyExists(ByVal documentNumber As Long, ByVal state As GartaroState) As Boolean
        Dim document = DocumentBO.GetById(Util.ConvertLongToGuid(documentNumber))
        If document.Document.Count = 0 OrElse document.Document(0).IstypeNull OrElse document.Document(0).type <> DBCommon.DocumentType.Registry Then Return False
        Using form As New CreditorsRegistryForm(state.ManProcId, GartaroState.Manager_ID, state.ProcedureID, state.DebtorID, GartaroState.CurrentUser.Id)
            form.ShowDialog(state.MainForm)
        End Using
        Return True
    End Function

    ''' <summary>The template was already made for the action: on the user's word its last copy is opened and True returned.</summary>
    Public Shared Function IsTemplateAllreadyExists(ByVal row As ViewDocumentsDS.ViewDocumentsRow, ByVal state As GartaroState) As Boolean
        Dim made = DocumentArchiveBO.GetListByKeys(state.ManProcId, row.action_id).DocumentArchive.
            Where(Function(archive) archive.document_id = row.dd_document_id).OrderByDescending(Function(archive) archive.date_created).FirstOrDefault()
        If made Is Nothing OrElse Not Alert.YesNo(state.MainForm, String.Format("Документ «{0}» уже сформирован. Открыть сформированный документ?", row.dd_document_name)) Then Return False
        Dim isTestManager As Boolean = ManagerBO.GetManagerName(GartaroState.Manager_ID, False, Nothing, False).Equals("Тестов Тест Тестович")
        GALRIRIX.GARTARO.Reports.BO.GenerationBO.OpenDocument(made.row_id, StartupModule.PendingConfig.IsTrial, isTestManager, False, "")
        Return True
    End Function
End Class
End Namespace
