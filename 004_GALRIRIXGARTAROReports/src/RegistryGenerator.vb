' Builds the XML fragments that a creditor-registry document template reads, one fragment per
' named parameter. PreparePreconstructedParameterEx receives each parameter row and picks a
' builder by the upper-cased data name. It then appends the resulting string as a new row of the
' prepared-parameters table, and passes names it does not know to the base generator. The
' REGISTRYNEW names go to shared Prepare functions that take queue and part numbers from the name,
' fetch rows through RegistryFacade or RegistryTotalsCalculator, and serialise them. The REGISTRY
' names compute per-date debt and payment columns inline from the constructor's dates. Text values
' are wrapped in CDATA sections, and spaces in money amounts become non-breaking space entities.
Imports System.Text
Imports System.Collections.Generic
Imports System.IO
Imports System.Data.OleDb

Imports Word = Microsoft.Office.Interop.Word

Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO
Imports GALRIRIX.GARTARO.Common.Constants
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO


''' <summary>
''' Holds one registry request: the dates, the queue selection, the queues to show, the sending
''' manager and the payment cut-off date. The constructor fixes all of these, and they are read
''' while each parameter is prepared.
''' </summary>
Public Class RegistryGenerator
	Inherits BaseGenerator

	Public Enum CreditorRegistryFormat
		Old
		[New]
		Extract
	End Enum

	''' <summary>
	''' Selects which queues REGISTRY.TOTAL adds up: one of queues 1 to 4 alone, or All for queues 1
	''' through 4 together.
	''' </summary>
	Public Enum CreditorRegistryOption
		All
		Queue1
		Queue2
		Queue3
		Queue4
	End Enum

	''' <summary>
	''' Bit flags, each a distinct power of two, combined in flag_show and tested with And in
	''' REGISTRY.SHOWQUEUE. For example, a flag_show of 5 has bits 1 and 4 set and gives
	''' &lt;queue1/&gt;&lt;queue3/&gt;.
	''' </summary>
	Public Const Queue1 As Byte = 1
	Public Const Queue2 As Byte = 2
	Public Const Queue3 As Byte = 4
	Public Const Queue4 As Byte = 8
	''' <summary>
	''' The QueueB bit alone is not enough: REGISTRY.SHOWQUEUE also needs DeptorBO.IsBuilder to be
	''' true for the debtor before it writes &lt;queueB/&gt;.
	''' </summary>
	Public Const QueueB As Byte = 16

	''' <summary>The registry's document (its template and parameters: 039's sql, Templates/registry.xslt).</summary>
	Public Shared ReadOnly RegistryDocumentID As Guid = Util.ConvertLongToGuid(100)

	Private format As CreditorRegistryFormat

	''' <summary>
	''' Read only by REGISTRY.TOTAL; a value that matches none of its cases leaves both per-date
	''' tables empty, so every date prints zero debt and zero paid.
	''' </summary>
	Private part As CreditorRegistryOption

	''' <summary>
	''' Registry dates in caller order. The REGISTRYNEW cases read only the first, REGISTRY.DATES
	''' takes its long date from the last, and the REGISTRY column and total cases make one column
	''' per entry. An empty array makes registry_date(0) throw IndexOutOfRangeException.
	''' </summary>
	Private registry_date() As DateTime
	Private sender_manager As String
	Private flag_show As Byte

	'Передается с клиента, дате момента закрытия реестра
	'Все платежи после этой даты не включаются в реестр
	Private date_choice As System.DateTime

	''' <summary>
	''' Copied from ProcedureName at construction and compared with a fixed procedure name in
	''' REGISTRYNEW.SHOWCLOSEDATEBLOCK.
	''' </summary>
	Dim procedure As String

	''' <summary>
	''' Must be set before REGISTRYNEW.CREDITOR_NAME is prepared, because a Nothing value makes the
	''' Replace call there throw NullReferenceException. CreditorId is appended as is, without CDATA
	''' wrapping.
	''' </summary>
	Public CreditorName As String
	Public CreditorId As String

	''' <summary>
	''' The registry of the procedure as the document ADocumentID prints it: registryDates (at
	''' least one), the format, the queues REGISTRY.TOTAL adds up (part) and those REGISTRY.SHOWQUEUE
	''' shows (flagShow), the manager who sends it (Nothing: none) and the date after which payments
	''' are left out (dateChoice).
	''' </summary>
	Public Sub New(ByVal ADocumentID As Guid, ByVal AManProcID As Guid, ByVal AManagerID As Guid, ByVal ADeptorID As Guid, ByVal AProcedureID As Guid, _
				   ByVal registryDates() As DateTime, ByVal format As CreditorRegistryFormat, ByVal part As CreditorRegistryOption, _
				   ByVal senderManager As String, ByVal flagShow As Byte, ByVal dateChoice As DateTime)
		MyBase.New(ADocumentID, AManProcID, AManagerID, ADeptorID, AProcedureID)
		Me.registry_date = registryDates
		Me.format = format
		Me.part = part
		Me.sender_manager = senderManager
		Me.flag_show = flagShow
		Me.date_choice = dateChoice
		' ProcedureName is read once here, so a later change to it does not affect
		' SHOWCLOSEDATEBLOCK for this instance.
		Me.procedure = ProcedureName
	End Sub

	''' <summary>
	''' Tag names for the six creditor-detail strings returned by CreditorBO.GetCreditorInfo,
	''' matched by index 0 to 5 in PrepareRegistryNewQueueInfo. Reordering this array changes which
	''' tag each value lands in.
	''' </summary>
	Private Shared elements() As String = {"creditor_fio", _
										   "creditor_rekv", _
										   "creditor_adr1", _
										   "creditor_adr2", _
										   "director", _
										   "bank_rekv"}

	''' <summary>
	''' Turns one template parameter into its value: the case for the upper-cased data name builds
	''' v, and the shared AddPropsRow at the end stores it with the row's metadata and a False flag.
	''' REGISTRYNEW.LINK and unknown names leave through Exit Sub, so no second row is added for
	''' them.
	''' </summary>
	Protected Overrides Sub PreparePreconstructedParameterEx(ByVal ADocumentID As System.Guid, _
												   ByVal PreparedParameters As Data.InternalDS.PropsDataTable, _
												   ByVal row As Data.ParamsDS.ParamsRow)

		' Starts empty, so a case that finds nothing, such as CLOSEDATE with no close date, still
		' stores an empty value.
		Dim v As String = String.Empty

		Select Case row.dataname.ToUpper
			Case "REGISTRYNEW.SHOWCLOSEDATEBLOCK"
				' These two tags are the only values this parameter can take: <ok/> when the
				' cached procedure name equals this exact text, <false/> for any other name.
				If procedure = "Конкурсное производство" Then
					v = "<ok/>"
				Else
					v = "<false/>"
				End If
			Case "REGISTRYNEW.SENDINGMANAGERNAME"
				Dim _xmldom As New System.Xml.XmlDocument

				' Three distinct outputs: Nothing gives <empty/>, an empty string gives
				' <blankline/>, and any other text gives <ok/> followed by the name in a CDATA
				' section inside <name>.
				If sender_manager Is Nothing Then
					v = "<empty/>"
				ElseIf sender_manager = "" Then
					v = "<blankline/>"
				Else
					' Putting a space inside any ]]> stops the name from closing the CDATA section
					' early. The same replacement is applied before almost every CDATA section
					' built in this class.
					v = "<ok/>" & "<name>" & _
						_xmldom.CreateCDataSection(sender_manager.Replace("]]>", "]] >")).OuterXml & _
						"</name>"
				End If
			Case "REGISTRYNEW.CLOSEDATE"
				Dim _xmldom As New System.Xml.XmlDocument
				Dim _date As DateTime
				' Reads the close date of the first cached manager-procedure row.
				' DateTime.MinValue counts as no date and leaves v empty; otherwise the short date
				' is written with a fixed suffix inside CDATA.
				_date = ManagerProcedureBO.GetRegistryDateClosed(ManagerProcedureCache.ManagerProcedure(0))
				If Not DateTime.Equals(_date, DateTime.MinValue) Then
					v = _xmldom.CreateCDataSection((_date.ToShortDateString + " г.").Replace("]]>", "]] >")).OuterXml
				End If

			Case "REGISTRYNEW.DATE"
				Dim _xmldom As New System.Xml.XmlDocument

				' Uses only the first registry date, written as a long date in the current
				' culture.
				v = _xmldom.CreateCDataSection(Me.registry_date(0).ToLongDateString.Replace("]]>", "]] >")).OuterXml

			Case "REGISTRYNEW.SUMMARY1", "REGISTRYNEW.SUMMARY2", "REGISTRYNEW.SUMMARY31", _
				 "REGISTRYNEW.SUMMARY32", "REGISTRYNEW.SUMMARY33", "REGISTRYNEW.SUMMARY34", _
				 "REGISTRYNEW.SUMMARY4", "REGISTRYNEW.SUMMARY42", _
				 "REGISTRYNEW.SUMMARYB1", "REGISTRYNEW.SUMMARYB2", "REGISTRYNEW.SUMMARYB3", "REGISTRYNEW.SUMMARYB4"

				' PrepareRegistryNewQueueSummary maps each summary name to a queue and part. Like
				' the other shared helpers below, it is passed only the first registry date.
				v = PrepareRegistryNewQueueSummary(row.dataname.ToUpper, Me.ManagerID, Me.ProcedureID, Me.DeptorID, Me.registry_date(0))


			Case "REGISTRYNEW.FIRSTQUEUEINFO", "REGISTRYNEW.SECONDQUEUEINFO", _
				 "REGISTRYNEW.THIRDQUEUEINFOP1", "REGISTRYNEW.THIRDQUEUEINFOP2", "REGISTRYNEW.THIRDQUEUEINFOP4", _
				 "REGISTRYNEW.FOURTHQUEUEINFO", "REGISTRYNEW.FOURTHQUEUEINFO2", _
				 "REGISTRYNEW.BQUEUEINFOP1", "REGISTRYNEW.BQUEUEINFOP2", "REGISTRYNEW.BQUEUEINFOP4"

				' Queue info rows describe creditors, while the CLAIM and CLAIMHIST cases below
				' describe claims and their payment history for the matching queue names.
				v = PrepareRegistryNewQueueInfo(row.dataname.ToUpper, Me.ManagerID, Me.ProcedureID, Me.DeptorID, Me.registry_date(0))


			Case "REGISTRYNEW.FIRSTQUEUECLAIM", "REGISTRYNEW.SECONDQUEUECLAIM", _
				 "REGISTRYNEW.THIRDQUEUECLAIMP1", "REGISTRYNEW.THIRDQUEUECLAIMP2", "REGISTRYNEW.THIRDQUEUECLAIMP3", "REGISTRYNEW.THIRDQUEUECLAIMP4", _
				 "REGISTRYNEW.FOURTHQUEUECLAIM", "REGISTRYNEW.FOURTHQUEUECLAIM2", _
				 "REGISTRYNEW.BQUEUECLAIMP1", "REGISTRYNEW.BQUEUECLAIMP2", "REGISTRYNEW.BQUEUECLAIMP3", "REGISTRYNEW.BQUEUECLAIMP4"

				' THIRDQUEUECLAIMP3 and BQUEUECLAIMP3 also write reference details for the claim
				' that interest is charged on, and throw if that claim cannot be found.
				v = PrepareRegistryNewQueueClaim(row.dataname.ToUpper, Me.ManagerID, Me.ProcedureID, Me.DeptorID, Me.registry_date(0))

			Case "REGISTRYNEW.FIRSTQUEUECLAIMHIST", "REGISTRYNEW.SECONDQUEUECLAIMHIST", _
				 "REGISTRYNEW.THIRDQUEUECLAIMHISTP1", "REGISTRYNEW.THIRDQUEUECLAIMHISTP2", "REGISTRYNEW.THIRDQUEUECLAIMHISTP3", "REGISTRYNEW.THIRDQUEUECLAIMHISTP4", _
				 "REGISTRYNEW.FOURTHQUEUECLAIMHIST", "REGISTRYNEW.FOURTHQUEUECLAIMHIST2", _
				 "REGISTRYNEW.BQUEUECLAIMHISTP1", "REGISTRYNEW.BQUEUECLAIMHISTP2", "REGISTRYNEW.BQUEUECLAIMHISTP3", "REGISTRYNEW.BQUEUECLAIMHISTP4"

				' Uses the same name-to-queue-and-part mapping as the claim case, through
				' PrepareRegistryNewQueueClaimOrClaimHistParams.
				v = PrepareRegistryNewQueueClaimHist(row.dataname.ToUpper, Me.ManagerID, Me.ProcedureID, Me.DeptorID, Me.registry_date(0))

			Case "REGISTRYNEW.THIRDQUEUECLAIMPAWN", "REGISTRYNEW.BQUEUECLAIMPAWN"
				' Pledge rows: the B name reads queue 10 and the third-queue name reads queue 3.
				v = PrepareRegistryNewQueueClaimPawn(row.dataname.ToUpper, Me.ManagerID, Me.ProcedureID, Me.DeptorID, Me.registry_date(0))

			Case "REGISTRYNEW.CREDITOR_NAME"
				Dim _xmldom As New System.Xml.XmlDocument
				v += _xmldom.CreateCDataSection(Me.CreditorName.Replace("]]>", "]] >")).OuterXml

			Case "REGISTRYNEW.CREDITOR_ID"
				v += Me.CreditorId

			Case "REGISTRYNEW.IS_BUILDINGS"
				' CStr of the Boolean writes the text True or False, not an XML tag.
				v += CStr(DeptorBO.IsBuilder(Me.DeptorID))

			Case "REGISTRY.SHOWQUEUE"
				If (Me.flag_show And Queue1) <> 0 Then v += "<queue1/>"
				If (Me.flag_show And Queue2) <> 0 Then v += "<queue2/>"
				If (Me.flag_show And Queue3) <> 0 Then v += "<queue3/>"
				If (Me.flag_show And Queue4) <> 0 Then v += "<queue4/>"
				If (Me.flag_show And QueueB) <> 0 AndAlso DeptorBO.IsBuilder(Me.DeptorID) Then v += "<queueB/>"

			Case "REGISTRYNEW.LINK"
				' The link points to filelist.xml inside SupportFolderName. This row is added with
				' True instead of the False used for the other parameters, and Exit Sub then skips
				' the common AddPropsRow so the parameter is not stored twice.
				v = "<link rel=""File-List"" href=""" & SupportFolderName & "\filelist.xml"">"
				PreparedParameters.AddPropsRow(ADocumentID, _
											   row.datasource, _
											   row.dataname, _
											   row.name, _
											   row.type, _
											   v, _
											   row.param_id, _
											   True, _
											   row.visible)

				Exit Sub

			Case "REGISTRY.DATES"
				' Writes one <registry_date> per date in array order, then the last date in long
				' form as <date>. With dates D1 and D2, the output is two registry_date elements
				' followed by D2 written out in full.
				For Each _date As DateTime In Me.registry_date
					v &= "<registry_date>" & _date.ToShortDateString & "</registry_date>"
				Next

				Dim _xmldom As New System.Xml.XmlDocument
				v &= "<date>" & _xmldom.CreateCDataSection(CDate(Me.registry_date.GetValue(Me.registry_date.Length - 1)).ToLongDateString).OuterXml & "</date>"

			Case "REGISTRY.COLNUM"
				' Numbers the table columns: five fixed columns plus one per registry date, so two
				' dates give <n>1</n> through <n>7</n>.
				For i As Integer = 1 To 5 + Me.registry_date.Length
					v &= "<n>" & i & "</n>"
				Next


			Case "REGISTRY.TOTAL"
				Dim _s_doc As New StringBuilder
				'Сумма по очередям может взаимно расходиться, если есть погашения, которые выполняются
				'после включения требования
				'т.е. если затраты на оплату включаются в реестр, то сумма долга перед ним будет больше, чем сумма задолженности 
				'и он будет в реестре не один
				'Т.е. заявл. находится в нескольких очередях одновременно
				Dim _claims As New Hashtable	' Начисление по дне
				' Both tables are keyed by registry date. A missing key reads as Nothing and CDbl
				' turns it into 0, so the first addition for a date starts from zero.
				Dim _out As New Hashtable		' Погашение по дням
				Dim _cr_ds As CreditorRegistryDS

				' One calculator serves all queues. TotalSumClaimQueue gets True as its third
				' argument for queues 1 and 2 and False for queues 3 and 4, and every
				' TotalSumPaidQueue call here passes True as its last argument.
				Dim _totals As New RegistryTotalsCalculator(New RegistryTotalsArgs(Me.ManagerID, Me.ProcedureID, Me.DeptorID))

				' Queue1 to Queue4 fill both tables from a single queue, while All adds the claims
				' and payments of all four queues for each date.
				Select Case Me.part
					Case CreditorRegistryOption.Queue1
						For Each _date As DateTime In Me.registry_date
							_claims(_date) = CDbl(_claims(_date)) + Convert.ToDouble(_totals.TotalSumClaimQueue(1, _date, True, 0, 0))
							_out(_date) = CDbl(_out(_date)) + _totals.TotalSumPaidQueue(1, _date, 0, 0, True)
						Next

					Case CreditorRegistryOption.Queue2
						For Each _date As DateTime In Me.registry_date
							_claims(_date) = CDbl(_claims(_date)) + Convert.ToDouble(_totals.TotalSumClaimQueue(2, _date, True, 0, 0))
							_out(_date) = CDbl(_out(_date)) + _totals.TotalSumPaidQueue(2, _date, 0, 0, True)
						Next

					Case CreditorRegistryOption.Queue3
						For Each _date As DateTime In Me.registry_date
							_claims(_date) = CDbl(_claims(_date)) + Convert.ToDouble(_totals.TotalSumClaimQueue(3, _date, False, 0, 0))
							_out(_date) = CDbl(_out(_date)) + _totals.TotalSumPaidQueue(3, _date, 0, 0, True)
						Next

					Case CreditorRegistryOption.Queue4
						For Each _date As DateTime In Me.registry_date
							_claims(_date) = CDbl(_claims(_date)) + Convert.ToDouble(_totals.TotalSumClaimQueue(4, _date, False, 0, 0))
							_out(_date) = CDbl(_out(_date)) + _totals.TotalSumPaidQueue(4, _date, 0, 0, True)
						Next

					Case CreditorRegistryOption.All
						For Each _date As DateTime In Me.registry_date
							_claims(_date) = CDbl(_claims(_date)) + Convert.ToDouble(_totals.TotalSumClaimQueue(1, _date, True, 0, 0))
							_claims(_date) = CDbl(_claims(_date)) + Convert.ToDouble(_totals.TotalSumClaimQueue(2, _date, True, 0, 0))
							_claims(_date) = CDbl(_claims(_date)) + Convert.ToDouble(_totals.TotalSumClaimQueue(3, _date, False, 0, 0))
							_claims(_date) = CDbl(_claims(_date)) + Convert.ToDouble(_totals.TotalSumClaimQueue(4, _date, False, 0, 0))
							_out(_date) = CDbl(_out(_date)) + _totals.TotalSumPaidQueue(1, _date, 0, 0, True)
							_out(_date) = CDbl(_out(_date)) + _totals.TotalSumPaidQueue(2, _date, 0, 0, True)
							_out(_date) = CDbl(_out(_date)) + _totals.TotalSumPaidQueue(3, _date, 0, 0, True)
							_out(_date) = CDbl(_out(_date)) + _totals.TotalSumPaidQueue(4, _date, 0, 0, True)
						Next
				End Select

				' Loads every claim of the manager procedure. Its CreditorClaim rows drive the
				' exclusion pass below, and history rows loaded later pile up in the same dataset.
				_cr_ds = CreditorClaimBO.GetAllByManProcId(Me.ManProcID)
				'этот код, подразумевает, что выполняется только 1 погашение на 1 период
				For Each _dt As DateTime In Me.registry_date
					_claims(_dt) = CDbl(_claims(_dt)) - CDbl(_out(_dt))
				Next

				_s_doc.Append("<itogo>")

				For Each _date As DateTime In Me.registry_date

					' Sets both values for a date to zero when it has no claim entry, so the
					' Double conversions below have a number to work with.
					If _claims(_date) Is Nothing Then
						_claims(_date) = 0
						_out(_date) = 0
					End If

					'Вычитаем из начислений исключенные
					For Each _cr_row As Data.CreditorRegistryDS.CreditorClaimRow In _cr_ds.CreditorClaim
						' A claim excluded strictly before the date loses its whole claim_sum from
						' the debt, and its payment history up to date_choice is appended to
						' _cr_ds.CreditorClaimHistory.
						If Not _cr_row.Isexclude_dateNull AndAlso _cr_row.exclude_date < _date Then
							_claims(_date) = CDbl(_claims(_date)) - CDbl(_cr_row.claim_sum)
							'Суммы пени НЕ надо вычитать из списка начислений в исключенном требовании
							CreditorClaimHistoryBO.GetListByClaimID(_cr_row.claim_id, Me.date_choice, _cr_ds)
						End If
					Next

					'Если требование выполнено полностью, то оно исключается из реестра Только в первый период??
					For Each _que4 As Data.CreditorRegistryDS.CreditorClaimHistoryRow In _cr_ds.CreditorClaimHistory
						' Each history row in the dataset at this point moves its sum_paid from
						' paid to debt. Trace for one date: debt 700 and paid 300; an excluded
						' claim of 200 leaves debt 500; a history row of 50 then gives paid 250
						' and debt 550. Rows appended while handling earlier dates are still in
						' the table when later dates are processed.
						_out(_date) = CDbl(_out(_date)) - CDbl(_que4.sum_paid)
						'последний платеж тоже надо возвращать в реестр
						_claims(_date) = CDbl(_claims(_date)) + CDbl(_que4.sum_paid)
					Next

					' Each date becomes <sum date=...> holding <debt> and <paid>. The date
					' attribute uses the default DateTime-to-string conversion, and the amounts
					' use non-breaking space entities.
					_s_doc.Append("<sum date=""" & _date & """>" & _
								  "<debt>" & Util.FormatCurrency(_claims(_date)).Replace(" ", "&#160;") & "</debt>" & _
								  "<paid>" & Util.FormatCurrency(_out(_date)).Replace(" ", "&#160;") & "</paid>" & _
								  "</sum>")

				Next
				_s_doc.Append("</itogo>")
				v = _s_doc.ToString

			Case "REGISTRY.FIRSTQUEUE", "REGISTRY.SECONDQUEUE", "REGISTRY.THIRDQUEUE", _
			"REGISTRY.THIRDQUEUESHTRAF", "REGISTRY.THIRDQUEUETOTAL", "REGISTRY.QUEUE4"
				Dim claim_row As Data.CreditorRegistryDS.CreditorClaimRow
				Dim sum As Double

				Dim claimsDS As New CreditorRegistryDS
				Dim sData As New StringBuilder
				Dim Xdom As New System.Xml.XmlDocument
				Dim NoItogo As Boolean
				Dim sTemp As String

				' Picks the claim list for the requested name. Queues 1, 2 and 4 pass part 0,
				' while the three third-queue names pass 1, 2 and 3 to GetListByQueue, all cut off
				' at date_choice.
				Select Case row.dataname.ToUpper
					Case "REGISTRY.FIRSTQUEUE"
						CreditorClaimBO.GetListByQueue(Me.ManProcID, 1, 0, Me.date_choice, claimsDS)
					Case "REGISTRY.SECONDQUEUE"
						CreditorClaimBO.GetListByQueue(Me.ManProcID, 2, 0, Me.date_choice, claimsDS)
					Case "REGISTRY.THIRDQUEUE"
						CreditorClaimBO.GetListByQueue(Me.ManProcID, 3, 1, Me.date_choice, claimsDS)
					Case "REGISTRY.THIRDQUEUESHTRAF"
						CreditorClaimBO.GetListByQueue(Me.ManProcID, 3, 2, Me.date_choice, claimsDS)
					Case "REGISTRY.THIRDQUEUETOTAL"
						CreditorClaimBO.GetListByQueue(Me.ManProcID, 3, 3, Me.date_choice, claimsDS)
					Case "REGISTRY.QUEUE4"
						CreditorClaimBO.GetListByQueue(Me.ManProcID, 4, 0, Me.date_choice, claimsDS)
				End Select

				' Running row number written as <n>. It grows for every claim, including under
				' THIRDQUEUETOTAL, where no claim element is written.
				Dim xCount As Int32 = 1
				' Per-date column totals, written as <itogo> after the claim loop for every name
				' in this case.
				Dim hTable_debt As New Hashtable
				Dim hTable_paid As New Hashtable

				For Each claim_row In claimsDS.CreditorClaim.Rows
					Dim StartTime As Date
					' Clearing first leaves only this claim's history in the table once it is
					' reloaded up to date_choice; the LINQ query below also filters by claim_id.
					claimsDS.CreditorClaimHistory.Clear()
					CreditorClaimHistoryBO.GetListByClaimID(claim_row.claim_id, Me.date_choice, claimsDS)

					' THIRDQUEUETOTAL leaves out every per-claim element and produces only the
					' <itogo> totals, though the totals are still added up claim by claim.
					If row.dataname.ToUpper <> "REGISTRY.THIRDQUEUETOTAL" Then
						sData.Append("<claim>")
						sData.Append("<n>" & xCount & "</n>")

						If Not IsDBNull(claim_row.Item("_name")) Then
							sData.Append("<creditor>" & Xdom.CreateCDataSection(CStr(claim_row.Item("_name")).Replace("]]>", "]] >")).OuterXml & "</creditor>")
						End If

						sData.Append("<address>")
						' Address parts are joined with commas, each in its own CDATA section. A
						' missing post index still leaves a leading comma before the next part
						' that is present.
						If Not IsDBNull(claim_row.Item("_post_index")) Then
							sData.Append(Xdom.CreateCDataSection(CStr(claim_row.Item("_post_index")).Replace("]]>", "]] >")).OuterXml)
						End If
						If Not IsDBNull(claim_row.Item("_region1")) Then
							sData.Append(", " & Xdom.CreateCDataSection(CStr(claim_row.Item("_region1")).Replace("]]>", "]] >")).OuterXml)
						End If
						If Not IsDBNull(claim_row.Item("_city")) Then
							sData.Append(", " & Xdom.CreateCDataSection(CStr(claim_row.Item("_city")).Replace("]]>", "]] >")).OuterXml)
						End If
						If Not IsDBNull(claim_row.Item("_a_address")) Then
							sData.Append(", " & Xdom.CreateCDataSection(CStr(claim_row.Item("_a_address")).Replace("]]>", "]] >")).OuterXml)
						End If
						sData.Append("</address>")


						'столбец Примечание
						If Not claim_row.IsnoteNull Then
							sData.Append("<note>" & Xdom.CreateCDataSection(claim_row.note.Replace("]]>", "]] >")).OuterXml & "</note>")
						End If
						If Not claim_row.IscommitmentNull Then
							sData.Append("<commitment>" & Xdom.CreateCDataSection(claim_row.commitment.Replace("]]>", "]] >")).OuterXml & "</commitment>")
						End If
						'столбец Номер требования
						If Not claim_row.IsclaimNull Then
							sData.Append("<data_i_nomer>" & Xdom.CreateCDataSection(claim_row.claim.Replace("]]>", "]] >")).OuterXml & "</data_i_nomer>")
						End If
					End If

					'Требования по кредиторам, которые были исключены (погашены) до Даты включительно и попадают в текущую очередь
					If Not claim_row.Isexclude_dateNull AndAlso row.dataname.ToUpper <> "REGISTRY.THIRDQUEUETOTAL" Then
						' An excluded claim gets a line naming its exclusion date, preceded by a
						' <br> inside CDATA when the claim also has a note.
						sData.Append("<exclude_date>")
						If Not claim_row.IsnoteNull Then
							sData.Append(Xdom.CreateCDataSection("<br>").OuterXml)
						End If
						sData.Append("Исключён из реестра " & claim_row.exclude_date.ToShortDateString)
						sData.Append("</exclude_date>")
					End If

					' For each date, the claim's payments up to that date are summed, counting
					' only history rows whose hist_id equals root_id. The claim then falls into
					' one of three cases that decide its debt and paid columns.
					For Each StartTime In Me.registry_date
						NoItogo = False

						If row.dataname.ToUpper <> "REGISTRY.THIRDQUEUETOTAL" Then
							sData.Append("<date date=" & """" & StartTime & """" & ">")
						End If

						'выбираем все суммы погашений по времени_погашения
						Dim curr As Object = claimsDS.CreditorClaimHistory. _
						Where(Function(history) history.claim_id = claim_row.claim_id AndAlso _
							  history.date_paid <= StartTime AndAlso _
							  history.hist_id = history.root_id). _
						Sum(Function(hist) hist.sum_paid)

						'Исключено (Попадает/Не попадает)
						If (Not claim_row.Isexclude_dateNull() AndAlso claim_row.exclude_date > StartTime AndAlso claim_row.date_in <= StartTime) Then
							' First case, excluded after the date but included on or before it:
							' debt is claim_sum minus the payments. For example, 1000 claimed and
							' 400 paid give debt 600 and paid 400. A DBNull payment total writes
							' zero paid and keeps the full claim_sum as debt.
							If IsDBNull(curr) Then
								sTemp = Util.FormatCurrency(0)
								hTable_paid(StartTime) = CDbl(hTable_paid(StartTime)) + 0
							Else
								sTemp = Util.FormatCurrency(CType(curr, Double)).Replace(" ", "&#160;")
								hTable_paid(StartTime) = CDbl(hTable_paid(StartTime)) + CType(curr, Double)
							End If

							If IsDBNull(curr) Then
								'Только в исключённых независимо от строк (строчки есть — строчки нет) указывается всё начисление и начисление пени
								sum = claim_row.claim_sum
							Else
								sum = claim_row.claim_sum - CType(curr, Double)
							End If
							hTable_debt(StartTime) = CDbl(hTable_debt(StartTime)) + sum
						ElseIf (claim_row.Isexclude_dateNull AndAlso claim_row.date_in <= StartTime) Then
							'обычное не исключённое
							If IsDBNull(curr) Then
								sTemp = Util.FormatCurrency(0)
								hTable_paid(StartTime) = CDbl(hTable_paid(StartTime)) + 0
							Else
								sTemp = Util.FormatCurrency(CType(curr, Double)).Replace(" ", "&#160;")
								hTable_paid(StartTime) = CDbl(hTable_paid(StartTime)) + CType(curr, Double)
							End If

							' A claim never excluded and included by the date follows the same
							' arithmetic, except that a null claim_sum gives a debt of 0 without
							' reading the column.
							If IsDBNull(curr) Then
								If Not claim_row.Isclaim_sumNull Then
									sum = claim_row.claim_sum
								Else
									sum = 0
								End If
							Else
								If Not claim_row.Isclaim_sumNull Then
									sum = claim_row.claim_sum - CType(curr, Double)
								Else
									sum = 0
								End If
							End If
							hTable_debt(StartTime) = CDbl(hTable_debt(StartTime)) + sum
						Else
							' Any other claim, such as one not yet included or one excluded on or
							' before the date, shows dashes and adds zero. That still creates the
							' date keys in both totals tables.
							NoItogo = True
							sum = 0
							hTable_debt(StartTime) = CDbl(hTable_debt(StartTime)) + sum
							sTemp = "—"
							hTable_paid(StartTime) = CDbl(hTable_paid(StartTime)) + 0
						End If

						If row.dataname.ToUpper <> "REGISTRY.THIRDQUEUETOTAL" Then
							If NoItogo Then
								sData.Append("<debt>—</debt>")
								sData.Append("<paid>—</paid>")
							Else
								sData.Append("<debt>" & Util.FormatCurrency(sum).Replace(" ", "&#160;") & "</debt>")
								sData.Append("<paid>" & sTemp & "</paid>")
							End If
						End If

						If row.dataname.ToUpper <> "REGISTRY.THIRDQUEUETOTAL" Then
							sData.Append("</date>")
						End If
					Next

					If row.dataname.ToUpper <> "REGISTRY.THIRDQUEUETOTAL" Then
						sData.Append("</claim>")
					End If
					xCount += 1

				Next

				sData.Append("<itogo>")
				For Each dt As Date In Me.registry_date
					' A date that never got a key, for example when the list has no claims, is set
					' to zero so its totals row still appears.
					If hTable_debt(dt) Is Nothing Then
						hTable_debt(dt) = 0
						hTable_paid(dt) = 0
					End If
					sData.Append("<sum date=""" & dt & """>" & _
									  "<debt>" & Util.FormatCurrency(CType(hTable_debt(dt), Double)).Replace(" ", "&#160;") & "</debt>" & _
									  "<paid>" & Util.FormatCurrency(CType(hTable_paid(dt), Double)).Replace(" ", "&#160;") & "</paid>" & _
									  "</sum>")
				Next

				sData.Append("</itogo>")
				v = sData.ToString


			Case Else
				' Unknown names are handled entirely by the base class, which adds its own row.
				' Exiting here skips the AddPropsRow below.
				MyBase.PreparePreconstructedParameterEx(ADocumentID, PreparedParameters, row)

				Exit Sub
		End Select

		' Common storage for every case that did not exit early: v becomes the row's value, and
		' the row's other fields are copied unchanged.
		PreparedParameters.AddPropsRow(ADocumentID, _
									   row.datasource, _
									   row.dataname, _
									   row.name, _
									   row.type, _
									   v, _
									   row.param_id, _
									   False, _
									   row.visible)
	End Sub

	''' <summary>
	''' Wraps text in a CDATA section after breaking every ]]&gt; into ]] &gt;, so the text cannot
	''' end the section itself.
	''' </summary>
	Private Shared Function Element(ByVal str As String, ByVal xmldom As System.Xml.XmlDocument) As String
		Return xmldom.CreateCDataSection(str.Replace("]]>", "]] >")).OuterXml
	End Function

	''' <summary>
	''' Builds one &lt;row&gt; per creditor registry entry in the queue and part taken from the
	''' parameter name. Each row holds numbering, dates, creditor identifiers, up to six creditor
	''' details and a note.
	''' </summary>
	Public Shared Function PrepareRegistryNewQueueInfo(ByVal param As String, _
													   ByVal manager_id As Guid, ByVal procedure_id As Guid, _
													   ByVal deptor_id As Guid, ByVal dateRegistry As DateTime) As String
		Dim _queue As Byte = 0
		Dim _part As Byte = 0

		' Queue 10 stands for the B queue names. An unlisted name keeps queue 0 and part 0, and
		' these go to the facade unchanged. No part 3 name is mapped here.
		Select Case param
			Case "REGISTRYNEW.FIRSTQUEUEINFO" : _queue = 1
			Case "REGISTRYNEW.SECONDQUEUEINFO" : _queue = 2
			Case "REGISTRYNEW.THIRDQUEUEINFOP1" : _queue = 3 : _part = 1
			Case "REGISTRYNEW.THIRDQUEUEINFOP2" : _queue = 3 : _part = 2

			Case "REGISTRYNEW.THIRDQUEUEINFOP4" : _queue = 3 : _part = 4
			Case "REGISTRYNEW.FOURTHQUEUEINFO" : _queue = 4 : _part = 1
			Case "REGISTRYNEW.FOURTHQUEUEINFO2" : _queue = 4 : _part = 2

			Case "REGISTRYNEW.BQUEUEINFOP1" : _queue = 10 : _part = 1
			Case "REGISTRYNEW.BQUEUEINFOP2" : _queue = 10 : _part = 2

			Case "REGISTRYNEW.BQUEUEINFOP4" : _queue = 10 : _part = 4
		End Select

		Dim sData As New StringBuilder
		Dim Xdom As New System.Xml.XmlDocument

		Dim creditorData As IList(Of String) = Nothing
		Dim registryDS As Data.CreditorRegistryDS
		Dim rowManagerProcedureDS As Data.ManagerProcedureDS.ManagerProcedureRow
		Dim managerName As String
		Dim note As String
		Dim totalsArgs As New RegistryTotalsArgs(manager_id, procedure_id, deptor_id)

		Dim creditor_row As CreditorRegistryDS.CreditorRegistryRow
		Dim rows As IList(Of CreditorRegistryDS.CreditorRegistryRow) = RegistryFacade.GetCreditorRegistryListByQueue(totalsArgs, _queue, _part, dateRegistry)

		' The manager procedure, its full claim set and the manager name are loaded only when
		' there are rows, and only once for all of them. GetNote takes all three for every row.
		If rows.Count > 0 Then
			rowManagerProcedureDS = ManagerProcedureBO.GetById(manager_id, procedure_id, deptor_id).ManagerProcedure(0)
			registryDS = CreditorClaimBO.GetAllByManProcId(rowManagerProcedureDS.manproc_id)
			managerName = ManagerBO.GetManagerName(rowManagerProcedureDS.manager_id)

			For Each creditor_row In rows
				sData.Append("<row>")
				If Not creditor_row.Isnumber_lineNull Then
					sData.AppendFormat("<pp>{0}</pp>", creditor_row.number_line)
				End If
				If Not creditor_row.Isdate_inNull() Then
					sData.Append("<date_in>" & creditor_row.date_in & "</date_in>")
				End If
				If Not creditor_row.Iscontact_idNull() Then
					sData.AppendFormat("<creditor_id>{0}</creditor_id>", creditor_row.contact_id)
				End If
				If Not creditor_row.Iscreditor_noNull Then
					sData.Append("<creditor_no>" & creditor_row.creditor_no & "</creditor_no>")
				End If

				creditorData = CreditorBO.GetCreditorInfo(creditor_row)

				' Reads six strings from GetCreditorInfo's result. Empty ones are skipped, and the
				' rest are written under the tag at the same index in elements.
				For i As Integer = 0 To 5
					If creditorData(i) <> String.Empty Then
						sData.AppendFormat("<{0}>{1}</{0}>", elements(i), Element(creditorData(i), Xdom))
					End If
				Next

				' The note element is always written, and it stays empty when GetNote returns
				' Nothing or an empty string.
				sData.Append("<note>")
				note = CreditorRegistryBO.GetNote(creditor_row, registryDS, rowManagerProcedureDS.verdict_def_id, managerName, _queue, _part)
				If Not String.IsNullOrEmpty(note) Then
					sData.Append(Xdom.CreateCDataSection(note.Replace("]]>", "]] >")).OuterXml)
				End If
				sData.Append("</note>")

				sData.Append("</row>")
			Next
		End If

		Return sData.ToString
	End Function

	''' <summary>
	''' Serialises the claims of one queue and part from RegistryFacade.GetCreditorClaimListByQueue.
	''' For the interest parts of queues 3 and 10, it adds details of the referenced claim.
	''' </summary>
	Public Shared Function PrepareRegistryNewQueueClaim(ByVal param As String, _
														ByVal manager_id As Guid, ByVal procedure_id As Guid, _
														ByVal deptor_id As Guid, ByVal dateRegistry As DateTime) As String
		Dim _queue As Byte = 0
		Dim _part As Byte = 0
		PrepareRegistryNewQueueClaimOrClaimHistParams(param, _queue, _part)

		Dim sData As New StringBuilder
		Dim Xdom As New System.Xml.XmlDocument
		Dim creditor_row As CreditorRegistryDS.CreditorClaimRow

		Dim totalsArgs As New RegistryTotalsArgs(manager_id, procedure_id, deptor_id)
		Dim rows As IList(Of CreditorRegistryDS.CreditorClaimRow) = RegistryFacade.GetCreditorClaimListByQueue(totalsArgs, _queue, _part, dateRegistry)

		For Each creditor_row In rows
			sData.Append("<row>")
			If Not creditor_row.Isnumber_lineNull Then
				sData.Append("<pp>" & creditor_row.number_line & "</pp>")
			End If
			If Not creditor_row.Isdate_inNull() Then
				sData.Append("<date_in>" & creditor_row.date_in & "</date_in>")
			End If
			If Not creditor_row.Is_contact_idNull() Then
				sData.AppendFormat("<creditor_id>{0}</creditor_id>", creditor_row._contact_id)
			End If
			If Not creditor_row.Is_creditor_noNull Then
				sData.Append("<creditor_no>" & creditor_row._creditor_no & "</creditor_no>")
			End If
			If Not creditor_row.Isclaim_noNull Then
				sData.Append("<claim_no>" & creditor_row.claim_no & "</claim_no>")
			End If
			If Not creditor_row.IscommitmentNull Then
				sData.Append("<commitment>" & Xdom.CreateCDataSection(creditor_row.commitment.Replace("]]>", "]] >")).OuterXml & "</commitment>")
			End If
			If Not creditor_row.IsclaimNull Then
				sData.Append("<claim>" & Xdom.CreateCDataSection(creditor_row.claim.Replace("]]>", "]] >")).OuterXml & "</claim>")
			End If
			If Not creditor_row.Isclaim_dateNull() Then
				' claim_date goes through CStr, so its text follows the current culture's date
				' format.
				sData.Append("<claim_date>" & Xdom.CreateCDataSection(CStr(creditor_row.claim_date).Replace("]]>", "]] >")).OuterXml & "</claim_date>")
			End If
			If Not creditor_row.Isclaim_sumNull Then
				' The amount is formatted by Util.FormatCurrency, with spaces turned into
				' non-breaking space entities inside the CDATA section.
				sData.Append("<claim_sum>" & Xdom.CreateCDataSection(Util.FormatCurrency(creditor_row.claim_sum).Replace(" ", "&#160;")).OuterXml & "</claim_sum>")
			End If
			If Not creditor_row.IsreasonNull Then
				sData.Append("<reason>" & Xdom.CreateCDataSection(creditor_row.reason.Replace("]]>", "]] >")).OuterXml & "</reason>")
			End If
			'1.1.1.Требования по начислению процентов на основное требование, а также встречные требования кредитора к должнику.
			Select Case param
				Case "REGISTRYNEW.THIRDQUEUECLAIMP3", "REGISTRYNEW.BQUEUECLAIMP3"
					Dim CreditorClaimRefDS As Data.CreditorRegistryDS
					Dim b_require_queue4part As Boolean
					Dim is_builder As Boolean
					Dim b_ref_part As Integer
					Dim b_ref_queue As Integer
					Dim q4part As Integer

					CreditorClaimRefDS = New CreditorRegistryDS
					' Loads the claim that this interest claim refers to, by claim_ref_id. If no
					' row matches, an exception is raised and the whole parameter fails.
					CreditorClaimBO.GetById(creditor_row.claim_ref_id, CreditorClaimRefDS)
					If CreditorClaimRefDS.CreditorClaim.Count = 0 Then
						Throw New Exception("Требование, на которое начислены проценты, не найдено")
					Else
						b_ref_queue = CreditorClaimRefDS.CreditorClaim(0)._queue
						b_ref_part = CreditorClaimRefDS.CreditorClaim(0)._part
						is_builder = DeptorBO.IsBuilder(deptor_id)
						' The referenced claim gets the extra number when it is in queue 3 for a
						' debtor that is not a builder, or in queue 10 for any debtor.
						b_require_queue4part = (b_ref_queue = 3 AndAlso Not is_builder) OrElse b_ref_queue = 10

						' Select Case True takes the first branch that matches. Queue 3 part 1 for
						' a non-builder gives 8 and part 2 gives 12. A builder's queue 3 part 1
						' gives 21 and part 2 gives 25. Queue 10 parts 1 and 2 give 8 and 12. Any
						' other part gives 0, and then no extra number is printed.
						Select Case True
							Case b_ref_part = 1 AndAlso b_require_queue4part
								q4part = 8
							Case b_ref_part = 2 AndAlso b_require_queue4part
								q4part = 12
							Case b_ref_part = 1 AndAlso is_builder AndAlso b_ref_queue = 3
								q4part = 21
							Case b_ref_part = 2 AndAlso is_builder AndAlso b_ref_queue = 3
								q4part = 25
							Case Else
								q4part = 0
						End Select

						'Для строителей вместо 3 очереди 4
						If is_builder AndAlso b_ref_queue = 3 Then
							b_ref_queue = 4
						End If

						' Both remappings run after q4part is chosen, so they change only the
						' printed queue number: for a builder, queue 3 prints as 4 and queue 10
						' prints as 3. Their order matters, because swapping the two checks would
						' turn a 10 into 3 and then into 4.
						If is_builder AndAlso b_ref_queue = 10 Then
							b_ref_queue = 3
						End If

						' The claim reference reads №claim_noТ, №queueР, №partЧ and, if present,
						' №q4partТ. The creditor reference below prints q4part minus one, so 8
						' becomes 7 and 21 becomes 20.
						sData.Append("<claim_no_ref>")
						If Not CreditorClaimRefDS.CreditorClaim(0).Isclaim_noNull() Then
							sData.Append("№" & CreditorClaimRefDS.CreditorClaim(0).claim_no & "Т, ")
						End If
						sData.Append("№" & b_ref_queue & "Р, ")
						sData.Append("№" & CreditorClaimRefDS.CreditorClaim(0)._part & "Ч")
						If q4part <> 0 Then
							sData.Append(", №" & q4part & "Т")
						End If
						sData.Append("</claim_no_ref>")
						sData.Append("<claim_sum_ref>" & Xdom.CreateCDataSection(Util.FormatCurrency(CreditorClaimRefDS.CreditorClaim(0).claim_sum).Replace(" ", "&#160;")).OuterXml & "</claim_sum_ref>")
						sData.Append("<creditor_no_ref>")
						sData.Append("№" & CreditorClaimRefDS.CreditorClaim(0)._creditor_no & "К, ")
						sData.Append("№" & b_ref_queue & "Р, ")
						sData.Append("№" & CreditorClaimRefDS.CreditorClaim(0)._part & "Ч")
						If q4part <> 0 Then
							sData.Append(", №" & q4part - 1 & "Т")
						End If

						sData.Append("</creditor_no_ref>")
					End If

					If Not creditor_row.Isperc_periodNull() Then
						sData.Append("<perc_period>" & Xdom.CreateCDataSection(creditor_row.perc_period.Replace("]]>", "]] >")).OuterXml & "</perc_period>")
					End If
					If Not creditor_row.Isperc_rateNull() Then
						' perc_rate is written with the P format in the current culture, so 0.12
						' appears as twelve per cent with two decimals.
						sData.Append("<perc_rate>" & Xdom.CreateCDataSection(creditor_row.perc_rate.ToString("P")).OuterXml & "</perc_rate>")
					End If

			End Select

			If Not creditor_row.IsnoteNull Then
				sData.AppendFormat("<note>{0}</note>", Xdom.CreateCDataSection(creditor_row.note.Replace("]]>", "]] >")).OuterXml)
			End If

			sData.Append("</row>")
		Next

		Return sData.ToString
	End Function

	''' <summary>
	''' Maps a CLAIM or CLAIMHIST name to a queue and part. Queues 1 and 2 use part 0, and the other
	''' queues convert the template's part number through CreditorClaimBO.ConvertClaimPart for that
	''' queue. Unknown names leave the ByRef arguments as they were passed.
	''' </summary>
	Private Shared Sub PrepareRegistryNewQueueClaimOrClaimHistParams(ByVal param As String, ByRef queue As Byte, ByRef part As Byte)
		Select Case param
			Case "REGISTRYNEW.FIRSTQUEUECLAIM", "REGISTRYNEW.FIRSTQUEUECLAIMHIST"
				queue = 1
				part = 0

			Case "REGISTRYNEW.SECONDQUEUECLAIM", "REGISTRYNEW.SECONDQUEUECLAIMHIST"
				queue = 2
				part = 0

			Case "REGISTRYNEW.THIRDQUEUECLAIMP1", "REGISTRYNEW.THIRDQUEUECLAIMHISTP1"
				queue = 3
				part = CreditorClaimBO.ConvertClaimPart(queue, 1)

			Case "REGISTRYNEW.THIRDQUEUECLAIMP2", "REGISTRYNEW.THIRDQUEUECLAIMHISTP2"
				queue = 3
				part = CreditorClaimBO.ConvertClaimPart(queue, 2)

			Case "REGISTRYNEW.THIRDQUEUECLAIMP3", "REGISTRYNEW.THIRDQUEUECLAIMHISTP3"
				queue = 3
				part = CreditorClaimBO.ConvertClaimPart(queue, 3)

			Case "REGISTRYNEW.THIRDQUEUECLAIMP4", "REGISTRYNEW.THIRDQUEUECLAIMHISTP4"
				queue = 3
				part = CreditorClaimBO.ConvertClaimPart(queue, 4)

			Case "REGISTRYNEW.FOURTHQUEUECLAIM", "REGISTRYNEW.FOURTHQUEUECLAIMHIST"
				queue = 4
				part = CreditorClaimBO.ConvertClaimPart(queue, 1)

			Case "REGISTRYNEW.FOURTHQUEUECLAIM2", "REGISTRYNEW.FOURTHQUEUECLAIMHIST2"
				queue = 4
				part = CreditorClaimBO.ConvertClaimPart(queue, 2)

			Case "REGISTRYNEW.BQUEUECLAIMP1", "REGISTRYNEW.BQUEUECLAIMHISTP1"
				queue = 10
				part = CreditorClaimBO.ConvertClaimPart(queue, 1)

			Case "REGISTRYNEW.BQUEUECLAIMP2", "REGISTRYNEW.BQUEUECLAIMHISTP2"
				queue = 10
				part = CreditorClaimBO.ConvertClaimPart(queue, 2)

			Case "REGISTRYNEW.BQUEUECLAIMP3", "REGISTRYNEW.BQUEUECLAIMHISTP3"
				queue = 10
				part = CreditorClaimBO.ConvertClaimPart(queue, 3)

			Case "REGISTRYNEW.BQUEUECLAIMP4", "REGISTRYNEW.BQUEUECLAIMHISTP4"
				queue = 10
				part = CreditorClaimBO.ConvertClaimPart(queue, 4)
		End Select
	End Sub

	''' <summary>
	''' Lists payment-history rows for a queue and part, sorted with HistoryComparer. For each row
	''' it writes the payment, the remaining sum, the dates and the exclusion details.
	''' </summary>
	Public Shared Function PrepareRegistryNewQueueClaimHist(ByVal param As String, _
															ByVal manager_id As Guid, _
															ByVal procedure_id As Guid, _
															ByVal deptor_id As Guid, _
															ByVal dateRegistry As DateTime) As String
		Dim _queue As Byte = 0
		Dim _part As Byte = 0
		PrepareRegistryNewQueueClaimOrClaimHistParams(param, _queue, _part)

		' Part 3 of queue 3 or queue 10 is the only case that asks the facade for part-3 handling
		' and writes <creditor_no_ref>.
		Dim is_queue_3_part3 As Boolean = param = "REGISTRYNEW.THIRDQUEUECLAIMHISTP3" OrElse param = "REGISTRYNEW.BQUEUECLAIMHISTP3"

		Dim totalsArgs As New RegistryTotalsArgs(manager_id, procedure_id, deptor_id)
		Dim rows As List(Of Data.CreditorRegistryDS.CreditorClaimHistoryRow) = _
			RegistryFacade.GetCreditorClaimHistoryListByQueue(totalsArgs, _queue, _part, is_queue_3_part3, dateRegistry, True)

		Dim sData As New StringBuilder
		Dim Xdom As New System.Xml.XmlDocument

		Dim creditorClaimHistoryDS As CreditorRegistryDS.CreditorClaimHistoryRow
		Dim percent As String

		' Rows are ordered by HistoryComparer applied to whole rows, so the order returned by the
		' facade is not kept.
		rows = rows.OrderBy(Function(h) h, New HistoryComparer).ToList()


		For Each creditorClaimHistoryDS In rows
			sData.Append("<row>")

			'столбец Порядковый номер
			If Not creditorClaimHistoryDS.Isnumber_lineNull Then
				sData.Append("<pp>" & creditorClaimHistoryDS.number_line & "</pp>")
			End If
			' Rows whose hist_id is Guid.Empty leave out date_in, the remaining sum and the
			' payment date, but keep all other columns.
			If Not creditorClaimHistoryDS.Isdate_inNull AndAlso creditorClaimHistoryDS.hist_id <> Guid.Empty Then
				sData.Append("<date_in>" & creditorClaimHistoryDS.date_in & "</date_in>")
			End If
			If Not creditorClaimHistoryDS.Is_contact_idNull Then
				'частностью интерфейса является наличие у первого платежа Guid.Empty в поле hist_id
				sData.AppendFormat("<creditor_id>{0}</creditor_id>", creditorClaimHistoryDS._contact_id)
			End If
			'столбец Номер кредитора из заявления о включении в реестр кредиторов
			If Not creditorClaimHistoryDS.Is_creditor_noNull Then
				sData.Append("<creditor_no>" & creditorClaimHistoryDS._creditor_no & "</creditor_no>")
			End If
			'столбец Номер требования
			If Not creditorClaimHistoryDS.Is_claim_noNull Then
				sData.Append("<claim_no>" & creditorClaimHistoryDS._claim_no & "</claim_no>")
			End If
			'столбец Примечание
			If Not creditorClaimHistoryDS.IscommentNull Then
				sData.Append("<comment>" & Xdom.CreateCDataSection(creditorClaimHistoryDS.comment.Replace("]]>", "]] >")).OuterXml & "</comment>")
			End If
			'столбец Размер погашения (руб. коп.)
			If Not creditorClaimHistoryDS.Issum_paidNull Then
				sData.Append("<sum_paid>" & Xdom.CreateCDataSection(Util.FormatCurrency(creditorClaimHistoryDS.sum_paid).Replace(" ", "&#160;")).OuterXml & "</sum_paid>")
			End If
			If is_queue_3_part3 Then
				sData.Append("<creditor_no_ref>").Append(creditorClaimHistoryDS._creditor_ref).Append("</creditor_no_ref>")
			End If
			' A zero percent prints as a dash. IIf evaluates both branches, so ToString also runs
			' in that case.
			percent = IIf(creditorClaimHistoryDS.percent = 0, "—", creditorClaimHistoryDS.percent.ToString("P"))
			sData.Append("<percent_ratio>" & Xdom.CreateCDataSection(percent).OuterXml & "</percent_ratio>")

			'столбец Сумма непогашенного требования (руб. коп.)
			If creditorClaimHistoryDS.hist_id <> Guid.Empty Then sData.Append("<nepogasheno>" & Xdom.CreateCDataSection(Util.FormatCurrency(creditorClaimHistoryDS.sum_rest).Replace(" ", "&#160;")).OuterXml & "</nepogasheno>")
			'столбец Дата исполнения/размер погашения
			If Not creditorClaimHistoryDS.Isdate_paidNull AndAlso creditorClaimHistoryDS.hist_id <> Guid.Empty Then
				sData.Append("<date_paid>" & Xdom.CreateCDataSection(CStr(creditorClaimHistoryDS.date_paid)).OuterXml & "</date_paid>")
			End If
			'столбец Дата исключения из реестра кредиторов
			If Not creditorClaimHistoryDS.Is_exclude_dateNull Then
				' _exclude_date goes through CStr inside CDATA, so it uses the current culture's
				' date and time format.
				sData.Append("<exclude_date>" & Xdom.CreateCDataSection(CStr(creditorClaimHistoryDS._exclude_date)).OuterXml & "</exclude_date>")
			End If
			If Not creditorClaimHistoryDS.Is_exclude_reasonNull Then
				sData.Append("<exclude_reason>" & Xdom.CreateCDataSection(creditorClaimHistoryDS._exclude_reason.Replace("]]>", "]] >")).OuterXml & "</exclude_reason>")
			End If
			If Not creditorClaimHistoryDS.IsnoteNull Then
				sData.Append("<note>" & Xdom.CreateCDataSection(creditorClaimHistoryDS.note.Replace("]]>", "]] >")).OuterXml & "</note>")
			End If
			If Not creditorClaimHistoryDS.Islink_to_nextNull Then
				sData.Append("<link_to_next>" & Xdom.CreateCDataSection(creditorClaimHistoryDS.link_to_next.Replace("]]>", "]] >")).OuterXml & "</link_to_next>")
			End If
			sData.Append("</row>")
		Next

		Return sData.ToString
	End Function

	''' <summary>
	''' Lists pledge rows for queue 3 or queue 10, with creditor numbers, contract, pledge sum and
	''' percentage.
	''' </summary>
	Public Shared Function PrepareRegistryNewQueueClaimPawn(ByVal param As String, ByVal manager_id As Guid, _
															ByVal procedure_id As Guid, _
															ByVal deptor_id As Guid, _
															ByVal dateRegistry As DateTime) As String
		Dim sData As New StringBuilder
		Dim Xdom As New System.Xml.XmlDocument
		Dim creditor_claim_row As CreditorRegistryDS.CreditorClaimPawnRow
		Dim rows As IEnumerable(Of CreditorRegistryDS.CreditorClaimPawnRow)
		Dim totalsArgs As New RegistryTotalsArgs(manager_id, procedure_id, deptor_id)

		rows = Nothing

		' Any name containing REGISTRYNEW.BQUEUECLAIM reads queue 10; every other name reads queue
		' 3.
		If param.Contains("REGISTRYNEW.BQUEUECLAIM") Then
			rows = RegistryFacade.GetCreditorClaimPawnListByQueue(totalsArgs, dateRegistry, 10)
		Else
			rows = RegistryFacade.GetCreditorClaimPawnListByQueue(totalsArgs, dateRegistry, 3)
		End If

		For Each creditor_claim_row In rows
			sData.Append("<row>")

			If Not creditor_claim_row.Isnumber_lineNull Then
				sData.Append("<pp>" & creditor_claim_row.number_line & "</pp>")
			End If

			If Not creditor_claim_row.Isdate_inNull() Then
				sData.Append("<date_in>" & creditor_claim_row.date_in & "</date_in>")
			End If

			If Not creditor_claim_row.Is_contact_idNull() Then
				sData.AppendFormat("<creditor_id>{0}</creditor_id>", creditor_claim_row._contact_id)
			End If

			If Not creditor_claim_row.Is_creditor_noNull() Then
				sData.Append("<creditor_no>" & creditor_claim_row._creditor_no & "</creditor_no>")
			End If

			If Not creditor_claim_row.Is_claim_noNull Then
				sData.Append("<claim_no>" & creditor_claim_row._claim_no & "</claim_no>")
			End If

			If Not creditor_claim_row.IscontractNull Then
				sData.Append("<contract>" & Xdom.CreateCDataSection(creditor_claim_row.contract.Replace("]]>", "]] >")).OuterXml & "</contract>")
			End If

			If Not creditor_claim_row.Ispawn_sumNull() Then
				sData.Append("<pawn_sum>" & Xdom.CreateCDataSection(Util.FormatCurrency(creditor_claim_row.pawn_sum).Replace(" ", "&#160;")).OuterXml & "</pawn_sum>")
			End If

			' A null _percent prints a dash; any other value prints in P format.
			If creditor_claim_row.Is_percentNull() Then
				sData.Append("<percent_ratio>" & Xdom.CreateCDataSection("—").OuterXml & "</percent_ratio>")
			Else
				sData.Append("<percent_ratio>" & Xdom.CreateCDataSection(creditor_claim_row._percent.ToString("P")).OuterXml & "</percent_ratio>")
			End If

			If Not creditor_claim_row.IsnoteNull Then
				sData.Append("<note>" & Xdom.CreateCDataSection(creditor_claim_row.note.Replace("]]>", "]] >")).OuterXml & "</note>")
			End If

			sData.Append("</row>")
		Next

		Return sData.ToString
	End Function

	''' <summary>
	''' Returns the summary block for one queue and part: creditor and claim counts, excluded-claim
	''' count, total claim sum, paid sum and the paid share.
	''' </summary>
	Public Shared Function PrepareRegistryNewQueueSummary(ByVal param As String, _
	ByVal ManagerID As Guid, ByVal ProcedureID As Guid, ByVal DeptorID As Guid, ByVal dateRegistry As DateTime) As String
		Dim sData As New StringBuilder
		Dim percent_ratio As Double
		Dim otvet As String

		Dim totalsCalculator As RegistryTotalsCalculator
		Dim total_sum As Double
		Dim total_sum_paid As Double
		Dim total_sum_queue3part3 As Double
		Dim count_claims As String
		Dim count_creditors As String
		Dim count_exclude_claims As String

		Dim Xdom As New System.Xml.XmlDocument

		' Counts start as empty strings, so a name that matches no case below gives empty count
		' elements and zero sums.
		count_creditors = String.Empty
		count_claims = String.Empty
		count_exclude_claims = String.Empty

		totalsCalculator = New RegistryTotalsCalculator(New RegistryTotalsArgs(ManagerID, ProcedureID, DeptorID))

		Select Case param
			Case "REGISTRYNEW.SUMMARY1"
				count_creditors = totalsCalculator.CountCreditors(1, 1, dateRegistry, False).ToString
				count_claims = totalsCalculator.CountInClaims(1, 1, dateRegistry, False).ToString
				count_exclude_claims = totalsCalculator.CountExClaims(1, 1, dateRegistry).ToString
				total_sum = Convert.ToDouble(totalsCalculator.TotalSumClaim(1, 1, dateRegistry, False))
				total_sum_paid = totalsCalculator.TotalSumPaid(1, 1, dateRegistry, False)
			Case "REGISTRYNEW.SUMMARY2"
				count_creditors = totalsCalculator.CountCreditors(2, 1, dateRegistry, False).ToString
				count_claims = totalsCalculator.CountInClaims(2, 1, dateRegistry, False).ToString
				count_exclude_claims = totalsCalculator.CountExClaims(2, 1, dateRegistry).ToString
				total_sum = Convert.ToDouble(totalsCalculator.TotalSumClaim(2, 1, dateRegistry, False))
				total_sum_paid = totalsCalculator.TotalSumPaid(2, 1, dateRegistry, False)
			Case "REGISTRYNEW.SUMMARY31"
				count_creditors = totalsCalculator.CountCreditors(3, 1, dateRegistry, False).ToString
				count_claims = totalsCalculator.CountInClaims(3, 1, dateRegistry, False).ToString
				count_exclude_claims = totalsCalculator.CountExClaims(3, 1, dateRegistry).ToString
				total_sum = Convert.ToDouble(totalsCalculator.TotalSumClaim(3, 1, dateRegistry, False))
				total_sum_paid = totalsCalculator.TotalSumPaid(3, 1, dateRegistry, False)
				total_sum_queue3part3 = Convert.ToDouble(totalsCalculator.TotalSumClaimQueue(3, dateRegistry, _
					False, 0, 0))
			Case "REGISTRYNEW.SUMMARY32"
				count_creditors = totalsCalculator.CountCreditors(3, 2, dateRegistry, False).ToString
				count_claims = totalsCalculator.CountInClaims(3, 2, dateRegistry, False).ToString
				count_exclude_claims = totalsCalculator.CountExClaims(3, 2, dateRegistry).ToString
				total_sum = Convert.ToDouble(totalsCalculator.TotalSumClaim(3, 2, dateRegistry, False))
				total_sum_paid = totalsCalculator.TotalSumPaid(3, 2, dateRegistry, False)
				total_sum_queue3part3 = Convert.ToDouble(totalsCalculator.TotalSumClaimQueue(3, dateRegistry, _
					False, 0, 0))
			Case "REGISTRYNEW.SUMMARY33"
				count_creditors = totalsCalculator.CountCreditors(3, 3, dateRegistry, False).ToString
				count_claims = totalsCalculator.CountInClaims(3, 3, dateRegistry, False).ToString
				count_exclude_claims = totalsCalculator.CountExClaims(3, 3, dateRegistry).ToString
				total_sum = Convert.ToDouble(totalsCalculator.TotalSumClaim(3, 3, dateRegistry, False))
				total_sum_paid = totalsCalculator.TotalSumPaid(3, 3, dateRegistry, False)
				total_sum_queue3part3 = Convert.ToDouble(totalsCalculator.TotalSumClaimQueue(3, dateRegistry, _
					False, 0, 0))
			Case "REGISTRYNEW.SUMMARY34"
				count_creditors = totalsCalculator.CountCreditors(3, 4, dateRegistry, False).ToString
				count_claims = totalsCalculator.CountInClaims(3, 4, dateRegistry, False).ToString
				count_exclude_claims = totalsCalculator.CountExClaims(3, 4, dateRegistry).ToString
				total_sum = Convert.ToDouble(totalsCalculator.TotalSumClaim(3, 4, dateRegistry, False))
				total_sum_paid = totalsCalculator.TotalSumPaid(3, 4, dateRegistry, False)
				total_sum_queue3part3 = Convert.ToDouble(totalsCalculator.TotalSumClaimQueue(3, dateRegistry, _
					False, 0, 0))
			Case "REGISTRYNEW.SUMMARY4"
				count_creditors = totalsCalculator.CountCreditors(4, 1, dateRegistry, False).ToString
				count_claims = totalsCalculator.CountInClaims(4, 1, dateRegistry, False).ToString
				count_exclude_claims = totalsCalculator.CountExClaims(4, 1, dateRegistry).ToString
				total_sum = Convert.ToDouble(totalsCalculator.TotalSumClaim(4, 1, dateRegistry, False))
				total_sum_paid = totalsCalculator.TotalSumPaid(4, 1, dateRegistry, False)
				total_sum_queue3part3 = Convert.ToDouble(totalsCalculator.TotalSumClaimQueue(4, dateRegistry, _
					False, 0, 0))
			Case "REGISTRYNEW.SUMMARY42"
				count_creditors = totalsCalculator.CountCreditors(4, 2, dateRegistry, False).ToString
				count_claims = totalsCalculator.CountInClaims(4, 2, dateRegistry, False).ToString
				count_exclude_claims = totalsCalculator.CountExClaims(4, 2, dateRegistry).ToString
				total_sum = Convert.ToDouble(totalsCalculator.TotalSumClaim(4, 2, dateRegistry, False))
				total_sum_paid = totalsCalculator.TotalSumPaid(4, 2, dateRegistry, False)
				total_sum_queue3part3 = Convert.ToDouble(totalsCalculator.TotalSumClaimQueue(4, dateRegistry, _
					False, 0, 0))
			Case "REGISTRYNEW.SUMMARYB1"
				count_creditors = totalsCalculator.CountCreditors(10, 1, dateRegistry, False).ToString
				count_claims = totalsCalculator.CountInClaims(10, 1, dateRegistry, False).ToString
				count_exclude_claims = totalsCalculator.CountExClaims(10, 1, dateRegistry).ToString
				total_sum = Convert.ToDouble(totalsCalculator.TotalSumClaim(10, 1, dateRegistry, False))
				total_sum_paid = totalsCalculator.TotalSumPaid(10, 1, dateRegistry, False)
				total_sum_queue3part3 = Convert.ToDouble(totalsCalculator.TotalSumClaimQueue(10, dateRegistry, _
					False, 0, 0))
			Case "REGISTRYNEW.SUMMARYB2"
				count_creditors = totalsCalculator.CountCreditors(10, 2, dateRegistry, False).ToString
				count_claims = totalsCalculator.CountInClaims(10, 2, dateRegistry, False).ToString
				count_exclude_claims = totalsCalculator.CountExClaims(10, 2, dateRegistry).ToString
				total_sum = Convert.ToDouble(totalsCalculator.TotalSumClaim(10, 2, dateRegistry, False))
				total_sum_paid = totalsCalculator.TotalSumPaid(10, 2, dateRegistry, False)
				total_sum_queue3part3 = Convert.ToDouble(totalsCalculator.TotalSumClaimQueue(10, dateRegistry, _
					False, 0, 0))
			Case "REGISTRYNEW.SUMMARYB3"
				count_creditors = totalsCalculator.CountCreditors(10, 3, dateRegistry, False).ToString
				count_claims = totalsCalculator.CountInClaims(10, 3, dateRegistry, False).ToString
				count_exclude_claims = totalsCalculator.CountExClaims(10, 3, dateRegistry).ToString
				total_sum = Convert.ToDouble(totalsCalculator.TotalSumClaim(10, 3, dateRegistry, False))
				total_sum_paid = totalsCalculator.TotalSumPaid(10, 3, dateRegistry, False)
				total_sum_queue3part3 = Convert.ToDouble(totalsCalculator.TotalSumClaimQueue(10, dateRegistry, _
					False, 0, 0))
			Case "REGISTRYNEW.SUMMARYB4"
				count_creditors = totalsCalculator.CountCreditors(10, 4, dateRegistry, False).ToString
				count_claims = totalsCalculator.CountInClaims(10, 4, dateRegistry, False).ToString
				count_exclude_claims = totalsCalculator.CountExClaims(10, 4, dateRegistry).ToString
				total_sum = Convert.ToDouble(totalsCalculator.TotalSumClaim(10, 4, dateRegistry, False))
				total_sum_paid = totalsCalculator.TotalSumPaid(10, 4, dateRegistry, False)
				total_sum_queue3part3 = Convert.ToDouble(totalsCalculator.TotalSumClaimQueue(10, dateRegistry, _
					False, 0, 0))
		End Select

		' For SUMMARY1 and SUMMARY2, the share divides paid by the part's own claim total. Every
		' other name divides by the whole-queue claim total from TotalSumClaimQueue for queue 3, 4
		' or 10.
		Try
			Select Case param
				Case "REGISTRYNEW.SUMMARY1", "REGISTRYNEW.SUMMARY2"
					percent_ratio = total_sum_paid / total_sum
				Case Else
					percent_ratio = total_sum_paid / total_sum_queue3part3
			End Select
		Catch
			percent_ratio = 0.0
		End Try


		' Counts are written as plain ToString text, unlike the sums, which are wrapped in CDATA
		' and use non-breaking space entities.
		sData.Append("<vsego_kreditorov>" & count_creditors & "</vsego_kreditorov>")
		sData.Append("<vsego_trebovaniy>" & count_claims & "</vsego_trebovaniy>")
		sData.Append("<obshaya_summa>" & Xdom.CreateCDataSection(Util.FormatCurrency(total_sum).Replace(" ", "&#160;").Replace("]]>", "]] >")).OuterXml & _
			"</obshaya_summa>")
		sData.Append("<pogashennaya_summa>" & Xdom.CreateCDataSection(Util.FormatCurrency(total_sum_paid).Replace(" ", "&#160;").Replace("]]>", "]] >")).OuterXml & _
			"</pogashennaya_summa>")
		' Dividing a Double by zero gives infinity or NaN rather than an exception, so a zero
		' denominator is caught here and printed as a dash. For example, 250 paid of 1000 gives
		' twenty-five per cent in P format.
		If Double.IsInfinity(percent_ratio) OrElse Double.IsNaN(percent_ratio) Then
			sData.Append("<percent_ratio>" & Xdom.CreateCDataSection("—").OuterXml & "</percent_ratio>")
		Else
			sData.Append("<percent_ratio>" & Xdom.CreateCDataSection(percent_ratio.ToString("P")).OuterXml & "</percent_ratio>")
		End If
		sData.Append("<isklucheno_trebovaniy>" & count_exclude_claims & "</isklucheno_trebovaniy>")
		otvet = sData.ToString
		Return otvet
	End Function

End Class
