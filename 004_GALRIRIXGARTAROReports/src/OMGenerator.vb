' Builds the printable report for an action in a case, either by returning a body saved earlier or
' by running an XSLT template over a parameter XML. GetActionReport chooses between the saved and
' generated paths. GenerateActionReport picks the action's first XSLT-type document and transforms
' the XML that CreateActionReportXml builds. That XML is a flat parameters element of CDATA field
' nodes. They are filled from saved parameter values and from manager, debtor, debt, registry
' queue and meeting agenda data.
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Common

Public Class OMGenerator
  Inherits BaseGenerator

  ''' <param name="ADocumentID">Документ.</param>
  ''' <param name="AProcedureID">Процедура.</param>
  Public Sub New( _
    ByVal ADocumentID As Guid, _
    ByVal AManProcID As Guid, _
    ByVal AManagerID As Guid, _
    ByVal AProcedureID As Guid, _
    ByVal ADeptorID As Guid)
    ' Forwards the identifiers to BaseGenerator with a fixed False flag, passing ADeptorID ahead
    ' of AProcedureID in the base argument order.
    MyBase.New(
      ADocumentID,
      AManProcID,
      AManagerID,
      ADeptorID,
      AProcedureID,
      False)
  End Sub

  ''' <summary>Формирование печатной формы сохраненного действия.</summary>
  ''' <param name="manproc_id">ID ФУ судебного дела.</param>
  ''' <param name="action_id">ID действия в судебном деле.</param>
  ''' <returns>Сгенерированный XSL документ.</returns>
  Public Shared Function GetActionReport(ByVal isLoad As Boolean, ByVal manproc_id As Guid, ByVal action_id As Guid) As String
    Dim ret_val As String = String.Empty

    ' When isLoad is set, the body stored with the action status is returned as saved; otherwise
    ' the report is rendered afresh. With no status row the result stays an empty string.
    If isLoad Then
      Dim dsDocuments = ActionStatusBO.GetById(manproc_id, action_id)

      If dsDocuments.ActionStatus.Count > 0 Then
        ret_val = dsDocuments.ActionStatus(0).document_body
      End If

    Else
      ret_val = GenerateActionReport(manproc_id, action_id)
    End If


    Return ret_val
  End Function

  Public Shared Function GenerateActionReport(ByVal manproc_id As Guid, ByVal action_id As Guid) As String
    ' Only the first manager-procedure row is used; its procedure_id is needed to find the
    ' documents attached to the action.
    Dim fn = ManagerProcedureBO.GetByManProcId(manproc_id, Nothing).ManagerProcedure(0)
    ' находим документ в приложении
    Dim dsDocTypes = ActionDocumentBO.GetByAction(fn.procedure_id, action_id)

    Dim returnValue As String = String.Empty

    ' Documents are tried in the order returned, and only the first qualifying XSLT document is
    ' rendered because of the Exit For; if none qualifies, the result is an empty string.
    For Each drDT In dsDocTypes.ActionDocument
      If Not drDT.Isdocument_idNull Then
        Dim dsDocument = DocumentBO.GetById(drDT.document_id)
        ' An XSLT document is one whose extend is neither word nor excel, as BaseGenerator tells them apart.
        If dsDocument.Document.Count > 0 AndAlso Not (dsDocument.Document(0).extend.EndsWith("word") OrElse dsDocument.Document(0).extend.EndsWith("excel")) Then
          Dim xsltProc As New Xml.Xsl.XslCompiledTransform
          Dim resStream As New System.IO.MemoryStream

          ' One specific document ID is excluded from rendering, and the loop moves on to the next
          ' attached document.
          If dsDocument.Document(0).document_id = Util.ConvertLongToGuid(447) Then
            Continue For
          End If

          ' Template names are resolved relative to the configured XSLT template root.
          Dim template = System.IO.Path.Combine(Common.Settings.Instance.AXsltTemplateRoot, dsDocument.Document(0).template)
          ' A missing template both alerts the user and aborts generation with an exception, so no
          ' report text is returned.
          If Not System.IO.File.Exists(template) Then
            Common.Alert.Warning(Nothing, "Не удалось найти шаблон документа: " + template + System.Environment.NewLine + "Проверьте правильность настроек пути каталога шаблонов документов.")

            Throw New FileNotFoundGenerationException("Не удалось найти шаблон документа: " + template)
          End If
          ' The stylesheet is loaded through a UserXmlResolver, which XslCompiledTransform also
          ' uses for any imports or includes the template references.
          xsltProc.Load(template, Nothing, New BO.UserXmlResolver)
          xsltProc.Transform(CreateActionReportXml(manproc_id, action_id, dsDocument.Document(0).document_id), Nothing, resStream)
          returnValue = System.Text.Encoding.UTF8.GetString(resStream.ToArray()).Substring(1)
          Exit For
        End If
      End If
    Next

    Return returnValue
  End Function

  ''' <summary>
  ''' Builds the XSLT input: an XML declaration and one parameters root whose children are field
  ''' nodes named like source.name, each holding its value as CDATA.
  ''' </summary>
  Public Shared Function CreateActionReportXml(ByVal manproc_id As Guid, ByVal action_id As Guid, ByVal document_id As Guid) As Xml.XmlDocument
    Dim xmlResult As New Xml.XmlDocument
    xmlResult.AppendChild(xmlResult.CreateXmlDeclaration("1.0", "UTF-8", Nothing))
    Dim xmlRoot = xmlResult.CreateElement("parameters")
    xmlResult.AppendChild(xmlRoot)

    ' конструируемые параметры
    Dim dsParams = ParamBO.GetById(document_id)

    ' Значения параметров
    Dim fn = ManagerProcedureBO.GetByManProcId(manproc_id, Nothing).ManagerProcedure(0)
    Dim dsValues As New DocumentParamValuesDS
    ' Only parameters with both param_id and parent_id are looked up, and all their values collect
    ' into the single dsValues dataset.
    For Each drFieldParam In dsParams.Params
      If Not drFieldParam.Isparam_idNull AndAlso Not drFieldParam.Isparent_idNull Then
        Dim act_id As Guid = action_id
        ' A parameter tied to a parent action reads its value from that action instead; an empty
        ' GUID counts as no parent.
        If Not drFieldParam.Isparent_action_idNull AndAlso drFieldParam.parent_action_id <> Guid.Empty Then
          act_id = drFieldParam.parent_action_id
        End If
        DocumentParamValuesBO.GetByParam( _
        fn.manproc_id, _
        act_id, _
        drFieldParam.parent_id, _
        drFieldParam.param_id, _
        dsValues)
      End If
    Next

    If dsValues.DocumentParamValues.Count > 0 Then
      ' Values are emitted newest first by generation_date, so when one field has values from
      ' several generations the latest appears first among its nodes.
      dsValues.DocumentParamValues.DefaultView.Sort = "generation_date DESC"
      For Each dvValue As System.Data.DataRowView In dsValues.DocumentParamValues.DefaultView
        Dim drValue As DocumentParamValuesDS.DocumentParamValuesRow = dvValue.Row
        xmlRoot.AppendChild( _
          XmlUtils.NewFieldNodeCDATA( _
            xmlResult, _
            drValue._datasource & "." & drValue._dataname, _
            drValue.param_value))
      Next
    End If

    ' The registry close date is emitted only alongside a publication date, and only when
    ' GetRegistryDateClosed returns something other than Date.MinValue.
    If Not fn.Ispublication_dateNull Then
      xmlRoot.AppendChild( _
                XmlUtils.NewFieldNodeCDATA( _
                  xmlResult, _
                  "managerprocedure.publication_date", _
                  Util.GetDate(fn.publication_date, Util.DateFormat.ShortDate)))
      Dim registryDateClosed = ManagerProcedureBO.GetRegistryDateClosed(fn)
      If Not Date.Equals(registryDateClosed, Date.MinValue) Then
        xmlRoot.AppendChild( _
                  XmlUtils.NewFieldNodeCDATA( _
                    xmlResult, _
                    "managerprocedure.registry_close_date", _
                    Util.GetDate(registryDateClosed, Util.DateFormat.ShortDate)))
      End If
    End If

    'member of manager
    Dim dsMngr As ManagerDS
    ' manager.memberof and, further down, deptor.employer are written only when the row exists and
    ' the column is not null; the name, address, debt, queue, judge and agenda fields are always
    ' written.
    dsMngr = ManagerBO.GetById(fn.manager_id, Nothing)
    If dsMngr.Manager.Count > 0 Then
      If Not dsMngr.Manager(0).IsmemberofNull Then
        xmlRoot.AppendChild( _
            XmlUtils.NewFieldNodeCDATA( _
            xmlResult, _
            "manager.memberof", _
            dsMngr.Manager(0).memberof))
      End If
    End If

    ' 2 manager_name
    xmlRoot.AppendChild( _
      XmlUtils.NewFieldNodeCDATA( _
      xmlResult, _
      "preconstructed.managername", _
      ManagerBO.GetManagerName(fn.manager_id, True, Nothing)))

    ' 3 manager_address
    xmlRoot.AppendChild( _
      XmlUtils.NewFieldNodeCDATA( _
      xmlResult, _
      "preconstructed.manageraddress", _
      ManagerBO.GetManagerAddress(fn.manager_id, Nothing)))

    ' 4 deptor_name
    xmlRoot.AppendChild( _
      XmlUtils.NewFieldNodeCDATA( _
      xmlResult, _
      "deptor.name", _
      System.Security.SecurityElement.Escape( _
        DeptorBO.GetDeptorName(fn.deptor_id, Nothing, Nothing))))

    'member of deptor
    Dim dsDeptor As DeptorDS
    dsDeptor = DeptorBO.GetById(fn.deptor_id, Nothing)
    If dsDeptor.Deptor.Count > 0 Then
      If Not dsDeptor.Deptor(0).IsemployerNull Then
        xmlRoot.AppendChild( _
            XmlUtils.NewFieldNodeCDATA( _
            xmlResult, _
            "deptor.employer", _
            dsDeptor.Deptor(0).employer.ToString))
      End If
    End If

    ' 5 общая сумма всех взысканий
    Dim dsDeptorDebtValue = DeptorDebtsBO.GetDebtsCollection(manproc_id, TimeProvider.Now.Date)
    ' Sums ExactSumm over the debt-collection rows as of today, skipping nulls. The total is
    ' written with two decimals and then reused as the amount to spread over the queues.
    Dim sumExact As Double = 0
    For Each drValue As DeptorsDebtDS.DeptorsDebtRow In dsDeptorDebtValue.DeptorsDebt
      If Not drValue.IsExactSummNull Then
        sumExact += drValue.ExactSumm
      End If
    Next
    xmlRoot.AppendChild( _
      XmlUtils.NewFieldNodeCDATA( _
      xmlResult, _
      "deptordebts.exactsum", _
      sumExact.ToString("0.00")))

    ' 6 % удержание в пользу, 7 % удержание в пользу за счет первой очереди, 8 % удержание в пользу за счет второй очереди, 9 % удержание в пользу за счет третьей очереди
    Dim precent As Double = 100.0: Dim _VDate = Date.Now.Date
    ' The collected total is allocated to registry queues 1, 2 and 3 in turn, where each queue's
    ' outstanding debt is its claims minus its payments as of today. If the remainder covers that
    ' debt, the percent is 100 and the debt is subtracted. Otherwise the percent is remainder/debt
    ' and nothing is left. Example: a total of 1000 against debts of 400, 1500 and 200 gives
    ' 100.00, 40.00 and 0.00.
    Dim RegistryTotalsCalc As New RegistryTotalsCalculator(New RegistryTotalsArgs(manproc_id))
    Dim debtSumm As Double = CDbl(RegistryTotalsCalc.TotalSumClaimQueue(1, _VDate, False, 0, 0)) - RegistryTotalsCalc.TotalSumPaidQueue(1, _VDate, 0, 0, True)
    If sumExact < debtSumm Then
      precent = Math.Round(sumExact / debtSumm * 100, 2)
      sumExact = 0
    ElseIf sumExact > 0 Then
      sumExact -= debtSumm
    End If
    xmlRoot.AppendChild( _
          XmlUtils.NewFieldNodeCDATA( _
          xmlResult, _
          "preconstructed.first_queue_percent", _
          precent.ToString("0.00")))

    ' Each queue restarts at 100 percent, so a queue whose outstanding debt is zero reports 100.00
    ' even when nothing remains to allocate.
    precent = 100.0
    debtSumm = CDbl(RegistryTotalsCalc.TotalSumClaimQueue(2, _VDate, False, 0, 0)) - RegistryTotalsCalc.TotalSumPaidQueue(2, _VDate, 0, 0, True)
    If sumExact < debtSumm Then
      precent = Math.Round(sumExact / debtSumm * 100, 2)
      sumExact = 0
    ElseIf sumExact > 0 Then
      sumExact -= debtSumm
    End If
    xmlRoot.AppendChild( _
          XmlUtils.NewFieldNodeCDATA( _
          xmlResult, _
          "preconstructed.second_queue_percent", _
          precent.ToString("0.00")))

    precent = 100.0
    debtSumm = CDbl(RegistryTotalsCalc.TotalSumClaimQueue(3, _VDate, False, 0, 0)) - RegistryTotalsCalc.TotalSumPaidQueue(3, _VDate, 0, 0, True)
    If sumExact < debtSumm Then
      precent = Math.Round(sumExact / debtSumm * 100, 2)
      sumExact = 0
    ElseIf sumExact > 0 Then
      sumExact -= debtSumm
    End If
    xmlRoot.AppendChild( _
          XmlUtils.NewFieldNodeCDATA( _
          xmlResult, _
          "preconstructed.third_queue_percent", _
          precent.ToString("0.00")))

    ' 10 Фамилия судьи, принявшего исполнительный документы к производству
    xmlRoot.AppendChild( _
      XmlUtils.NewFieldNodeCDATA( _
      xmlResult, _
      "preconstructed.judgename", _
      ManagerProcedureBO.GetJudgeName(fn.manager_id, fn.procedure_id, fn.deptor_id, Nothing)))

    ' The agenda text stays empty unless the procedure has an assembly date after Util.MinDate and
    ' an assembly on that same calendar date exists; the agenda_items field is written either way.
    Dim sbItems As New System.Text.StringBuilder
    If Not fn.Isassembly_dateNull AndAlso _
      fn.assembly_date > Util.MinDate Then
      Dim dsAssemblies = AssemblyBO.GetAssembliesByManProcID(fn.manproc_id)
      If dsAssemblies.Assembly.Count > 0 Then
        ' Matching compares calendar dates only, ignoring time of day, and takes the first
        ' matching row.
        Dim [assembly] = dsAssemblies.Assembly.FirstOrDefault( _
          Function(ass As GALRIRIX.GARTARO.Data.AssemblyDS.AssemblyRow) ass.assembly_date.Date = fn.assembly_date.Date)

        ' 19 Пункты повестки собрания
        Dim assemblyDocService As GALRIRIX.GARTARO.Model.Assembly.AssemblyDocService = _
       New GALRIRIX.GARTARO.Model.Assembly.AssemblyDocService()
        Dim agenda = If([assembly] Is Nothing, Nothing, assemblyDocService.GetAgendaArray([assembly].assembly_id, False))
        If Not agenda Is Nothing Then
          Dim i As Int64 = 1
          For Each ai In agenda
            ' Each item starts on a new line as a numbered title followed by its decision, e.g.
            ' "1. Title" then "Решение: Result", with numbering starting at 1.
            sbItems.Append(vbNewLine + i.ToString + ". " + ai.Title + vbNewLine)
            sbItems.Append("Решение: " + ai.Result + vbNewLine)
            i = i + 1
          Next
        End If
      End If
    End If
    xmlRoot.AppendChild( _
       XmlUtils.NewFieldNodeCDATA( _
       xmlResult, _
       "preconstructed.agenda_items", _
       sbItems.ToString))

    Return xmlResult
  End Function

End Class
