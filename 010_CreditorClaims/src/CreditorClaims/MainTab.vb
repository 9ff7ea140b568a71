' Feeds the main tab of the procedure properties form. GetContentForTab reads the procedure,
' debtor and manager rows held by ProcedureTabBase into a ManProcGeneralTab object and returns it
' as JSON. The Open* methods ask the parent form to open a modal background form, identified by a
' fresh GUID and an action name, and return that GUID as a string. The Load* methods return
' contact lists as JSON arrays of id and title pairs.
Imports System.Runtime.InteropServices
Imports Newtonsoft.Json
Imports GALRIRIX.GARTARO.WebForms.Interfaces
Imports GALRIRIX.GARTARO.WebForms.Model
Imports GALRIRIX.GARTARO.ManagerProcedureSerialization

Namespace CreditorClaims
''' <summary>
''' Marked COM-visible so its public members can be called through COM.
''' </summary>
<ComVisibleAttribute(True)> _
Public Class MainTab
    Inherits ProcedureTabBase
    Implements IManagerProcedurePropsMainTabExternal(Of ManProcGeneralTab)

    Public Sub New(parentForm As Form, procedureRow As GALRIRIX.GARTARO.Data.ManagerProcedureDS.ManagerProcedureRow, debtorRow As GALRIRIX.GARTARO.Data.DeptorDS.DeptorRow, managerRow As GALRIRIX.GARTARO.Data.ManagerDS.ManagerRow)
        MyBase.New(CType(parentForm, IManagerProcedureForm), procedureRow, debtorRow, managerRow)
    End Sub

    Public Function GetTabName() As String Implements IManagerProcedurePropsMainTabExternal(Of ManProcGeneralTab).GetTabName
        Return "main"
    End Function

    Public Function GetContentForTab() As String Implements IManagerProcedurePropsMainTabExternal(Of ManProcGeneralTab).GetContentForTab
        ' Always False here, so the serialized model never reports debug mode.
        Dim isDebug = False

        ' The base helpers turn null or missing columns into empty strings. Dates use the short
        ' date format, and the meeting time comes from the same next_session_date column,
        ' formatted as HH:mm.
        Dim result = New ManProcGeneralTab() With {
            .IsEnterprise = IsEnterprise,
            .IsDebug = isDebug,
            .CourtCaseNumber = GetStringValue(ManProc, "verdict_def_id"),
            .DeclarationDate = FormatDate(ManProc, "declaration_date"),
            .Court = GetContactFromRow(ManProc, "contact_id"),
            .CourtMeetingDate = FormatDate(ManProc, "next_session_date"),
            .CourtMeetingTime = FormatTime(ManProc, "next_session_date"),
            .FinishDate = FormatDate(ManProc, "procedure_finish"),
            .ContinueDate = FormatDate(ManProc, "procedure_continue")
            }

        ' Debtor, Manager, ProcedureType, Declarant, Judge and the two foundation members are
        ' filled after construction, so ManProcGeneralTab must already hold non-null instances of
        ' them.
        result.Debtor.Title = Debtor.fullname
        result.Debtor.ShortTitle = GetStringValue(ManProc, "d_name")

        result.Manager.Title = GetFullName(Manager)
        result.Manager.ContactId = Manager.manager_id

        result.ProcedureType.Title = GetStringValue(ManProc, "p_readablename")
        ' The short title is looked up from the procedure type id, while Title comes from the
        ' row's p_readablename column.
        result.ProcedureType.ShortTitle = GALRIRIX.GARTARO.Data.DBCommon.GetShortCurrentProcedureName(GALRIRIX.GARTARO.Data.DBCommon.GetProcedureType(ManProc.procedure_id))
        result.ProcedureType.TypeId = ManProc.procedure_id

        ' The declarant type is 'Должник' only when both declarant_id and declarant_name are null;
        ' any stored id or name makes it 'Другой'. In that case the id is copied only if it is
        ' present.
        If (ManProc.Isdeclarant_idNull And ManProc.Isdeclarant_nameNull) Then
            result.Declarant.ContactType = "Должник"
        Else
            result.Declarant.ContactType = "Другой"

            If (Not ManProc.Isdeclarant_idNull) Then
                result.Declarant.ContactId = ManProc.declarant_id
            End If

            result.Declarant.Title = GetStringValue(ManProc, "declarant_name")
        End If

        result.Judge.Title = GetStringValue(ManProc, "judge_name")

        ' Both foundation flags are read with GetBoolValue, so a null column reads as False.
        result.BeginFoundation.IsDefinition = GetBoolValue(ManProc, "beginFoundation")
        result.BeginFoundation.DocDate = FormatDate(ManProc, "procedure_start")
        result.BeginFoundation.ResoluteDate = FormatDate(ManProc, "proc_start_resolute")

        result.ManagerAssingFoundation.AsBeginFoundation = GetBoolValue(ManProc, "appointFoundation")
        result.ManagerAssingFoundation.DocDate = FormatDate(ManProc, "assigned_manager_date")
        result.ManagerAssingFoundation.ResoluteDate = FormatDate(ManProc, "assigned_manager_resolute")

        result.PlanApproved = GetBoolValue(ManProc, "rd_plan_is_approved")

        Return JsonConvert.SerializeObject(result)
    End Function

    ''' <summary>
    ''' Each call creates a new GUID and passes it both in BwFormArgs and back to the caller, so the
    ''' caller holds the id that was sent with this request.
    ''' </summary>
    Public Function OpenDebtorProps() As String Implements IManagerProcedurePropsMainTabExternal(Of ManProcGeneralTab).OpenDebtorProps
        Dim backFormId = Guid.NewGuid()
        Dim args = New BwFormArgs(backFormId, "OpenDebtorProps", String.Empty, String.Empty)

        Parent.OpenModalBackgroundForm(args)

        Return backFormId.ToString()
    End Function

    ''' <summary>
    ''' Follows the same pattern as OpenDebtorProps, with the action name "OpenManagerProps".
    ''' </summary>
    Public Function OpenManagerProps() As String Implements IManagerProcedurePropsMainTabExternal(Of ManProcGeneralTab).OpenManagerProps
        Dim backFormId = Guid.NewGuid()
        Dim args = New BwFormArgs(backFormId, "OpenManagerProps", String.Empty, String.Empty)

        Parent.OpenModalBackgroundForm(args)

        Return backFormId.ToString()
    End Function

    Public Function OpenManagerList() As String Implements IManagerProcedurePropsMainTabExternal(Of ManProcGeneralTab).OpenManagerList
        Dim backFormId = Guid.NewGuid()
        Dim args = New BwFormArgs(backFormId, "OpenManagerList", String.Empty, String.Empty)

        Parent.OpenModalBackgroundForm(args)

        Return backFormId.ToString()
    End Function

    Public Sub OpenKadArbitrCase(url As String) Implements IManagerProcedurePropsMainTabExternal(Of ManProcGeneralTab).OpenKadArbitrCase
        Parent.OpenKadArbitr(url)
    End Sub

    ''' <summary>
    ''' Selects court contacts by the Court type GUID, with Guid.Empty as the second argument; each
    ''' row becomes a ManProcContact holding its id and full name.
    ''' </summary>
    Public Function LoadCourtsFromDB() As String Implements IManagerProcedurePropsMainTabExternal(Of ManProcGeneralTab).LoadCourtsFromDB
        Dim rows = GALRIRIX.GARTARO.Data.BO.ContactBO.GetByTypeId(GALRIRIX.GARTARO.Data.DBCommon.GetGuid(GALRIRIX.GARTARO.Data.DBCommon.ContactType.Court), Guid.Empty)

        Dim result As New List(Of Object)

        For Each row In rows.Contact
            result.Add(New ManProcContact() With {.ContactId = row.contact_id, .Title = row.ContactFullName})
        Next

        Return JsonConvert.SerializeObject(result)
    End Function

    ''' <summary>
    ''' Uses the same mapping as LoadCourtsFromDB, for contacts of the Physic type.
    ''' </summary>
    Public Function LoadPhysicsFromDB() As String Implements IManagerProcedurePropsMainTabExternal(Of ManProcGeneralTab).LoadPhysicsFromDB
        Dim rows = GALRIRIX.GARTARO.Data.BO.ContactBO.GetByTypeId(GALRIRIX.GARTARO.Data.DBCommon.GetGuid(GALRIRIX.GARTARO.Data.DBCommon.ContactType.Physic), Guid.Empty)

        Dim result As New List(Of Object)

        For Each row In rows.Contact
            result.Add(New ManProcContact() With {.ContactId = row.contact_id, .Title = row.ContactFullName})
        Next

        Return JsonConvert.SerializeObject(result)
    End Function

    ''' <summary>
    ''' Any contact may be a declarant, so every contact returned by GetAll is listed.
    ''' </summary>
    Public Function LoadDeclarantsFromDB() As String Implements IManagerProcedurePropsMainTabExternal(Of ManProcGeneralTab).LoadDeclarantsFromDB
        Dim rows = GALRIRIX.GARTARO.Data.BO.ContactBO.GetAll("")

        Dim result As New List(Of Object)

        For Each row In rows.Contact
            result.Add(New ManProcContact() With {.ContactId = row.contact_id, .Title = row.ContactFullName})
        Next

        Return JsonConvert.SerializeObject(result)
    End Function

    ''' <summary>
    ''' Reports the tab as ready to the parent under the key "main", the same string GetTabName
    ''' returns.
    ''' </summary>
    Public Sub TabReady() Implements IManagerProcedurePropsMainTabExternal(Of ManProcGeneralTab).TabReady
        Parent.SetTabReady("main")
    End Sub

    Public Function OpenProcedureContinueHistoryForm() As String Implements IManagerProcedurePropsMainTabExternal(Of ManProcGeneralTab).OpenProcedureContinueHistoryForm
        Dim backFormId = Guid.NewGuid()
        Dim args = New BwFormArgs(backFormId, "OpenProcedureContinueHistoryForm", String.Empty, String.Empty)

        Parent.OpenModalBackgroundForm(args)

        Return backFormId.ToString()
    End Function

    ''' <summary>
    ''' The base constructor stores Parent as a Form, so TryCast yields that form as the owner of
    ''' the warning.
    ''' </summary>
    Public Sub ShowWarningError(message As String) Implements IManagerProcedurePropsMainTabExternal(Of ManProcGeneralTab).ShowWarningError
        GALRIRIX.GARTARO.Common.Alert.Warning(TryCast(Parent, Form), message)
    End Sub

End Class
End Namespace
