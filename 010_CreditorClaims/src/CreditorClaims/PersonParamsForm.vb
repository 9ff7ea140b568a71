' Hosts a web page in an embedded browser and exposes this form to the page's script, so the page
' can call the interface methods to load, recalculate and save a debtor's personal parameters for
' financial analysis. The constructor navigates to the page. The page then calls
' GetFAPersonParamsExternal, which builds a JSON profile from the debtor row and fetches the
' regional living wage, caching it in json_living_wage. Later calls to
' GetLivingWageAfterChangeWorkerCategory read only that cache, so they return empty until the
' profile has been requested. Saving writes the chosen worker category back to the debtor row and
' closes the form with OK.
Imports System.Web
Imports System.Web.Script.Serialization
Imports System.Windows.Controls
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports GALRIRIX.GARTARO.Common

Namespace CreditorClaims
''' <summary>
''' The WebBrowser control accepts an ObjectForScripting only from a COM-visible class, so this
''' attribute is required for the page script to reach these methods.
''' </summary>
<ComVisible(True)> _
Public Class PersonParamsForm
    Implements GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.FA.IExternalPersonParamsFinanaliz

    Private _url As String
    Private _deptorId As Guid
    ''' <summary>
    ''' Holds the raw JSON from the most recent SaveFAPersonParamsExternal call. It is public, so it
    ''' stays readable from outside the form.
    ''' </summary>
    Public _savedParamsJson As String
    ''' <summary>
    ''' Cache of the living-wage JSON for the debtor's region. It stays empty until
    ''' GetFAPersonParamsExternal has run.
    ''' </summary>
    Private json_living_wage As String = String.Empty

    ''' <summary>
    ''' Конструктор
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ByVal deptorId As Guid)
        ' Этот вызов является обязательным для конструктора.
        InitializeComponent()
        ' Добавьте все инициализирующие действия после вызова InitializeComponent().
        WebBrowserFinanalizPerson.ObjectForScripting = Me
        ' The path must be an absolute URI, because NavigateToParams builds it with
        ' UriKind.Absolute, which throws on a relative string.
        _url = GALRIRIX.GARTARO.WebForms.Helpers.PathHelper.FaPersonParamsIndexPath
        _deptorId = deptorId
        Me.NavigateToParams()
    End Sub

    Public Sub NavigateToParams()
        Me.WebBrowserFinanalizPerson.Navigate(New Uri(Me._url, UriKind.Absolute))
    End Sub

    ''' <summary>
    ''' Получение информации о заемщике
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetFAPersonParamsExternal() As String Implements GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.FA.IExternalPersonParamsFinanaliz.GetFAPersonParamsExternal
        ' Uses the first Deptor row returned for the id. If no row comes back, Item(0) throws.
        Dim drRow As GALRIRIX.GARTARO.Data.DeptorDS.DeptorRow = GALRIRIX.GARTARO.Data.BO.DeptorBO.GetById(_deptorId).Deptor.Item(0)
        ' Name parts that are DBNull become empty strings before they are joined into the full
        ' name.
        Dim deptor_fio As String = StringUtils.FullName(GALRIRIX.GARTARO.Data.BO.ManagerProcedureBO.CheckDBNull(drRow, "first_name", String.Empty), GALRIRIX.GARTARO.Data.BO.ManagerProcedureBO.CheckDBNull(drRow, "middle_name", String.Empty), GALRIRIX.GARTARO.Data.BO.ManagerProcedureBO.CheckDBNull(drRow, "last_name", String.Empty))
        Dim json_deptor As String = drRow.json
        Dim list_dependents As New List(Of Object)
        Dim deserializer As New JavaScriptSerializer
        Dim count_full_living_wage As Integer = 0
        Dim count_half_living_wage As Integer = 0
        If Not String.IsNullOrEmpty(json_deptor) Then
            ' DeserializeObject returns a Dictionary(Of String, Object) for a JSON object, and the
            ' member access below is late-bound on it.
            Dim obj As Object = deserializer.DeserializeObject(json_deptor)
            If obj.ContainsKey("dependents") Then
                ' Each dependent's name is built as last, first and middle, joined by single
                ' spaces, with empty parts skipped. Trim removes the leading space left by an
                ' empty last name. Example: last "", first "B", middle "C" gives "B C".
                For Each elem As Object In CType(obj("dependents"), Object())
                    Dim fio As String = elem("lastName").ToString()
                    Dim name As String = elem("firstName").ToString()
                    If Not String.IsNullOrEmpty(name) Then
                        fio = fio & " " & name
                        fio = fio.Trim()
                    End If
                    Dim otchestvo As String = elem("middleName").ToString()
                    If Not String.IsNullOrEmpty(otchestvo) Then
                        fio = fio & " " & otchestvo
                        fio = fio.Trim()
                    End If
                    list_dependents.Add(New Bankruptcy.PersonRecord(Of String, String)(fio, elem("birthDate").ToString()))
                    If elem.ContainsKey("livingWageType") Then
                        If elem("livingWageType") = "полный" Then
                            count_full_living_wage += 1
                        End If
                        If elem("livingWageType") = "половина" Then
                            count_half_living_wage += 1
                        End If
                    Else
                        count_full_living_wage += 1
                    End If
                Next
            End If
        End If

        ' Category codes: 2 working age, 1 pensioner. The page sends the same codes back as
        ' workerCategory.
        Dim is_employable_string As Integer = 2
        ' Category 2 is the default. The pensioner flag alone switches it to 1, and is_employable
        ' is not read here.
        If drRow.is_pensioner Then
            is_employable_string = 1
        End If

        Dim deptorAddress As String = String.Empty
        ' The use_fact_region_for_living_wage flag picks region2 over region1. A null region
        ' leaves the address empty.
        If Not drRow.use_fact_region_for_living_wage Then
            If Not drRow.Isregion1Null Then
                deptorAddress = drRow.region1
            End If
        Else
            If Not drRow.Isregion2Null Then
                deptorAddress = drRow.region2
            End If
        End If

        ' When the helper returns False, the region string is replaced with the full address from
        ' GetDeptorAddress, which receives the same fact-region flag as its last argument.
        If Not GALRIRIX.GARTARO.Data.RegionAddressHelper.ShowInfoAboutRegionNotInRegionList(deptorAddress) Then
            If Not drRow.use_fact_region_for_living_wage Then
                deptorAddress = GALRIRIX.GARTARO.Data.BO.DeptorBO.GetDeptorAddress(drRow.deptor_id, Nothing, False)
            Else
                deptorAddress = GALRIRIX.GARTARO.Data.BO.DeptorBO.GetDeptorAddress(drRow.deptor_id, Nothing, True)
            End If

        End If

        Dim wageBridge As New LivingWageBridge
        Dim deptorLivingWage As String = String.Empty
        Dim dependentLivingWage As String = String.Empty

        ' The fetched JSON is stored on the form so a later category change can reuse it without a
        ' second lookup.
        Me.json_living_wage = wageBridge.GetLivingWageDeptor(deptorAddress)
        If Not Me.json_living_wage = String.Empty Then
            Dim jsonSerializer As New JavaScriptSerializer
            Dim dict_living_wage As Dictionary(Of String, Object)
            dict_living_wage = jsonSerializer.Deserialize(Of Dictionary(Of String, Object))(Me.json_living_wage)
            If Not dict_living_wage Is Nothing Then
                ' Only the sum that matches the debtor's category is kept: employable_sum for 2
                ' and pensioner_sum for 1. A missing or null key leaves the sum empty.
                If dict_living_wage.ContainsKey("employable_sum") Then
                    If Not dict_living_wage("employable_sum") Is Nothing Then
                        If is_employable_string = 2 Then
                            deptorLivingWage = dict_living_wage("employable_sum").ToString()
                        End If
                    End If
                End If

                If dict_living_wage.ContainsKey("pensioner_sum") Then
                    If Not dict_living_wage("pensioner_sum") Is Nothing Then
                        If is_employable_string = 1 Then
                            deptorLivingWage = dict_living_wage("pensioner_sum").ToString()
                        End If
                    End If
                End If

                ' The infant sum is sent only when at least one dependent was parsed. Otherwise
                ' the dependents' living wage stays empty.
                If dict_living_wage.ContainsKey("infant_sum") Then
                    If Not dict_living_wage("infant_sum") Is Nothing Then
                        If list_dependents.Count > 0 Then
                            dependentLivingWage = dict_living_wage("infant_sum").ToString()
                        End If
                    End If
                End If
            End If
        End If

        ' The profile holds, in order: the full name, the category code as text, the debtor's sum,
        ' the dependents array, the dependents' sum and an empty final field. It is serialized to
        ' JSON for the page.
        Dim obj_result As Object = New CardIndex.DebtorProfile(Of String, String, String, Object(), String, String)(deptor_fio, is_employable_string.ToString(), deptorLivingWage, list_dependents.ToArray(), dependentLivingWage, "")
        Return deserializer.Serialize(obj_result)
    End Function

    ''' <summary>
    ''' Сохранение выбранного параметра трудоспособен / нетрудоспособен
    ''' </summary>
    ''' <param name="json"></param>
    ''' <remarks></remarks>
    Public Sub SaveFAPersonParamsExternal(ByVal json As String) Implements GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.FA.IExternalPersonParamsFinanaliz.SaveFAPersonParamsExternal
        ' The raw JSON is stored before parsing, so it is kept even if the parsing or the update
        ' below throws.
        Me._savedParamsJson = json

        Dim dict_parse As Dictionary(Of String, Object)
        Dim jsonSerializer As New JavaScriptSerializer
        dict_parse = jsonSerializer.Deserialize(Of Dictionary(Of String, Object))(Me._savedParamsJson)
        Dim oDeptorDS As GALRIRIX.GARTARO.Data.DeptorDS = GALRIRIX.GARTARO.Data.BO.DeptorBO.GetById(_deptorId)
        Dim drRow As GALRIRIX.GARTARO.Data.DeptorDS.DeptorRow = oDeptorDS.Deptor.Item(0)

        ' The row is written only when the flags actually change. Example: category 2 with
        ' is_employable False sets employable and clears pensioner, then saves. Category 1 for
        ' someone already a pensioner saves nothing.
        If dict_parse("workerCategory") = 1 AndAlso Not drRow.is_pensioner Then
            drRow.is_employable = False
            drRow.is_pensioner = True
            GALRIRIX.GARTARO.Data.BO.DeptorBO.Update(oDeptorDS)
        ElseIf dict_parse("workerCategory") = 2 AndAlso Not drRow.is_employable Then
            drRow.is_employable = True
            drRow.is_pensioner = False
            GALRIRIX.GARTARO.Data.BO.DeptorBO.Update(oDeptorDS)
        End If

        ' Statistics are sent and the form closes with OK whether or not the row was updated. This
        ' includes a workerCategory other than 1 or 2.
        CType(GALRIRIX.GARTARO.UIBase.GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(Interop.Datamart.DMStatisticSections.FinancialAnalize)
        Me.DialogResult = DialogResult.OK

        Me.Close()
    End Sub

    ''' <summary>
    ''' Получение ПМ в зависимости от категории работоспособности
    ''' </summary>
    ''' <param name="workerCategory"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetLivingWageAfterChangeWorkerCategory(ByVal workerCategory As String) As String Implements GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.FA.IExternalPersonParamsFinanaliz.GetLivingWageAfterChangeWorkerCategory
        ' Mirrors the category-to-sum choice in GetFAPersonParamsExternal, but reads the cached
        ' JSON. The string argument is converted to a number for the comparisons, so "1" and "2"
        ' match. Any other value returns empty.
        Dim deptorLivingWage As String = String.Empty
        If Not Me.json_living_wage = String.Empty Then
            Dim jsonSerializer As New JavaScriptSerializer
            Dim dict_living_wage As Dictionary(Of String, Object)
            dict_living_wage = jsonSerializer.Deserialize(Of Dictionary(Of String, Object))(Me.json_living_wage)
            If Not dict_living_wage Is Nothing Then
                If dict_living_wage.ContainsKey("employable_sum") Then
                    If Not dict_living_wage("employable_sum") Is Nothing Then
                        If workerCategory = 2 Then
                            deptorLivingWage = dict_living_wage("employable_sum").ToString()
                        End If
                    End If
                End If

                If dict_living_wage.ContainsKey("pensioner_sum") Then
                    If Not dict_living_wage("pensioner_sum") Is Nothing Then
                        If workerCategory = 1 Then
                            deptorLivingWage = dict_living_wage("pensioner_sum").ToString()
                        End If
                    End If
                End If
            End If
        End If

        Return deptorLivingWage
    End Function

    ''' <summary>
    ''' Закрытие формы
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub CloseFAPersonParamsExternal() Implements GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.FA.IExternalPersonParamsFinanaliz.CloseFAPersonParamsExternal
        ' Closes without setting DialogResult, so a caller using ShowDialog gets Cancel rather
        ' than OK.
        Me.Close()
    End Sub

    Public Sub OnCheckNotIncludedReport() Implements GALRIRIX.GARTARO.WebForms.Interfaces.BrowsersExternal.FA.IExternalPersonParamsFinanaliz.OnCheckNotIncludedReport
        ' Only records an AverageSalary statistic; the form and the debtor data are left
        ' unchanged.
        CType(GALRIRIX.GARTARO.UIBase.GARTAROBaseController.Instance, MainMenuController).SendDatamartStatistic(Interop.Datamart.DMStatisticSections.AverageSalary)
    End Sub
End Class
End Namespace
