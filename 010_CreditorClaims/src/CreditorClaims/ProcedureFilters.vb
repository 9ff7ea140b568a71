' Builds the Filters menu from fixed filter names plus one entry per procedure type, and filters
' the template list by those names. A procedure entry's command is ProcedurePrefix followed by the
' type's Guid. GetTemplatesForFilter and GetFilterDisplayName parse that Guid back out of the
' string. GetTemplatesForFilter loads the templates, drops the rows the filter rejects and accepts
' the changes on what remains.
Imports GALRIRIX.Common.UI.Base
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO

Namespace CreditorClaims
''' <summary>
''' The filters of the template lists: the "Filters" menu (all, system, user, unlinked templates and
''' one entry per procedure type, its command "Procedure." and the type's id), the templates each
''' filter keeps and the name it is shown under.
''' </summary>
Public Class ProcedureFilters
    Public Const ProcedurePrefix As String = "Procedure."

    Public Class FilterActions
        Public _rootAction As Action

        Public Sub New()
            Dim subActions As New List(Of Action) From {
                New Action("AllFilter", GetFilterDisplayName("AllFilter")),
                New Action("SystemDocumentFilter", GetFilterDisplayName("SystemDocumentFilter")),
                New Action("UserDocumentFilter", GetFilterDisplayName("UserDocumentFilter")),
                New Action("UnlinkedDocumentFilter", GetFilterDisplayName("UnlinkedDocumentFilter"))}
            ' The procedure entries are read once, when the menu is built. A procedure type added
            ' later appears only in a new FilterActions.
            For Each procedure As ProcedureDS.ProcedureRow In ProcedureBO.GetAll().Procedure
                subActions.Add(New Action(ProcedurePrefix & procedure.procedure_id.ToString(), procedure.name))
            Next
            _rootAction = New Action("Filters", "Фильтр", "filter.png", ActionTypes.Menu, subActions.ToArray())
        End Sub
    End Class

    ''' <summary>The templates the filter keeps, the excluded ones only with showExcluded.</summary>
    Public Shared Function GetTemplatesForFilter(ByVal filter As String, ByVal showExcluded As Boolean) As DocumentGroupValuesDS
        Dim data As DocumentGroupValuesDS = DocumentGroupValuesBO.GetTemplates(showExcluded)
        ' The text after the prefix must be a Guid, or the Guid constructor throws before any row
        ' is filtered.
        Dim procedureId As Guid = If(filter.StartsWith(ProcedurePrefix), New Guid(filter.Substring(ProcedurePrefix.Length)), Guid.Empty)
        ' ToList copies the rows first, so removing rows inside the loop does not disturb the
        ' iteration.
        For Each row As DocumentGroupValuesDS.DocumentGroupValuesRow In data.DocumentGroupValues.ToList()
            Dim keep As Boolean
            Select Case filter
                Case "SystemDocumentFilter" : keep = row.IscustomdocNull() OrElse Not row.customdoc
                Case "UserDocumentFilter" : keep = Not row.IscustomdocNull() AndAlso row.customdoc
                Case "UnlinkedDocumentFilter" : keep = row.Isaction_idNull()
                ' Keeps templates whose group is in DocumentGroupBO.DocumentsOnBuildings. The menu
                ' built above has no entry for this filter, so a caller must pass it by name.
                Case "AssemblyBuilderFilter" : keep = Not row.Isdocumentgroup_idNull() AndAlso DocumentGroupBO.DocumentsOnBuildings.Contains(row.documentgroup_id)
                ' This branch covers AllFilter, the procedure filters and any unknown name. For
                ' everything but a procedure filter, procedureId is Guid.Empty, so every row is
                ' kept. A procedure filter keeps only rows with that procedure id.
                Case Else : keep = procedureId = Guid.Empty OrElse (Not row.Isprocedure_idNull() AndAlso row.procedure_id = procedureId)
            End Select
            If Not keep Then data.DocumentGroupValues.Rows.Remove(row)
        Next
        ' The removed rows are already gone from the table. AcceptChanges marks the kept rows
        ' unchanged, so the returned set has no pending changes.
        data.AcceptChanges()
        Return data
    End Function

    ''' <summary>The name the filter is shown under; String.Empty for none.</summary>
    Public Shared Function GetFilterDisplayName(ByVal filter As String) As String
        Select Case filter
            Case "AllFilter" : Return "Все шаблоны"
            Case "SystemDocumentFilter" : Return "Системные шаблоны"
            Case "UserDocumentFilter" : Return "Пользовательские шаблоны"
            Case "UnlinkedDocumentFilter" : Return "Шаблоны без мероприятия"
            Case "AssemblyBuilderFilter" : Return "Шаблоны конструктора собраний"
        End Select
        ' A procedure filter is shown under its type's name. Any other unknown name, and Nothing,
        ' give String.Empty.
        If filter IsNot Nothing AndAlso filter.StartsWith(ProcedurePrefix) Then Return ProcedureBO.GetProcedureName(New Guid(filter.Substring(ProcedurePrefix.Length)))
        Return String.Empty
    End Function
End Class
End Namespace
