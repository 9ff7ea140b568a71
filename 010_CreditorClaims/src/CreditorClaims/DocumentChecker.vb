Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data.BO

Namespace CreditorClaims
''' <summary>
''' Which document templates may be generated in the current state, and which are imported files
''' (custom templates with no fill-in parameters).
''' </summary>
Public Class DocumentChecker

    ''' <summary>
    ''' True (after a warning) when the template is missing, the licence leaves the procedure
    ''' read-only, the trial is locked or the form is read-only.
    ''' </summary>
    Public Shared Function IsRestricted(ByVal documentNumber As Long, ByVal state As GartaroState) As Boolean
        Dim message As String = Nothing
        If DocumentBO.GetById(Util.ConvertLongToGuid(documentNumber)).Document.Count = 0 Then
            message = "Шаблон документа не найден."
        ElseIf LicenseChecker.GetProcedureState(state.ManProcId) = ValidationState.ReadOnlyState OrElse LicenseChecker.IsTrialLocked() Then
            message = "Формирование документов недоступно: процедура открыта только для чтения по условиям лицензии."
        ElseIf state.IsFormReadOnly Then
            message = "Формирование документов недоступно в режиме только для чтения."
        End If
        If message Is Nothing Then Return False
        Alert.Warning(state.MainForm, message)
        Return True
    End Function

    ''' <summary>A custom template with no fill-in parameters: a file imported as it is.</summary>
    Public Shared Function ImportedDocs(ByVal documentNumber As Long, ByVal state As GartaroState) As Boolean
        Dim documentId As Guid = Util.ConvertLongToGuid(documentNumber)
        Dim document = DocumentBO.GetById(documentId)
        If document.Document.Count = 0 OrElse document.Document(0).IscustomNull OrElse Not document.Document(0).custom Then Return False
        Return ParamBO.GetCountById(documentId) = 0
    End Function
End Class
End Namespace
