' Defines fixed identifier strings for template-list commands and a shared Action object per
' command, each built from an identifier, a Russian text and an image file name. Each
' ActionDefinitions entry reuses an ActionNames constant as its first argument, so code can
' compare an action's identifier against these constants.
Imports GALRIRIX.Common.UI.Base

Namespace CreditorClaims
    Public Class TemplateActions
        ''' <summary>
        ''' Each constant's value equals its own member name, so an identifier read back as text
        ''' maps one-to-one onto these constants.
        ''' </summary>
        Public Class ActionNames
            Public Const Refresh As String = "Refresh"
            Public Const EditGridSettings As String = "EditGridSettings"
            Public Const NewTemplate As String = "NewTemplate"
            Public Const EditTemplate As String = "EditTemplate"
            Public Const TemplateProperties As String = "TemplateProperties"
            Public Const CloneTemplate As String = "CloneTemplate"
            Public Const DeleteTemplate As String = "DeleteTemplate"
            Public Const TemplateLookup As String = "TemplateLookup"
        End Class

        Public Class ActionDefinitions
            ''' <summary>
            ''' Only this entry passes an explicit ActionTypes value, None, with empty texts; the
            ''' others use the three-argument constructor.
            ''' </summary>
            Public Shared EmptyAction As Action = New Action("", "", "", ActionTypes.None)
            Public Shared RefreshAction As Action = New Action(ActionNames.Refresh, "Обновить", "refresh.gif")
            Public Shared GridSettingsAction As Action = New Action(ActionNames.EditGridSettings, "Свойства таблицы", "grouping.png")
            Public Shared NewTemplateAction As Action = New Action(ActionNames.NewTemplate, "Новый шаблон", "new.gif")
            Public Shared EditTemplateAction As Action = New Action(ActionNames.EditTemplate, "Открыть шаблон в MS Word", "Doc-Word.png")
            Public Shared TemplatePropertiesAction As Action = New Action(ActionNames.TemplateProperties, "Свойства шаблона", "edit.gif")
            Public Shared CloneTemplateAction As Action = New Action(ActionNames.CloneTemplate, "Клонировать шаблон", "clone_template.png")
            Public Shared DeleteTemplateAction As Action = New Action(ActionNames.DeleteTemplate, "Удалить шаблон", "del.gif")
        End Class
    End Class
End Namespace
