' Fills in report parameter values and composes the long paragraph of text about the court ruling
' and the appointed manager. PrepareGenericParameter computes values for named parameters from
' cached procedure, debtor and contact data. PrepareTableParameter builds a WHERE clause from the
' current assembly, manager, procedure or debtor IDs and reads one column with a scalar query.
' Both append one row per parameter to the PropsDataTable passed in. The two GetFoundationTextList
' overloads build the ruling-and-appointment paragraph from the first row of the caches they read,
' and FillProcedureTexts supplies wording for each procedure short name. These caches must already
' hold the current procedure's data before any of these methods run.
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports System.Text
Imports GALRIRIX.GARTARO.Common

Partial Public MustInherit Class BaseGenerator

#Region "Variables"
  ' Never assigned: the Catch in PrepareTableParameter that logs through it throws
  ' NullReferenceException instead of raising ParameterNotFound.
  Private tableParameterLog As log4net.ILog

#End Region

#Region "Получение данных из основной базы"
  ''' <summary>
  ''' Adds one props row per call. The value is chosen by the upper-cased dataname, so matching
  ''' ignores case. Every branch passes True as the eighth argument except FEEFORMULA, which passes
  ''' False. Any dataname not listed here gets the CHOOSE_STR placeholder and the row's own
  ''' visibility.
  ''' </summary>
  Private Sub PrepareGenericParameter(ByVal ADocumentID As Guid, ByVal PreparedParameters As InternalDS.PropsDataTable,
                                        ByVal row As ParamsDS.ParamsRow)
    Select Case row.dataname.ToUpper()
      ' These two names always get the fixed placeholder "ввести…"; no lookup is made.
      Case "ASSEMBLY.ADDRESS", "SECRETARY.NAME"
        PreparedParameters.AddPropsRow(ADocumentID, row.datasource, row.dataname, row.name, row.type,
                                       "ввести…", row.param_id, True, row.visible)

      Case "CONTACT.PRESS.ADDRESS"     'Адрес Газеты
        ' GetNewsPaper returns Guid.Empty when there is no procedure row or its newspaper id is
        ' null, and that case falls back to the CHOOSE_STR placeholder instead of a contact
        ' lookup.
        Dim p_contact_id1 As Guid = GetNewsPaper()
        If p_contact_id1 = Guid.Empty Then
          PreparedParameters.AddPropsRow(ADocumentID, row.datasource, row.dataname, row.name, row.type,
                                         CHOOSE_STR, row.param_id, True, row.visible)
        Else
          PreparedParameters.AddPropsRow(ADocumentID, row.datasource, row.dataname, row.name, row.type,
                                         ContactBO.GetContactAddress(p_contact_id1), row.param_id, True,
                                         row.visible)
        End If

      Case "CONTACT.PRESS.NAME"        'Название Газеты
        Dim p_contact_id2 As Guid = GetNewsPaper()
        If p_contact_id2 = Guid.Empty Then
          PreparedParameters.AddPropsRow(ADocumentID, row.datasource, row.dataname, row.name, row.type,
                                         CHOOSE_STR, row.param_id, True, row.visible)
        Else
          PreparedParameters.AddPropsRow(ADocumentID, row.datasource, row.dataname, row.name, row.type,
                                         ContactBO.GetContactName(p_contact_id2, True, True), row.param_id, True,
                                         row.visible)
        End If

      ' The ".5.5" variant computes exactly the same value as CONTACT.PRESS.NAME; the suffix does
      ' not change the lookup here.
      Case "CONTACT.PRESS.NAME.5.5"        'Название Газеты
        Dim p_contact_id3 As Guid = GetNewsPaper()
        If p_contact_id3 = Guid.Empty Then
          PreparedParameters.AddPropsRow(ADocumentID, row.datasource, row.dataname, row.name, row.type,
                                         CHOOSE_STR, row.param_id, True, row.visible)
        Else
          PreparedParameters.AddPropsRow(ADocumentID, row.datasource, row.dataname, row.name, row.type,
                                         ContactBO.GetContactName(p_contact_id3, True, True), row.param_id, True,
                                         row.visible)
        End If

      ' The three tax entries take the contact id from the debtor's ifns_id and differ only in the
      ' GetContactParam key: NAME, FULLADDRESS or BIK.
      Case "CONTACT.TAX.NAME"          'Название налоговой
        Dim p_contact_id As Guid = GetIfns()
        If p_contact_id = Guid.Empty Then
          PreparedParameters.AddPropsRow(ADocumentID, row.datasource, row.dataname, row.name, row.type,
                                         CHOOSE_STR, row.param_id, True, row.visible)
        Else
          PreparedParameters.AddPropsRow(ADocumentID, row.datasource, row.dataname, row.name, row.type,
                                         GetContactParam(p_contact_id, "NAME", False), row.param_id, True, row.visible)
        End If

      Case "CONTACT.TAX.ADDRESS"          'Адрес налоговой
        ' Each Case is its own block scope in VB, so declaring p_contact_id again in every branch
        ' compiles.
        Dim p_contact_id As Guid = GetIfns()
        If p_contact_id = Guid.Empty Then
          PreparedParameters.AddPropsRow(ADocumentID, row.datasource, row.dataname, row.name, row.type,
                                         CHOOSE_STR, row.param_id, True, row.visible)
        Else
          PreparedParameters.AddPropsRow(ADocumentID, row.datasource, row.dataname, row.name, row.type,
                                         GetContactParam(p_contact_id, "FULLADDRESS", False), row.param_id, True,
                                         row.visible)
        End If

      Case "CONTACT.TAX.CODE"          'БИК ИФНС 
        Dim p_contact_id As Guid = GetIfns()
        If p_contact_id = Guid.Empty Then
          PreparedParameters.AddPropsRow(ADocumentID, row.datasource, row.dataname, row.name, row.type,
                                         CHOOSE_STR, row.param_id, True, row.visible)
        Else
          PreparedParameters.AddPropsRow(ADocumentID, row.datasource, row.dataname, row.name, row.type,
                                         GetContactParam(p_contact_id, "BIK", False), row.param_id, True, row.visible)
        End If

      ' CalcManagerFee returns an empty string for any document other than the three it handles.
      Case "FEEFORMULA"
        PreparedParameters.AddPropsRow(ADocumentID, row.datasource, row.dataname, row.name, row.type,
                                       CalcManagerFee(), row.param_id, False, row.visible)

      ' This entry is always added as visible, whatever the row's own visible flag says.
      Case "AGENDA.TABLE_VARIANTS"
        PreparedParameters.AddPropsRow(ADocumentID, row.datasource, row.dataname, row.name, row.type, CHOOSE_STR,
                                       row.param_id, True, True)

      Case Else
        PreparedParameters.AddPropsRow(ADocumentID, row.datasource, row.dataname, row.name, row.type, CHOOSE_STR,
                                       row.param_id, True, row.visible)

    End Select
    ' Raised once after every parameter, whichever branch ran, so progress counts one step per
    ' generic parameter.
    RaiseStepEvent()
  End Sub

  ''' <summary>
  ''' Returns the newspaper contact of the first cached procedure row. It returns Guid.Empty when
  ''' the cache is empty or the column is null, and callers test for that value.
  ''' </summary>
  Protected Function GetNewsPaper() As Guid
    If ManagerProcedureCache.ManagerProcedure.Count > 0 Then
      If Not ManagerProcedureCache.ManagerProcedure(0).Isnewspaper_contact_idNull Then
        Return ManagerProcedureCache.ManagerProcedure(0).newspaper_contact_id
      Else
        Return Guid.Empty
      End If
    Else
      Return Guid.Empty
    End If
  End Function

  ''' <summary>
  ''' Branches on the class-level DocumentID, not on a parameter. Each branch builds a
  ''' ManagerFeeN.Input dated at the current time and returns the fee formula as XML text. Documents
  ''' 223, 224 and 225 use the Subsequent, SubsequentStopping and Full procedure types. The last two
  ''' also pass ProcedureStopping and the cached procedure row.
  ''' </summary>
  Protected Function CalcManagerFee() As String
    Dim managerProc As ManagerProcedureDS.ManagerProcedureRow = Nothing
    If ManagerProcedureCache.ManagerProcedure.Count > 0 Then
      managerProc = ManagerProcedureCache.ManagerProcedure(0)
    End If

    Dim balancePrice As Double = 0
    ' The ID is the Guid that Util.ConvertLongToGuid builds from the integer, so each comparison
    ' matches one fixed document.
    If DocumentID = Util.ConvertLongToGuid(223) Then
      ' Only this branch reads the balance price, from the item list of the cached procedure's
      ' manproc_id.
      balancePrice = ItemListBO.GetBalancePrice(managerProc.manproc_id)
      Return ManagerFeeN.Instance.GetManagerFeeFormulaXml(New ManagerFeeN.Input _
        (balancePrice, DBCommon.GetGuid(DBCommon.ManagerProcedureType.Subsequent)) _
         With {._Date = TimeProvider.Now})

    ElseIf DocumentID = Util.ConvertLongToGuid(224) Then
      Return ManagerFeeN.Instance.GetManagerFeeFormulaXml(New ManagerFeeN.Input _
        (0.0, DBCommon.GetGuid(DBCommon.ManagerProcedureType.SubsequentStopping),
         VUProcedureResult.ProcedureStopping, managerProc) With {._Date = TimeProvider.Now})

    ElseIf DocumentID = Util.ConvertLongToGuid(225) Then
      Return ManagerFeeN.Instance.GetManagerFeeFormulaXml( _
             New ManagerFeeN.Input(balancePrice,
                                   DBCommon.GetGuid(DBCommon.ManagerProcedureType.Full),
                                   VUProcedureResult.ProcedureStopping, managerProc) With {._Date = TimeProvider.Now})
    Else
      Return String.Empty
    End If
  End Function

  ''' <summary>
  ''' Passes the same three variables to CalcByQueuePart for queue parts 1, 2, 3 and 10, in that
  ''' order, with today's date. It then returns either inclVariants (when isCalcIncl is True) or
  ''' calcSumRes, as Decimal.ToString text. sumValue is passed along but never returned.
  ''' </summary>
  Protected Function CalcDataContentDemand(Optional isCalcIncl As Boolean = False) As String
    Dim managerProc As ManagerProcedureDS.ManagerProcedureRow = Nothing
    If ManagerProcedureCache.ManagerProcedure.Count > 0 Then
      managerProc = ManagerProcedureCache.ManagerProcedure(0)
    End If

    ' Only the date part of the current time is used, so the result does not depend on the time of
    ' day.
    Dim arbStartDate As Date = TimeProvider.Now.Date
    Dim calcSumRes As Decimal

    Dim inclVariants As Decimal = 0
    Dim sumValue As Integer = 0
    'без учета исключения из реестра (ВСЕ ВЫПЛАТЫ И Т.Д.)
    ManagerFeeN.Instance.CalcByQueuePart(1, 0, _
              managerProc, arbStartDate, inclVariants, calcSumRes, sumValue)
    ManagerFeeN.Instance.CalcByQueuePart(2, 0, _
              managerProc, arbStartDate, inclVariants, calcSumRes, sumValue)
    ManagerFeeN.Instance.CalcByQueuePart(3, 0, _
              managerProc, arbStartDate, inclVariants, calcSumRes, sumValue)
    ManagerFeeN.Instance.CalcByQueuePart(10, 0, _
              managerProc, arbStartDate, inclVariants, calcSumRes, sumValue)
    If isCalcIncl Then
      Return inclVariants.ToString
    Else
      Return calcSumRes.ToString
    End If
  End Function

  ''' <summary>
  ''' Returns the tax office id (ifns_id) of the first cached debtor row, or Guid.Empty when there
  ''' is no debtor row or the column is null.
  ''' </summary>
  Protected Function GetIfns() As Guid
    If DeptorCache.Deptor.Count > 0 Then
      If Not DeptorCache.Deptor(0).Isifns_idNull() Then
        Return DeptorCache.Deptor(0).ifns_id
      Else
        Return Guid.Empty
      End If
    Else
      Return Guid.Empty
    End If
  End Function

  ''' <summary>
  ''' The datasource decides which context IDs filter the query. Datasources not listed are handed
  ''' to PrepareTableParameterEx, and the method returns without adding a row itself. Each listed
  ''' datasource adds exactly one props row, unless an exception is caught.
  ''' </summary>
  Private Sub PrepareTableParameter(ByVal ADocumentID As Guid, _
                                      ByVal PreparedParameters As InternalDS.PropsDataTable, _
                                      ByVal row As ParamsDS.ParamsRow)
    Try
      Dim WhereClause As StringBuilder = New StringBuilder

      Select Case row.datasource.ToUpper
        Case "ASSEMBLYDATES"
          ' The table name keeps row.datasource's original casing, while the Select compares its
          ' upper-cased form.
          If CurrentAssemblyCache IsNot Nothing Then WhereClause.AppendFormat("{0}.assembly_id='{1}'", _
                                                                               row.datasource, _
                                                                               Util.FormatGuid(CurrentAssemblyCache.assembly_id))
        Case "MANAGER"
          If ManagerID <> Guid.Empty Then WhereClause.AppendFormat("{0}.manager_id='{1}'", _
                                                                   row.datasource, Util.FormatGuid(ManagerID))
        Case "MANAGERPROCEDURE"
          ' Example with ManagerID and ProcedureID set and DeptorID empty, for datasource
          ' ManagerProcedure: ManagerProcedure.manager_id='…' AND
          ' ManagerProcedure.procedure_id='…'.
          If ManagerID <> Guid.Empty Then WhereClause.AppendFormat("{0}.manager_id='{1}'", _
                                                                   row.datasource, Util.FormatGuid(ManagerID))
          If ProcedureID <> Guid.Empty Then
            ' " AND " is added only after an existing condition, so the clause never starts with
            ' AND, even when ManagerID is empty.
            If WhereClause.Length > 0 Then WhereClause.Append(" AND ")
            WhereClause.AppendFormat("{0}.procedure_id='{1}'", row.datasource, Util.FormatGuid(ProcedureID))
          End If
          If DeptorID <> Guid.Empty Then
            If WhereClause.Length > 0 Then WhereClause.Append(" AND ")
            WhereClause.AppendFormat("{0}.deptor_id='{1}'", row.datasource, Util.FormatGuid(DeptorID))
          End If
        Case "PROCEDURELIST"
          If ProcedureID <> Guid.Empty Then
            WhereClause.AppendFormat("{0}.procedure_id='{1}'", row.datasource, Util.FormatGuid(ProcedureID))
          End If
        Case "DEPTOR"
          If DeptorID <> Guid.Empty Then
            WhereClause.AppendFormat("{0}.deptor_id='{1}'", row.datasource, Util.FormatGuid(DeptorID))
          End If
        Case Else
          PrepareTableParameterEx(ADocumentID, PreparedParameters, row)
          Exit Sub
      End Select

      Dim dao As DAO.SystemDAO = New DAO.SystemDAO(DBCommon.g_Connection)
      Dim value As Object = Nothing
      ' When every relevant ID is empty the clause stays empty and no query runs. value then stays
      ' Nothing and gets the default below.
      If Not String.IsNullOrEmpty(WhereClause.ToString) Then
        ' dataname becomes the selected column and datasource the table. ExecuteScalar yields the
        ' first column of the first row.
        value = dao.ExecuteScalar(String.Format("SELECT {0} FROM {1} WHERE {2}", row.dataname, row.datasource, WhereClause))
      End If

      ' A missing or DBNull value becomes Util.MinDate in fullmonth format for publication_date
      ' and fedresurs_date, and "-" for every other column.
      If IsDBNull(value) OrElse (value Is Nothing) Then
        If row.dataname = "publication_date" OrElse _
           row.dataname = "fedresurs_date" Then
          value = Util.GetDate(Util.MinDate, Util.DateFormat.fullmonth)
        Else
          value = "-"
        End If
      Else
        ' IsDate accepts Date values and text that parses as a date. okved is excluded so its
        ' value is kept exactly as returned.
        If IsDate(value) AndAlso row.dataname <> "okved" Then
          ' Only these two column/document pairs get the short date format plus "г.". Every other
          ' date is written in fullmonth form.
          If (row.dataname = "procedure_start" AndAlso ADocumentID = Util.ConvertLongToGuid(10375)) OrElse _
             (row.dataname = "next_session_date" AndAlso ADocumentID = Util.ConvertLongToGuid(10005)) Then
            value = CDate(value).ToShortDateString & "г."
          Else
            value = Util.GetDate(CDate(value), Util.DateFormat.fullmonth)
          End If
        End If
      End If

      PreparedParameters.AddPropsRow(ADocumentID, row.datasource, row.dataname, row.name, row.type, _
                                     value, row.param_id, True, row.visible)
    Catch ex As Exception
      tableParameterLog.Error("Error", ex)
      RaiseEvent ParameterNotFound(Me, New ParameterNotFoundEventArgs(row.datasource & "." & row.dataname))
    End Try
  End Sub

  ''' <summary>
  ''' Returns Nothing when no procedure row is cached. It returns an empty string when the
  ''' procedure's contact is not found. Otherwise the text runs in this order: judge, ruling word,
  ''' case number and date, procedure phrase, debtor, optional identity/address block, manager with
  ''' INN/SNILS, optional SRO membership, and the appointment clause.
  ''' </summary>
  Private Function GetFoundationTextList(ByVal ADocumentID As Guid, _
                                      ByVal includeAddress As Boolean, _
                                      ByVal includeMembership As Boolean, Optional ByVal isDetailed As Boolean = False) As String
    If ManagerProcedureCache.ManagerProcedure.Count > 0 Then
      Dim result As StringBuilder = New StringBuilder
      Dim mngrProcRow As ManagerProcedureDS.ManagerProcedureRow = ManagerProcedureCache.ManagerProcedure(0)
      Dim contactDS As ContactDS = Data.BO.ContactBO.GetById(mngrProcRow.contact_id, Nothing)

      If contactDS.Contact.Count > 0 Then

        Dim isPhysical As Boolean = DBCommon.ProcedureForPhysical(mngrProcRow.procedure_id)

        result.Append(GetJudgeNameTvorPadezh() & " ")
        ' "определение" is used only when beginFoundation is set and the document is none of 195,
        ' 53, 212 and 214. Every other case uses "решение".
        If mngrProcRow.beginFoundation AndAlso ADocumentID <> Util.ConvertLongToGuid(195) AndAlso ADocumentID <> Util.ConvertLongToGuid(53) AndAlso
           ADocumentID <> Util.ConvertLongToGuid(212) AndAlso ADocumentID <> Util.ConvertLongToGuid(214) Then
          result.Append("вынесено определение ")
        Else
          result.Append("вынесено решение ")
        End If
        result.Append("по делу № ").Append(mngrProcRow.verdict_def_id).Append(" ")
        result.Append("от ").Append(Util.GetDate(mngrProcRow.procedure_start, Util.DateFormat.fullmonth)).Append(" ")
        ' Physical-person procedures get no procedure name here. It is appended at the end of the
        ' address block, so it appears only when includeAddress is True and the debtor row is
        ' found.
        result.Append(IIf(isPhysical, "о введении ", "об открытии процедуры ")).Append(IIf(isPhysical, String.Empty, ProcedureNamePadezh)).Append(" в отношении ")
        ' The "отсутствующего должника" wording depends on an exact match of p_name.
        If Not mngrProcRow.Isp_nameNull AndAlso mngrProcRow.p_name = "Отсутствующий должник" Then
          result.Append("отсутствующего должника ")
        End If

        result.Append(IIf(isPhysical, GetDeptorNameTvorForPhysical, GetDeptorName()))


        Dim deptorDS As DeptorDS = Data.BO.DeptorBO.GetById(mngrProcRow.deptor_id, Nothing)
        ' Without includeAddress, or when the debtor row is missing, the sentence is just closed
        ' with ". ".
        If deptorDS.Deptor.Count > 0 AndAlso includeAddress = True Then
          If isPhysical Then
            Dim sDateBirth As String = "_____"
            If Not deptorDS.Deptor(0).Isdate_birthNull Then
              ' date_birth goes through ToShortDateString and back through CDate before
              ' formatting, which drops any time part.
              sDateBirth = Util.GetDate(CDate(deptorDS.Deptor(0).date_birth.ToShortDateString), Util.DateFormat.fullmonth)
            End If
            Dim sPlaceBirth As String = "_____"
            If Not deptorDS.Deptor(0).Isplace_birthNull Then
              sPlaceBirth = deptorDS.Deptor(0).place_birth
            End If
            Dim sSnils As String = "_____"
            If Not deptorDS.Deptor(0).IssnilsNull Then
              sSnils = deptorDS.Deptor(0).snils
            End If

            result.Append(String.Format(" (дата рождения: {0}, место рождения: {1}, страховой номер индивидуального лицевого счета: {2}, ИНН {3}, ",
                                        sDateBirth, sPlaceBirth, sSnils, deptorDS.Deptor(0).inn))


            ' Fallback chain: the composed short address, then region2, then an underscore
            ' placeholder, so the field is never blank.
            Dim phisicalAddress As String = StringUtils.Address(deptorDS.Deptor(0).post_index, deptorDS.Deptor(0).region1,
                                                             deptorDS.Deptor(0).city, deptorDS.Deptor(0).a_address, StringUtils.AddressForm.short)
            If phisicalAddress = String.Empty Then
              phisicalAddress = deptorDS.Deptor(0).region2
              If phisicalAddress = String.Empty Then
                phisicalAddress = "_____"
              End If
            End If
            result.Append(String.Format("регистрация по месту жительства / фактическое место жительства: {0}) ", phisicalAddress))
            result.Append("процедуры " & ProcedureNamePadezh & ". ")

          Else
            result.Append(" (адрес: ").Append(GetDeptorAddress())
            result.Append(", ИНН " & deptorDS.Deptor(0).inn & ", ОГРН " & deptorDS.Deptor(0).ogrn)
            result.Append("). ")
          End If
        Else
          result.Append(". ")
        End If

        Dim strManTvorPadezh As String = GetManagerUtverjdenWord
        ' A null SNILS, SRO INN or SRO OGRN is printed as "____", so the sentence shape stays the
        ' same.
        Dim strINN_SNILS As String = String.Format(" (ИНН {0}, СНИЛС {1})", ManagerCache.Manager(0).inn,
                                                   IIf(ManagerCache.Manager(0).IssnilsNull, "____",
                                                   ManagerCache.Manager(0).snils))

        Dim strSRO_INN_OGRN As String = String.Format("ИНН {0}, ОГРН {1}, ", IIf(ManagerCache.Manager(0).Issro_innNull, "____",
                                                                                 ManagerCache.Manager(0).sro_inn),
                                                       (IIf(ManagerCache.Manager(0).Issro_ogrnNull, "____", ManagerCache.Manager(0).sro_ogrn)))

        ' Upper-cases only the first character of the title. This needs
        ' ProcedureManagerTitlePadezh to be non-empty, since Chars(0) throws on an empty string.
        result.Append(ProcedureManagerTitlePadezh.Chars(0).ToString.ToUpper & ProcedureManagerTitlePadezh.Substring(1) & " ")
        result.Append(IIf(isPhysical, GetDeptorNameTvorForPhysical(), GetDeptorName())).Append(" ")
        result.Append(strManTvorPadezh)
        result.Append(GetManagerName(False))
        result.Append(strINN_SNILS)

        If includeMembership = True Then
          result.Append(", член «").Append(ManagerCache.Manager(0).memberof).Append("»")
          result.Append(" (").Append(strSRO_INN_OGRN)
          result.Append("адрес: ").Append(ManagerCache.Manager(0).sro_address).Append(")")
        End If

        ' With appointFoundation the sentence just ends. Otherwise a separate appointment ruling
        ' is cited: judge lastname in the instrumental case, assigned_manager_date and verdict_id.
        If mngrProcRow.appointFoundation Then
          result.Append(".")
        Else : result.Append(", ")
          result.Append("определение ").Append(StringUtils.GetTextToPadezh(contactDS.Contact(0).lastname, Padezh.Tvoritelniy)).Append(" ")
          result.Append("от ").Append(Util.GetDate(mngrProcRow.assigned_manager_date, Util.DateFormat.fullmonth)).Append(" ")
          result.Append("по делу № ").Append(mngrProcRow.verdict_id)
          result.Append(".")
        End If
      End If
      mngrProcRow = Nothing
      Return result.ToString
    End If

    Return Nothing
  End Function

  ''' <summary>
  ''' This overload reads rows directly from the debtor, manager, procedure and contact caches. The
  ''' procedure's contact must exist, since Contact(0) is read without a count check. Returns
  ''' Nothing when no procedure row is cached.
  ''' </summary>
  Private Function GetFoundationTextList(ByVal documentId As Guid) As String
    If ManagerProcedureCache.ManagerProcedure.Count > 0 Then

      Dim result As StringBuilder = New StringBuilder
      Dim deptor As DeptorDS.DeptorRow = DeptorCache.Deptor(0)
      Dim contactTitulName As String
      Dim manager As ManagerDS.ManagerRow = ManagerCache.Manager(0)
      Dim procedure As ManagerProcedureDS.ManagerProcedureRow = ManagerProcedureCache.ManagerProcedure(0)
      ' Short names are compared in lower case, so stored casing does not matter. Here "ри" sets
      ' isNP and "рд" sets isSRO.
      Dim isNP As Boolean = procedure.p_shortname.ToLower = "ри"
      Dim isSRO As Boolean = procedure.p_shortname.ToLower = "рд"

      Dim contactFio As String = StringUtils.GetTextToPadezh(Data.BO.ContactBO.GetById(procedure.contact_id, Nothing).Contact(0).lastname, Padezh.Tvoritelniy)

      Dim simpleProcedure As Boolean = IsDocumentOfFirstGroup(documentId)

      ' True for second-group documents, except first-group "ри"/"рд" ones. When True the
      ' correspondence address is left out (see the If below). Example: a second-group,
      ' non-first-group "н" document omits the address, and ")" follows the SNILS directly.
      Dim showFullAddress As Boolean = If(IsDocumentOfSecondGroup(documentId) _
                                          AndAlso Not (simpleProcedure AndAlso (isNP OrElse isSRO)), True, False)

      ' "Решением" is used for "кп", "кпс", "од", "одс" and "ри"; every other short name starts
      ' with "Определением".
      Select Case procedure.p_shortname.ToLower
        Case "кп", "кпс", "од", "одс", "ри"
          result.Append("Решением ")
        Case Else
          result.Append("Определением ")
      End Select
      result.Append(contactFio)
      result.Append(" от ").Append(procedure.procedure_start.ToShortDateString & "г.")
      result.Append(" по делу № ").Append(procedure.verdict_def_id)
      Dim ps_procBeginText As String = String.Empty
      Dim ps_AuAppointedText As String = String.Empty
      Dim ps_sendCorrespondText As String = String.Empty
      ' Stays a single space for "кп", "кпс", "од", "одс" and "ри"; FillProcedureTexts sets " в
      ' отношении " for the others.
      Dim ps_withRegard As String = " "

      ' The four texts are passed ByRef. An unknown short name leaves them unchanged: empty
      ' strings and a single-space withRegard.
      FillProcedureTexts(procedure.p_shortname.ToLower(), ps_procBeginText, ps_AuAppointedText, ps_sendCorrespondText, ps_withRegard)
      result.Append(ps_withRegard)

      ' For "рд" and "ри" the debtor text comes from DeptorName. Other debtors get name, OGRN, INN
      ' and full address, with underscore placeholders for null values.
      If isSRO Or isNP Then
        result.Append(DeptorName(deptor, isNP, simpleProcedure))
      Else
        result.Append(deptor.name)
        result.Append(" (ОГРН ").Append(Data.BO.ManagerProcedureBO.CheckDBNull(deptor, "ogrn", "________________"))
        result.Append(", ИНН ").Append(Data.BO.ManagerProcedureBO.CheckDBNull(deptor, "inn", "____________"))
        result.Append(", адрес: ")
        result.Append(StringUtils.Address(deptor.post_index, deptor.region1,
                                          deptor.city, deptor.a_address, StringUtils.AddressForm.full)).Append(") ")
      End If

      result.Append(ps_procBeginText)
      If procedure.appointFoundation Then
        result.Append(ps_AuAppointedText)
      Else : result.Append("Определением ").Append(contactFio)
        result.Append(" от ").Append(procedure.assigned_manager_date.ToShortDateString & "г.")
        result.Append(" по делу № ").Append(procedure.verdict_id)
        ' The appointed-title word is lower-cased here because it follows the ruling mid-sentence.
        ' Example: "Конкурсным" becomes "конкурсным".
        result.Append(" " & ps_AuAppointedText.ToLower)
      End If
      result.Append(" управляющим утвержден ")
      result.Append(GetManagerName(False))
      result.Append(" (ИНН ").Append(Data.BO.ManagerProcedureBO.CheckDBNull(manager, "inn", "____________"))
      result.Append(", СНИЛС ").Append(Data.BO.ManagerProcedureBO.CheckDBNull(manager, "snils", "________________"))

      If showFullAddress = False Then
        If simpleProcedure Then
          result.Append(", адрес для корреспонденции: ")
        Else
          result.Append(", адрес для направления корреспонденции " & ps_sendCorrespondText & " управляющему: ")
        End If
        ' Address fallback: the manager's c_address, then the composed full address, then an
        ' underscore placeholder.
        contactTitulName = Data.BO.ManagerProcedureBO.CheckDBNull(manager, "c_address", String.Empty)
        If String.IsNullOrEmpty(contactTitulName) Then contactTitulName = StringUtils.Address(manager.a_index, manager.a_region, manager.a_city, manager.a_address, StringUtils.AddressForm.full)
        If String.IsNullOrEmpty(contactTitulName) Then contactTitulName = "____________"
        result.Append(contactTitulName)
      End If
      result.Append(")")

      ' The SRO name is shortsro when present; otherwise it is memberof in the instrumental case.
      ' contactTitulName is reused here for a different value.
      contactTitulName = IIf(manager.IsshortsroNull, StringUtils.GetTextToPadezh(manager.memberof, Padezh.Tvoritelniy), manager("shortsro"))

      result.Append(" ").Append(Chr(150)).Append(" член ") _
                                         .Append(contactTitulName)

      result.Append(" (ОГРН ").Append(Data.BO.ManagerProcedureBO.CheckDBNull(manager, "sro_ogrn", "________________"))
      result.Append(", ИНН ").Append(Data.BO.ManagerProcedureBO.CheckDBNull(manager, "sro_inn", "____________"))
      result.Append(", адрес: ").Append(Data.BO.ManagerProcedureBO.CheckDBNull(manager, "sro_address", "____________"))
      result.Append(").")

      Return result.ToString

    End If

    Return Nothing
  End Function

  ''' <summary>
  ''' Sets the ruling text, the appointed-title word and the correspondence word for each known
  ''' short name. withRegard changes only for "н", "нс", "ву", "вус" and "рд". Unknown names leave
  ''' all four ByRef arguments unchanged.
  ''' </summary>
  Private Sub FillProcedureTexts(ByVal shortProcedureName As String, ByRef procBeginText As String, _
                         ByRef auAppointedText As String, ByRef sendCorrespondText As String, _
                         ByRef withRegard As String)
    ' Lower-cases again, so callers need not normalise the short name first.
    Select Case shortProcedureName.ToLower
      Case "кп", "кпс"
        procBeginText = "признано несостоятельным (банкротом), открыто конкурсное производство. "
        auAppointedText = "Конкурсным"
        sendCorrespondText = "конкурсному"
      Case "од", "одс"
        procBeginText = "признано несостоятельным (банкротом) по упрощенной процедуре отсутствующего должника, открыто конкурсное производство. "
        auAppointedText = "Конкурсным"
        sendCorrespondText = "конкурсному"
      Case "н", "нс"
        procBeginText = "введена процедура наблюдения. "
        auAppointedText = "Временным"
        sendCorrespondText = "временному"
        withRegard = " в отношении "
      Case "ву", "вус"
        procBeginText = "введена процедура внешнего управления. "
        auAppointedText = "Внешним"
        sendCorrespondText = "внешнему"
        withRegard = " в отношении "
      Case "рд"
        procBeginText = "введена процедура реструктуризации долгов. "
        auAppointedText = "Финансовым"
        sendCorrespondText = "финансовому"
        withRegard = " в отношении "
      Case "ри"
        ' The gender form depends on the first cached debtor's sex column: 0 gives the feminine
        ' wording, any other value the masculine. This branch needs a debtor row in DeptorCache.
        procBeginText = IIf(DeptorCache.Deptor(0).sex = 0, "признана несостоятельной", "признан несостоятельным") + " (банкротом) и введена процедура реализации имущества гражданина. "
        auAppointedText = "Финансовым"
        sendCorrespondText = "финансовому"
    End Select
  End Sub

#End Region

End Class
