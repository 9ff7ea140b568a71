' Exposes a procedure's publication details (newspaper, Fedresurs, creditor registry close date
' and procedure start) to a hosted page as JSON, and handles calls coming back from that page.
' GetContentForTab reads the shared ManProc row through base-class helpers and fills a
' ManProcPublishInfoTab. When the procedure has no newspaper contact, it fills in a default
' contact found by a fixed INN. OpenNewsPaperLookup opens a modal background form and returns a
' new id for that request, and TabReady reports the tab as loaded to the owning form.
Imports GALRIRIX.GARTARO.Analytics
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Filters
Imports GALRIRIX.GARTARO.Model
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.WebForms.Interfaces
Imports GALRIRIX.GARTARO.WebForms.Model
Imports GALRIRIX.GARTARO.Interop
Imports GALRIRIX.GARTARO.ManagerProcedureSerialization

Namespace CreditorClaims

<System.Runtime.InteropServices.ComVisible(True)>
Public Class PublishInfoTab
    Inherits ProcedureTabBase
    Implements IManagerProcedurePropsPublishTabExternal(Of ManProcPublishInfoTab)

    Public Sub New(ByVal ownerForm As Form, ByVal procedureRow As ManagerProcedureDS.ManagerProcedureRow, ByVal debtorRow As DeptorDS.DeptorRow, ByVal managerRow As ManagerDS.ManagerRow)
        ' The owner form must implement IManagerProcedureForm, because DirectCast throws
        ' InvalidCastException for any other form.
        MyBase.New(DirectCast(ownerForm, IManagerProcedureForm), procedureRow, debtorRow, managerRow)

    End Sub

    Public Function GetTabName() As String Implements IManagerProcedureExternalTab.GetTabName
        Return "publishInfo"
    End Function

    Public Function GetContentForTab() As String Implements IManagerProcedureExternalTab.GetContentForTab
        Dim debugMode As Boolean = False


        Dim result = New ManProcPublishInfoTab() With
            {
                .IsEnterprise = CBool(IsEnterprise.ToString()),
                .IsDebug = debugMode,
                .ProcedureType = DBCommon.GetShortCurrentProcedureName(DBCommon.GetProcedureType(ManProc.procedure_id)),
                .NewsPaper = GetContactFromRow(ManProc, "newspaper_contact_id"),
                .NewsPaperPublishDate = FormatDate(ManProc, "publication_date"),
                .NewsPaperNumber = GetStringValue(ManProc, "newspaper_no"),
                .NewsPaperMessageNumber = GetStringValue(ManProc, "poster_no"),
                .FedresursPublishDate = FormatDate(ManProc, "fedresurs_date"),
                .FedresursMessageNumber = GetStringValue(ManProc, "fedresurs_number"),
                .CreditorRegistryCloseDate = FormatDate(ManProc, "registryclose_date")
            }
        ' BeginFoundation is a nested object, so its members are set after the initializer, which
        ' only covers top-level properties.
        result.BeginFoundation.IsDefinition = GetBoolValue(ManProc, "beginFoundation")
        result.BeginFoundation.DocDate = FormatDate(ManProc, "procedure_start")
        result.BeginFoundation.ResoluteDate = FormatDate(ManProc, "proc_start_resolute")

        ' An empty ContactId means no newspaper contact is stored on the procedure. The first
        ' contact with the fixed INN then becomes the default, and nothing changes if none is
        ' found.
        If result.NewsPaper.ContactId = Guid.Empty Then
            Dim ds = ContactBO.ExistsByINN("7707120552", Nothing)

            If ds.Contact.Count > 0 Then
                result.NewsPaper.ContactId = ds.Contact(0).contact_id
                ' The title uses lastname and falls back to ContactFullName when lastname is null
                ' or empty. IIf evaluates both branches before choosing.
                result.NewsPaper.Title = CStr(IIf(String.IsNullOrEmpty(ds.Contact(0).lastname), ds.Contact(0).ContactFullName, ds.Contact(0).lastname))
            End If
        End If

        ' The page receives the whole tab state as one JSON string.
        Return Newtonsoft.Json.JsonConvert.SerializeObject(result)
    End Function

    Public Sub ShowInfoMessage(message As String) Implements IManagerProcedurePropsPublishTabExternal(Of ManProcPublishInfoTab).ShowInfoMessage
        Alert.Info(Nothing, message)
    End Sub

    Public Function OpenNewsPaperLookup() As String Implements IManagerProcedurePropsPublishTabExternal(Of ManProcPublishInfoTab).OpenNewsPaperLookup
        ' A fresh GUID per call gives each lookup request its own id, which is passed to the modal
        ' form and returned to the caller.
        Dim procId As Guid = Guid.NewGuid()
        Dim args As New BwFormArgs(procId, "OpenNewsPaperLookup", String.Empty, String.Empty)
        Parent.OpenModalBackgroundForm(args)

        Return procId.ToString()
    End Function

    Public Sub TabReady() Implements IManagerProcedurePropsPublishTabExternal(Of ManProcPublishInfoTab).TabReady
        Parent.SetTabReady("publish")
    End Sub
End Class

End Namespace
