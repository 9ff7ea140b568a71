' Turns one parsed register line (an ArrayList of cell values) into named string fields for a
' creditor. The constructor keeps the table and the row; FillFromRow then reads each mapped column
' through table.HandsIndex, which CompareHand fills, and routes the cleaned cell by the keyword in
' the matching Hand descriptor. Date columns are normalised by Parser.GetData, and every other
' column stays as trimmed text. BuildCreditorSummary and MapCreditorToContact then read the filled
' fields.
Namespace AccountTransactionCommit

    Friend Class CreditorRowMapper

#Region "Public Variable"

        ''' <summary>
        ''' Every field starts as String.Empty, so a column absent from the table leaves an empty
        ''' string rather than Nothing. The String.Empty checks in MapCreditorToContact rely on
        ''' this.
        ''' </summary>
        Public Note As String = String.Empty
        Public ClauseNumber As String = String.Empty
        Public CreditorName As String = String.Empty
        ' Паспортные данные
        Public PassportData As String = String.Empty
        ' Почтовый адресб контакты  
        Public PostalAddress As String = String.Empty
        ' Место нахождения
        Public RegistrationPlace As String = String.Empty
        ' Банк. реквизиты
        Public BankRequisites As String = String.Empty
        ' Руковводитель
        Public DirectorName As String = String.Empty
        Public RegistryNumber As String = String.Empty
        Public ClaimRegistryNumber As String = String.Empty
        Public ClaimDate As String = String.Empty
        Public RegistryEntryDate As String = String.Empty
        Public ObligationType As String = String.Empty
        Public ClaimAmount As String = String.Empty
        Public CourtRulingRequisites As String = String.Empty
        Public BasisDocument As String = String.Empty
        Public Section3Reference As String = String.Empty
        Public RepaymentDate As String = String.Empty
        Public ExclusionDate As String = String.Empty
        Public ExclusionGrounds As String = String.Empty
        Public PledgeRequisites As String = String.Empty
        Public Section1Reference As String = String.Empty
        Public Section2Reference As String = String.Empty
        Public ChangeNote As String = String.Empty
        Public InterestRate As String = String.Empty
        Public InterestPeriod As String = String.Empty
        Public InterestClaimNumber As String = String.Empty
        Public InterestClaimAmount As String = String.Empty
#End Region


#Region "Private Variables "

        ''' <summary>
        ''' The table supplies the column map (HandsIndex) and the descriptors (Hand). The row holds
        ''' the cell values of one register line, indexed by column.
        ''' </summary>
        Private table As GALRIRIX.GARTARO.Interop.ImportCreditorTable
        Private row As ArrayList

#End Region


        Public Sub New(ByVal table As GALRIRIX.GARTARO.Interop.ImportCreditorTable, ByVal row As ArrayList)
            Me.table = table
            Me.row = row
        End Sub

        ''' <summary>
        ''' Must run after CompareHand has mapped the table, since HandsIndex(i) gives the column
        ''' for descriptor Hand(i); with an empty HandsIndex nothing is filled. A keyword with no
        ''' matching Case leaves its cell unused, and if two descriptors share a keyword the later
        ''' column wins.
        ''' </summary>
        Public Sub FillFromRow()
            For i As Integer = 0 To table.HandsIndex.Count - 1
                ' Negative column positions are passed over.
                If table.HandsIndex(i) >= 0 Then
                    ' Trims spaces, then any leading or trailing '-', ',' and ';' characters: " 12
                    ' 500,00; " becomes "12 500,00", and a lone "-" becomes empty.
                    Dim value As String = CStr(row(CInt(table.HandsIndex(i))).Trim().Trim("-,;".ToCharArray))
                    ' Element 1 of a descriptor is the field keyword; element 0 is the header text
                    ' that CompareHand matched.
                    Dim keyWord As String = table.Hand(i)(1)
                    Select Case keyWord
                        Case "Имя кредитора" : CreditorName = value
                        Case "Паспортные данные" : PassportData = value
                        Case "Адрес кредитора для почтовых уведомлений" : PostalAddress = value
                        Case "Местонахождение юрид. лица" : RegistrationPlace = value
                        Case "Банковские реквизиты" : BankRequisites = value
                        Case "Руководитель" : DirectorName = value

                        Case "№ кредитора по реестру"
                            RegistryNumber = value
                        Case "Номер пункта"
                            ClauseNumber = value
                        Case "№ требования по реестру"
                            ClaimRegistryNumber = value
                        Case "Дата возникновения требования"
                            ' Date columns pass through Parser.GetData before being kept as text.
                            ClaimDate = GALRIRIX.GARTARO.Common.Parser.GetData(value)
                        Case "Дата внесения записи в реестр"
                            RegistryEntryDate = GALRIRIX.GARTARO.Common.Parser.GetData(value)
                        Case "Вид обязательства"
                            ObligationType = value
                        Case "Размер требования в рублях"
                            ClaimAmount = value
                        Case "Реквизиты документа, являющегося основанием возникновения требования"
                            BasisDocument = value
                        Case "Реквизиты определения арбитражного суда о включении требования в реестр"
                            CourtRulingRequisites = value
                        Case "Ссылка на часть 1 раздела 3 реестра"
                            Section3Reference = value
                        Case "Дата погашения"
                            RepaymentDate = GALRIRIX.GARTARO.Common.Parser.GetData(value)
                        Case "Дата исключения из реестра"
                            ExclusionDate = GALRIRIX.GARTARO.Common.Parser.GetData(value)
                        Case "Основания исключения из реестра"
                            ExclusionGrounds = value
                        Case "Отметка о внесении изменений"
                            ChangeNote = value
                        Case "Реквизиты договора залога"
                            PledgeRequisites = value
                        Case "Ссылка на раздел 1 реестра"
                            Section1Reference = value
                        Case "Ссылка на раздел 2 реестра"
                            Section2Reference = value
                        Case "Ставка начисляемого процента"
                            InterestRate = value
                        Case "Период начисления процентов"
                            InterestPeriod = value
                        Case "Номер требования по процентам по реестру"
                            InterestClaimNumber = value
                        Case "Размер требования по процентам"
                            InterestClaimAmount = value
                    End Select
                End If
            Next
        End Sub
    End Class



End Namespace
