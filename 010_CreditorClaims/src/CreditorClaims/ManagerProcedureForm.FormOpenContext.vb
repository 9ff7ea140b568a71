' Opens desktop dialogs and lookups when a procedure page asks for them, and turns each user
' choice into a JSON string the page can read. A FormOpenContext carries the request, the owning
' form and the result holders. ProcessFormRequest switches on the requested form name, shows the
' matching dialog modally and serializes a small result object into ResultJson. It then copies
' that text into ResultArgs.Data and WorkArgs.Result. OpenFormAndGetStringData builds a context,
' runs it on the calling thread and reads ResultJson back. Some branches also change state, such
' as the owner's selected manager id or the manager's stored insurance data.
Imports system.ComponentModel
Imports GARTARO.Data.CS.Managers.Insurance
Imports GARTARO.Data.CS.Managers.Insurance.Models
Imports GARTARO.Data.CS.Managers.Insurance.Forms
Imports GARTARO.Data.CS.Managers.Insurance.Controller
Imports GARTARO.FM
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.ManagerProcedureSerialization
Imports GALRIRIX.GARTARO.UIBase.Lookup
Imports GALRIRIX.GARTARO.UIBase.Lookup.StandartLookup
Imports GALRIRIX.GARTARO.Analytics
Imports Newtonsoft.Json

Namespace CreditorClaims
Partial Public Class ManagerProcedureForm
    Inherits System.Windows.Forms.Form
    Implements GALRIRIX.GARTARO.WebForms.Interfaces.IManagerProcedurePropsExternal
    Implements GALRIRIX.GARTARO.WebForms.Interfaces.IManagerProcedureForm

    ''' <summary>
    ''' Holds one request and its answer. Args.FormName picks the branch and Owner supplies ids and
    ''' helpers. ResultArgs and WorkArgs must be set before ProcessFormRequest runs, because its
    ''' last two steps write into both.
    ''' </summary>
    Friend NotInheritable Class FormOpenContext
        Public Args As GALRIRIX.GARTARO.WebForms.Model.BwFormArgs
        Public ResultJson As String
        Public ResultArgs As GALRIRIX.GARTARO.WebForms.Model.BwFormArgs
        Public WorkArgs As DoWorkEventArgs
        Public Owner As ManagerProcedureForm

        ''' <summary>
        ''' An unknown form name matches no branch, so ResultJson keeps its prior value (Nothing on
        ''' a fresh context), and that value is still copied out at the end.
        ''' </summary>
        Friend Sub ProcessFormRequest()
            Select Case Args.FormName
                Case "OpenDebtorProps"
                    Try
                        ' Uses the manager procedure id when one is set, and falls back to
                        ' _procedureId only when that id is Guid.Empty.
                        Dim procedureId As Guid = Guid.Empty
                        If Owner._managerProcedureId <> Guid.Empty Then
                            procedureId = Owner._managerProcedureId
                        Else
                            procedureId = Owner._procedureId
                        End If
                        Dim propertiesForm As New DebtorPropertiesForm(Owner._managerId, Owner._deptorId2, procedureId)
                        ' After OK the debtor is read again from the data layer, so the page gets
                        ' the saved names. Cancel returns an empty ManProcDebtor.
                        If propertiesForm.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                            Dim deptor As DeptorDS = DeptorBO.GetById(Owner._deptorId2)
                            Dim fullName As String = deptor.Deptor(0).fullname
                            ' If reading the debtor row fails, the error is logged and an empty
                            ' debtor is returned, so this branch still produces JSON.
                            Try
                                Dim debtorInfo As New ManProcDebtor() With {.Title = fullName, .DebtorId = deptor.Deptor(0).deptor_id, .ShortTitle = deptor.Deptor(0).name}
                                ResultJson = JsonConvert.SerializeObject(debtorInfo)
                            Catch innerEx As Exception
                                ManagerProcedureForm._log.ErrorFormat("Ошибка при получении данных о должнике: {0}", innerEx)
                                Dim emptyDebtor As New ManProcDebtor()
                                ResultJson = JsonConvert.SerializeObject(emptyDebtor)
                            End Try
                        Else
                            Dim noDebtor As New ManProcDebtor()
                            ResultJson = JsonConvert.SerializeObject(noDebtor)
                        End If
                        ' The analytics action is sent whether the dialog ended with OK or not,
                        ' but only if no exception was raised above.
                        GoogleAnalytics.Instance().SendAction("Должник", "Click", "Свойства процедуры")
                    Catch ex As Exception
                        ManagerProcedureForm._log.ErrorFormat("Ошибка при открытии свойств должника: {0}", ex)
                        Throw New Exception("Ошибка при открытии свойств должника", ex)
                    End Try

                Case "OpenManagerProps"
                    ' The dialog result is ignored, so the manager title is rebuilt and returned
                    ' even after Cancel.
                    Dim editForm As New ManagerEditForm(Owner._managerId, False)
                    editForm.ShowDialog()
                    Dim managerName As String = String.Empty
                    ' With a manager procedure id, the name comes from ManagerBO. Otherwise it is
                    ' built from the first row of the owner's loaded procedure data.
                    If Owner._managerProcedureId <> Guid.Empty Then
                        managerName = ManagerBO.GetManagerName(Owner._managerId, False, Nothing, False)
                    Else
                        managerName = Owner.GetManagerFullName(Owner._managerProcedureData.ManagerProcedure(0))
                    End If
                    Dim managerInfo As New ManProcManager() With {.Title = managerName, .ContactId = Owner._managerId}
                    ResultJson = JsonConvert.SerializeObject(managerInfo)

                Case "OpenManagerList"
                    ' The lookup allows several selections, but a result is produced only when
                    ' exactly one row is selected. Any other count after OK leaves ResultJson
                    ' unchanged.
                    Dim settings As New LookupSettings("Выбор АУ", New LookupFilter() {LFilters.Managers}, TypeLookup.MultiSelect)
                    Dim lookup As New FormLookup(settings)
                    If lookup.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                        If lookup.MyState.SelectRows(False).Count = 1 Then
                            Dim managers As IEnumerable(Of ManagerDS.ManagerRow) = lookup.MyState.SelectRows(True).Cast(Of ManagerDS.ManagerRow)()
                            ' Changing the owner's manager id affects later requests, because the
                            ' manager-props and insurance branches read it.
                            Owner._managerId = managers.ToList()(0).manager_id
                            Dim selectedManager As New ManProcManager() With {.Title = Owner.BuildArbitratorFullName(managers.ToList()(0)), .ContactId = managers.ToList()(0).manager_id}
                            ResultJson = JsonConvert.SerializeObject(selectedManager)
                        End If
                    Else
                        ResultJson = JsonConvert.SerializeObject(New ManProcManager())
                    End If

                Case "OpenNewsPaperLookup"
                    Dim settings As New LookupSettings("Выбор газеты", New LookupFilter() {LFilters.ContactsPress}, TypeLookup.SingleSelect)
                    Dim lookup As New FormLookup(settings)
                    If lookup.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                        Dim contacts As IEnumerable(Of ContactDS.ContactRow) = lookup.MyState.SelectRows(True).Cast(Of ContactDS.ContactRow)()
                        Dim contact As ContactDS.ContactRow = contacts.ToList()(0)
                        ' The title is the short name when that is not empty. Otherwise the full
                        ' name is built from the contact row.
                        Dim newspaper As New ManProcContact() With {.Title = If(String.IsNullOrEmpty(contact.shortname), Owner.BuildArbitratorFullName(contact), contact.shortname), .ContactId = contacts.ToList()(0).contact_id}
                        ResultJson = JsonConvert.SerializeObject(newspaper)
                    Else
                        ' Cancel answers with an empty JSON object here, not with a serialized
                        ' empty ManProcContact.
                        ResultJson = "{}"
                    End If

                Case "OpenCreditorRegistryHolderLookup"
                    Dim settings As New LookupSettings("Выбор реестродержателя", New LookupFilter() {LFilters.Contacts}, TypeLookup.SingleSelect)
                    Dim lookup As New FormLookup(settings)
                    Try
                        If lookup.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                            Dim contacts As IEnumerable(Of ContactDS.ContactRow) = lookup.MyState.SelectRows(True).Cast(Of ContactDS.ContactRow)()
                            Dim contact As ContactDS.ContactRow = contacts.ToList()(0)
                            ' Person contacts get a name built from the row. Every other contact
                            ' type uses lastname as the title.
                            If contact.type_id = DBCommon.GetGuid(DBCommon.ContactType.Person) Then
                                Dim personHolder As New ManProcContact() With {.Title = Owner.BuildArbitratorFullName(contact), .ContactId = contacts.ToList()(0).contact_id}
                                ResultJson = JsonConvert.SerializeObject(personHolder)
                            Else
                                Dim companyHolder As New ManProcContact() With {.Title = contacts.ToList()(0).lastname, .ContactId = contacts.ToList()(0).contact_id}
                                ResultJson = JsonConvert.SerializeObject(companyHolder)
                            End If
                        End If
                    Catch ex As Exception
                        ManagerProcedureForm._log.ErrorFormat("Ошибка при выборе реестродержателя: {0}", ex)
                        ResultJson = "{}"
                    End Try

                Case "OpenInsuranceList"
                    Dim managerData As ManagerDS = ManagerBO.GetById(Owner._managerId)
                    Dim managerRow As ManagerDS.ManagerRow = managerData.Manager(0)
                    ' The current insurance JSON and the older name and number fields are all
                    ' passed to the dialog as its starting data.
                    Dim insuranceJson As String = DBCommon.StringDBValue(managerRow, "insurance_json", DBCommon.DBTypeEnum.String)
                    Dim insuranceForm As New FormInsuranceMain(insuranceJson, DBCommon.StringDBValue(managerRow, "ensurence_name", DBCommon.DBTypeEnum.String), DBCommon.StringDBValue(managerRow, "ensurence_number", DBCommon.DBTypeEnum.String))
                    If insuranceForm.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                        ' On OK, the dialog's JSON replaces the stored value. If either older
                        ' field holds text, both are cleared, so only the JSON remains, and the
                        ' row is saved.
                        DBCommon.SetDbValue(managerRow, "insurance_json", CommonInsurance.GetJson(), DBCommon.DBTypeEnum.String)
                        If Not String.IsNullOrEmpty(DBCommon.StringDBValue(managerRow, "ensurence_name", DBCommon.DBTypeEnum.String)) Or Not String.IsNullOrEmpty(DBCommon.StringDBValue(managerRow, "ensurence_number", DBCommon.DBTypeEnum.String)) Then
                            DBCommon.SetDbValue(managerRow, "ensurence_name", String.Empty, DBCommon.DBTypeEnum.String)
                            DBCommon.SetDbValue(managerRow, "ensurence_number", String.Empty, DBCommon.DBTypeEnum.String)
                        End If
                        ManagerBO.Update(managerData)
                    End If
                    ' The manager is loaded again after any update, so the returned list reflects
                    ' what was stored.
                    Dim controller As New ManagerInsuranceController(ManagerBO.GetById(Owner._managerId))
                    ResultJson = JsonConvert.SerializeObject(New Global.Client.InsuranceListHolder(Of IList(Of ManagerInsurance))(controller.GetInsuranceList()))

                Case "AddNewInsurance"
                    Dim controller As New ManagerInsuranceController(ManagerBO.GetById(Owner._managerId))
                    controller.AddNewInsurance()
                    ' Only the newly added insurance is returned, wrapped in the same holder type
                    ' that the list branch uses for a whole list.
                    ResultJson = JsonConvert.SerializeObject(New Global.Client.InsuranceListHolder(Of ManagerInsurance)(controller.GetLastInsurance()))

                Case "OpenProcedureContinueHistoryForm"
                    Dim continueDate As Date? = Owner.EditProcedureContinueHistory()
                    ' A chosen date is formatted as day, month and year separated by dots. No date
                    ' gives an empty string, and either one is serialized as a quoted JSON string.
                    Dim dateText As String = If(continueDate.HasValue, continueDate.Value.ToString("dd.MM.yyyy"), String.Empty)
                    ResultJson = JsonConvert.SerializeObject(dateText)
            End Select
            ' Every branch that finishes without throwing reaches these two lines, so callers can
            ' use either ResultArgs.Data or WorkArgs.Result.
            ResultArgs.Data = ResultJson
            WorkArgs.Result = ResultArgs
        End Sub
    End Class

    ''' <summary>Opens the dialog the page names and returns its answer for the page (FormOpenContext).</summary>
    Private Function OpenFormAndGetStringData(formName As String) As String
        ' Args and ResultArgs are separate objects built from the same form name. WorkArgs is
        ' created only so the context has a target, since this caller reads ResultJson directly.
        Dim context As New FormOpenContext With {.Args = New GALRIRIX.GARTARO.WebForms.Model.BwFormArgs(Guid.Empty, formName, String.Empty, String.Empty),
            .ResultArgs = New GALRIRIX.GARTARO.WebForms.Model.BwFormArgs(Guid.Empty, formName, String.Empty, String.Empty),
            .WorkArgs = New DoWorkEventArgs(Nothing), .Owner = Me}
        context.ProcessFormRequest()
        Return context.ResultJson
    End Function

#Region "Внешние лист. Нужно свойства обрабатывать"
    ''' <summary>
    ''' The values start at 1, so a variable of this type left at its default of 0 matches none of
    ''' the named members.
    ''' </summary>
    Private Enum ProcedureAction2
        NewProcedure = 1
        EditProcedure = 2
        MoveProcedure = 3
    End Enum
#End Region
End Class
End Namespace
