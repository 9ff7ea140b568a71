Imports GALRIRIX.GARTARO.UI

Namespace CreditorClaims
''' <summary>
''' The sections of the navigation panels, written from their callers: each group with its title,
''' command (the group command MainMenuController.DoCommand opens) and the sub-sections that
''' CheckedCommand counts as the group's.
''' </summary>
Public NotInheritable Class SectionCatalog

    Private Shared ReadOnly Groups As String()() = {
        New String() {"ActionSection", "Печать документов", "ActionNameSection", "По мероприятию", "ActionGroupSection", "По типу документа"},
        New String() {"ContactSection", "Контакты", "ContactSectionByType", "По типу", "ContactSectionByProcedure", "По процедуре"},
        New String() {"RegistrySection", "Реестр кредиторов", "RegistryClaimSection", "Список по требованиям", "RegistryCreditorSection", "Список по кредиторам"},
        New String() {"RegistryCurSection", "Текущие требования", "RegistryClaimCurSection", "Текущие требования", "RegistryCreditorCurSection", "Кредиторы по ТТ"},
        New String() {"RegistryBuildingsSection", "Реестр жилых помещений", "RegistryObjectBuildingsSection", "Список по объектам строительства", "RegistryClaimBuildingsSection", "Список по требованиям", "RegistryCreditorBuildingsSection", "Список по кредиторам"},
        New String() {"MailSection", "Делопроизводство", "MailInSection", "Входящие", "MailOutSection", "Исходящие", "MailRegistrySection", "Почтовые реестры", "MailAgreementSection", "Договоры", "MailOrderSection", "Приказы", "MailOtherSection", "Прочие"},
        New String() {"MassaSection", "Конкурсная масса", "MassaAllSectionByGroup", "По группам", "MassaAllSectionByList", "Списком", "MassaDeptorsPropertySection", "Имущество должника", "PersonalItemList", "Имущество", "Auction", "Торги"},
        New String() {"FASection", "Анализ"},
        New String() {"AccountingSection", "Доходы/Расходы", "AccountingAllSection", "Все операции", "AccountingIncomeSection", "Доходы", "AccountingOutcomeSection", "Расходы", "AccountingSummarySection", "Итоги"},
        New String() {"AssemblySection", "Собрания", "AssemblyCreditorSection", "Собрание кредиторов", "AssemblyCommitteeCreditorSection", "Комитет кредиторов", "AssemblyWorkerSection", "Собрание работников", "AssemblyDevelopers", "Собрание дольщиков"},
        New String() {"AnalyticsSection", "Аналитикс", "AnalyticsCardIndex", "Картотека", "AnalyticsRequestHistory", "История запросов", "AnalyticsProfile", "Профиль"}}

    ''' <summary>
    ''' The sections for the procedure shown. The list is the same for every procedure (Guid.Empty
    ''' when none is chosen); the builder-only and legal-entity-only sections follow the debtor
    ''' through their own IsVisible, the panels grey the procedure-bound ones.
    ''' </summary>
    Public Shared Function GetSections(procedureId As Guid) As GARTAROSection()
        Dim sections As New List(Of GARTAROSection)
        For Each g In Groups
            Dim section As GARTAROSection
            Select Case g(0)
                Case "RegistryBuildingsSection"
                    section = New GARTAROSectionBuilder(g(1), g(0), g(0))
                Case "FASection"
                    section = New GARTAROSectionNotPhysical(g(1), g(0), g(0))
                Case "AnalyticsSection"
                    section = New GARTAROSectionNotMaxDeptor(g(1), g(0), g(0))
                Case Else
                    section = New GARTAROSection(g(1), g(0), g(0))
            End Select
            section.Images = New SectionImages(g(0))
            Dim subs As New List(Of ActionSubdivisionSimple)
            For i = 2 To g.Length - 1 Step 2
                subs.Add(New ActionSubdivisionSimple(New GALRIRIX.Common.UI.Base.Action(g(i), g(i + 1))))
            Next
            section.ActionSubdivision = subs.ToArray()
            sections.Add(section)
        Next
        Return sections.ToArray()
    End Function

    ''' <summary>The group a section command belongs to; a group command or an unknown one maps to itself.</summary>
    Public Shared Function GetSectionName(command As String) As String
        For Each g In Groups
            For i = 2 To g.Length - 1 Step 2
                If g(i) = command Then Return g(0)
            Next
        Next
        Return command
    End Function

    ''' <summary>The group commands, as the manager menu lists them after its own entries.</summary>
    Public Shared ReadOnly Property SectionActions As GALRIRIX.Common.UI.Base.Action()
        Get
            Return Groups.Select(Function(g) New GALRIRIX.Common.UI.Base.Action(g(0), g(1))).ToArray()
        End Get
    End Property

    ''' <summary>Every section's commands run through the main controller.</summary>
    Public Shared Function GetControllerByTitle(title As String) As IController
        Return GALRIRIX.GARTARO.UIBase.GARTAROBaseController.Instance
    End Function

    ''' <summary>The sections' panel menus; the section controllers define theirs empty.</summary>
    Public Shared Function GetPanelActions(title As String) As MenuEntry()
        Return New MenuEntry() {}
    End Function

End Class

''' <summary>The fixed section list of the earlier section panel: the catalog's sections with no procedure.</summary>
Public NotInheritable Class GartaroSectionCatalog
    Public Shared ReadOnly Property Sections As GARTAROSection()
        Get
            Return SectionCatalog.GetSections(Guid.Empty)
        End Get
    End Property
End Class
End Namespace
