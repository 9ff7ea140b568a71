' Declares, inside the partial class DBCommon (whose other part keeps the connection that DB's
' g_Connection forwards to), the fixed number lists of the schema and the screens. Most lists give
' one number several names, in English, transliterated or Russian spelling, so those names compare
' equal and Enum.Parse accepts each of them, while Enum.ToString or Enum.GetName on a shared
' number may return any one of its names. Only the number is therefore worth comparing or keeping.
' A list with no member at 0 leaves a variable of its type that was never set holding a value that
' has no name.
Namespace GALRIRIX.GARTARO.Data

    ' The fixed lists of the schema, with every name the parts use for their members.
    Partial Public Class DBCommon

        ''' <summary>How SetDbValue/StringDBValue read a value; the names fall into text, date, guid, flag, integer and number kinds (DBCommon.vb).</summary>
        Public Enum DBTypeEnum
            ''' <summary>
            ''' An unset DBTypeEnum variable holds 0, which is Access and not None (44), so a field
            ''' left unset reads as Access.
            ''' </summary>
            [Access] = 0
            ''' <summary>
            ''' Each name here has its own number, 0 to 82 in list order, so unlike most lists in
            ''' this class a value converts back to exactly one name. A new kind needs an unused
            ''' number (83 or more), or it becomes an alias of an existing kind.
            ''' </summary>
            [AllowZeroString] = 1
            [Any] = 2
            [Assets] = 3
            [BOOLEAN] = 4
            [DB_STRING] = 5 ' the text code
            [Bool] = 6
            [BooleanType] = 7
            [C] = 8
            [CharN] = 9
            [Currency] = 10
            [CurrencyType] = 11
            [DBDate] = 12
            [DB_CURRENCY] = 13
            [DB_GUID] = 14
            [DB_LONG] = 15
            [Bit] = 16
            [DB_UNIQUEIDENTIFIER] = 17
            ''' <summary>
            ''' The square brackets let keywords such as Date, Decimal, Double, Integer, String and
            ''' Long serve as member names. Enum.ToString and Enum.Parse use the name without the
            ''' brackets.
            ''' </summary>
            [Date] = 18
            [DateTime] = 19
            [DateType] = 20
            [DateUniversal] = 21
            [DbBoolean] = 22
            [DbCurrency] = 23
            [DbGuid] = 24
            [DbInt] = 25
            [DbNumber] = 26
            [DbString] = 27
            [Decimal] = 28
            [DecimalType] = 29
            [Double] = 30
            [DoublePrecision] = 31
            [Guid] = 32
            [GuidType] = 33
            [ID] = 34
            [INTEGER] = 35
            [Int] = 36
            [IntegerType] = 37
            [IsDate] = 38
            [Key] = 39
            [ListLookupType] = 40
            [Memo] = 41
            [Money] = 42
            [Neg] = 43
            [None] = 44
            [NullType] = 45
            [Number] = 46
            [NumberType] = 47
            [Numeric] = 48
            [Nvarchar] = 49
            [RequiredString] = 50
            [STRING] = 51
            [ShortDate] = 52
            [SmallInt] = 53
            [Str] = 54
            [String4k] = 55
            [StringNoTrim] = 56
            [StringType] = 57
            [StringTypeShortDate] = 58
            [Text] = 59
            [VarChar] = 60
            [asItString] = 61
            [asMoney] = 62
            [asNumber] = 63
            [asString] = 64
            [ctDateTime] = 65
            [dbInteger] = 66
            [dbtCurrency] = 67
            [dbtDate] = 68
            [dbtGuid] = 69
            [dbtInt] = 70
            [dbtString] = 71
            ''' <summary>
            ''' VB names ignore case, so this member is also reached as DBTypeEnum.Long, and no
            ''' other member may differ from it only by case.
            ''' </summary>
            [long] = 72
            [ncfactorvalue] = 73
            [ntext] = 74
            [t_Date] = 75
            [t_Double] = 76
            [t_Integer] = 77
            [time_stamp] = 78
            [vbBoolean] = 79
            [vbDate] = 80
            [vbInteger] = 81
            [vbString] = 82
        End Enum

        ''' <summary>Procedure types; GetGuid gives the id in ProcedureList. 5 observation, 6 bankruptcy (КП), 7 external management, 8 absent debtor, 9 debt restructuring, 10 property realization, 11 simplified bankruptcy of a citizen (013, 007, 010); the names stand for these in several spellings.</summary>
        Public Enum ManagerProcedureType
            ''' <summary>
            ''' No member has 0, so a variable of this type that was never set matches no name and
            ''' ToString gives "0". Every name from here down to Extrajudicial carries one of the
            ''' core numbers 4 to 11.
            ''' </summary>
            [FinancialRecovery] = 4
            [Fsfu] = 6
            [RecoveryProcedure] = 9
            ''' <summary>
            ''' VB allows Cyrillic letters in names. Enum.Parse needs this exact spelling,
            ''' underscores included.
            ''' </summary>
            [Финансовое_оздоровление] = 4
            ''' <summary>
            ''' The eleven names in this run all stand for 5, so ManagerProcedureType.Observation =
            ''' ManagerProcedureType.Monitoring is True. A Select Case needs only one of them,
            ''' because a later Case naming another alias of 5 is never reached.
            ''' </summary>
            [AVActivityMonitoring] = 5
            [Monitoring] = 5
            [Nabl_upr] = 5
            [Nabludenie] = 5
            [Observation] = 5
            [ProcedureNablud] = 5
            [ReorganizationBankrupt] = 5
            [ВведениеНаблюдения] = 5
            [Наблюдение] = 5
            [Процедура_наблюдения] = 5
            [Preliminary] = 5
            ''' <summary>
            ''' Every name down to ПроцедураБанкротства is 6.
            ''' Enum.GetName(GetType(ManagerProcedureType), 6) returns one of the many names of 6,
            ''' and no code may rely on which one.
            ''' </summary>
            [Bankruptcy] = 6
            [CONCURSE] = 6
            [CaretakerActivityMonitoring] = 6
            [Concourse] = 6
            [KP_DoSPiRS] = 6
            [Konkurs] = 6
            [KonkursProizvodstvo] = 6
            [Konkurs_upr] = 6
            [Receivership] = 6
            [Remuneration] = 6
            [Конкурсное_производство] = 6
            [КонкурсноеПроизводство] = 6
            [Bankrotstvo] = 6
            [ПроцедураБанкротства] = 6
            [ExtControl] = 7
            [External] = 7
            [ExternalAdministration] = 7
            [ExternalManagement] = 5
            [ManageOfExternal] = 6
            [RealizationOfLegal] = 7
            [VU] = 7
            [VU_upr] = 7
            [VneshnyeUpravlyayushchie] = 7
            [external_manage] = 7
            [Внешнее_управление] = 7
            [ВнешнееУправление] = 7
            [КонтролируемоеВнешнееУправление] = 7
            [Administration] = 7
            ''' <summary>
            ''' Names for 8 follow. Further down, BankruptcyNotFound, Control, Deptor_Bankrot,
            ''' ShareBuilding and SimplifiedBankruptcy share 8 as well.
            ''' </summary>
            [Absconded] = 8
            [AbsenceControl] = 8
            [AbsentDebtor] = 8
            [Inexistent] = 8
            [InspectionOfRegistry] = 8
            [MissingDebtor] = 8
            [ОтсутствующийДолжник] = 8
            ''' <summary>
            ''' Names for 9 follow. More names of 9, such as Physical and _mr, appear among the
            ''' later names.
            ''' </summary>
            [CitizenDebtRestructuring] = 9
            [DebtRestructuring] = 9
            [RD] = 9
            [RestructurDebetor] = 9
            [RestructureIndebtedness] = 10
            [RestructuringOfDebt] = 9
            [RestructuringOfInd] = 9
            [physical_restructuring] = 9
            [ПроцедураРеструктуризации] = 9
            [Реструктуризация] = 9
            [РеструктуризацияДолга] = 9
            [РеструктуризацияДолгов] = 9
            ''' <summary>
            ''' Every name in this run, through Restructure, is 10.
            ''' </summary>
            [BankruptActivityMonitoring] = 10
            [BankruptcyOfCitizens] = 10
            [CitizenPropertyRealization] = 10
            [PropertyRealization] = 10
            [PropertySale] = 10
            [RI] = 10
            [RealizationProcedure] = 10
            [Банкротство_через_продажу_имущества_гражданина] = 10
            [Реализация_имущества_должника] = 10
            [РеализацияИмущества] = 10
            [РеализацияИмуществаДолжника] = 10
            [Protection] = 10
            [Restructure] = 10
            ''' <summary>
            ''' Extrajudicial is the only name given 11.
            ''' </summary>
            [Extrajudicial] = 11
            ''' <summary>
            ''' From here on, each name either reuses one of 4 to 10 or takes a number of 100 or
            ''' more. Those larger numbers rise down the list, so no two of them are shared.
            ''' </summary>
            [Adjournment] = 100
            [ApartmentBuilding] = 5
            [ApartmentBuildingSimplifiedBankruptcy] = 6
            [AppointProcedureBankrupt] = 104
            [AppointProcedureSubsidiary] = 105
            [AutomaticSimplifiedBankruptcy] = 6
            [BankrotBankPredzayavitel] = 107
            [BankruptcyExpertise] = 5
            [BankruptcyNotFound] = 8
            [BaseProcedure] = 6
            [BuildingSimplifiedBankruptcy] = 7
            [BuseCase] = 113
            [ClosedProcedureBankrupt] = 114
            [ClosedProcedureExemption] = 115
            [ClosedProcedureSubsidiary] = 116
            [Commercial] = 117
            [Completion] = 118
            [ConcourseComplete] = 6
            [ConductSurvey] = 9
            [ConsideringMeasuresFaculityIndivid] = 9
            [ConsultBankrupt] = 122
            [ConsultFin] = 123
            [ConsultАbsent] = 124
            [Consumer_Bankruptcy] = 10
            [Control] = 8
            [Creditor_Bankrot] = 127
            [DAndGBankruptcy] = 10
            [DeptorDep] = 129
            [DeptorMonitoring] = 130
            [Deptor_Bankrot] = 8
            [Dischargae] = 132
            [E_ARBITR_MP] = 133
            [E_COMPETITIVE_MP] = 134
            [E_DEBT_ANALYSIS_INV_MP] = 135
            [E_PERSONAL_STATUS_PROPERTY] = 136
            [E_SIMPLIFIED_MP] = 137
            [ElectronicFinalMeeting] = 138
            [ElectronicMeeting] = 139
            [Fin] = 140
            [FinalMeeting] = 141
            [FinalReparations] = 10
            [FinalResultNotityIndivid] = 10
            [FoundedProcedureBR] = 144
            [FoundedProcedureSNO] = 145
            [Full] = 7
            [Garages] = 7
            [GaragesSimplifiedBankruptcy] = 5
            [Gipoteka] = 149
            [InitProtection] = 150
            [Ip] = 151
            [KDCA] = 152
            [KDCA_AU] = 153
            [KDL] = 154
            [KDLP] = 155
            [KDSA] = 156
            [KM] = 6
            [Kreditor] = 158
            [Meeting] = 159
            [Neplatezhespos] = 160
            [NoReestrTrebovania] = 161
            [OFFER] = 162
            [ObsDefSeal] = 163
            [Obyknovennoe] = 164
            [OpenProcedureBankrupt] = 165
            [OpenProcedureExemption] = 166
            [OpenProcedureSubsidiary] = 167
            [PREP_UPRAV] = 168
            [Personal] = 10
            [Physical] = 9
            [PorjectGroup] = 171
            [PravoOsp_suda] = 172
            [ProcedureFinAct] = 4
            [ProcedureOfTheSelection] = 10
            [ProcedureStop] = 7
            [ProcedureWindup] = 6
            [ProceedingsOnMortgage] = 178
            [ProceedingsofImplementation] = 179
            [ProceedingsonNominationmanager] = 180
            [ProjectGroupXML] = 181
            [PublicPropertySale] = 183
            [RD_DSPIFK] = 10
            [ReallyCrediting] = 185
            [Removal] = 7
            [ReturnDeptorProty] = 187
            [ReturnStolen] = 188
            [SAFizface] = 10
            [SAFizul] = 9
            [ShareBuilding] = 8
            [SimpleAdministration] = 7
            [SimplifiedBankruptcy] = 8
            [SoprovRazbirat] = 194
            [Stages] = 195
            [Subsequent] = 5
            [SubsequentStopping] = 7
            [Temp] = 198
            [ZDSA] = 199
            [Zayavitel] = 200
            [_e] = 10
            [_mr] = 9
            [assembly_pre_registration] = 203
            [assembly_registration] = 204
            [bankruptcy_determination] = 5
            [bankruptcy_first_meeting] = 206
            [creditors_committee] = 207
            [extraordinary_meeting] = 208
            [procedure_finishing] = 209
            [procedure_prolongation] = 210
            [report_of_finishing] = 211
            [report_of_progress] = 212
            [БАНКРОТСТВО_ФИЗ_ЛИЦА] = 10
            [БАНКРОТСТВО_ЮР_ЛИЦА] = 6
            [ВнешнееУправление_Санация] = 215
            [Граждане] = 216
            [ЗакрытиеРеестраТребованийКредиторов] = 7
            [ИнвентаризацияИОценкаИмущества] = 5
            [НХП_НачисленаЖалоба] = 9
            [НХП_Реструктуризация] = 10
            [ОбязательстваПередОАО] = 221
            [ПРИВЛЕЧЕНИЕ_ЗАМКР_УПРАВЛЯЮЩЕГО_КО] = 222
            [ПодитогВознаграждения] = 6
            [ПрочаяПроцедура] = 225
            [РеализацияИноеИмущество] = 226
            [СonsultObserv] = 227
            [УбыткиСверхКапитала] = 228
            [УдалениеИмуществаДолжника] = 229
        End Enum

        ''' <summary>Kinds of request letters, the numbers of MailOut.type_request (010 LetterCatalog).</summary>
        Public Enum RequestTypeEnum
            ''' <summary>
            ''' None and Other both hold 0, the default of an unset variable, so they are the same
            ''' value and a test for either one catches both.
            ''' </summary>
            [None] = 0
            [Other] = 0
            ''' <summary>
            ''' Below 100, each number that is used carries one to four names. Numbers such as 2, 4
            ''' and 5 have no name, so a stored value of 2 casts to an unnamed member and
            ''' Enum.IsDefined returns False for it.
            ''' </summary>
            [Request_In_FNS] = 1
            [TaxesRequest] = 1
            [Bank] = 3
            [BankRequest] = 3
            [Bankovskaya] = 3
            [Request_for_Bank] = 3
            [PFU] = 6
            [RequestToHead] = 11
            [ZaprosRukovoditel] = 11
            [Notification] = 12
            [RequestToDebitor] = 13
            [ZaprosFinAssistant] = 13
            [ZaprosOIsklPravah] = 17
            [request_for_unemployment] = 19
            [EmployerRequest] = 21
            [Request_In_BKI] = 24
            [Request_In_RSA] = 25
            [get_service_security_or_accounting_records_trasfer_right_to_securities] = 29
            [get_service_keeping_shareholder_register_for_Emitent_shares_of_a_Debtor] = 30
            [Court] = 32
            [Objections_on_Request] = 34
            ''' <summary>
            ''' From Appeal to Unknown, each name has its own number, rising by one from 100 to 131,
            ''' and none is shared with the numbers above.
            ''' </summary>
            [Appeal] = 100
            [ClaimPay] = 101
            [ClaimReceipt] = 102
            [ConcertOffer] = 103
            [Confirm_availability_of_funds] = 104
            [CreditorClaim] = 105
            [DataTM] = 106
            [Exclusion] = 107
            [ExtractStocks] = 108
            [FGIS_Request] = 109
            [Inquiry] = 110
            [Inventory] = 111
            [InvestorRequest] = 112
            [Meeting] = 113
            [Memo] = 114
            [Petition_Acknowledgement] = 115
            [References] = 116
            [Refuse] = 117
            [RefuseStop] = 118
            [RequestToProf] = 119
            [Request_Benefit] = 120
            [Request_For_Registration_Permission] = 121
            [Request_LeaseAgrement] = 122
            [Request_Loan] = 123
            [Request_Ukm] = 124
            [Request_for_account] = 125
            [Request_for_lease] = 126
            [Sended] = 127
            [StateFunds] = 128
            [StockExchangeRequest] = 129
            [Treasure] = 130
            [Unknown] = 131
        End Enum

        ''' <summary>Contact types; GetGuid gives ContactType.type_id (1: a natural person, 013).</summary>
        Public Enum ContactType
            ''' <summary>
            ''' None is 0 and the default. Types 1 to 5 each gather the English, transliterated and
            ''' Russian names that share their number, so Person = ФизЛицо is True.
            ''' </summary>
            [None] = 0
            [Fiz] = 1
            [Person] = 1
            [Phisik] = 1
            [Physic] = 1
            [Physical] = 1
            [ФизЛицо] = 1
            [Физическое_лицо] = 1
            [Legal] = 2
            [Organization] = 2
            [Urik] = 2
            [ЮрЛицо] = 2
            [Юридическое_лицо] = 2
            [ЮридическоеЛицо] = 2
            [Bank] = 3
            [Банк___финансово_кредитное_учреждение] = 3
            [Court] = 4
            [Суд] = 4
            [SRO] = 5
            [Саморегулируемая_организация] = 5
            ''' <summary>
            ''' From BANKRUPT on, the numbers 10 to 29 go to one name each, and 6 to 9 are left
            ''' without a name.
            ''' </summary>
            [BANKRUPT] = 10
            [BUYER] = 11
            [Belief] = 12
            [CLIENT] = 13
            [CREDITOR] = 14
            [CreditorBank] = 15
            [CreditorRegistryHolder] = 16
            [DebitorBank] = 17
            [DebitorCompany] = 18
            [Heading] = 19
            [JudicialCommissionerOrganization] = 20
            [Kreditor] = 21
            [Recipient] = 22
            [ResponsibleSynergy] = 23
            [Rosreestr] = 24
            [SEARCH] = 25
            [Иное] = 26
            [Налоговая_инспекция] = 27
            [Печатное_издание] = 28
            [Финансовый_управляющий] = 29
        End Enum

        ''' <summary>System groups of the estate; GetGuid gives ItemGroup.group_id (1: other property, 010).</summary>
        Public Enum SystemItemGroups
            ''' <summary>
            ''' The list starts at 1, so an unset variable holds 0, which has no name here. The
            ''' numbers 1 to 65 then follow list order with one name each, except for 62.
            ''' </summary>
            [First] = 1
            [Accounts] = 2
            [AddedClaimsCreditor] = 3
            [Additions] = 4
            [Agreement] = 5
            [AgreementItemGroups] = 6
            [ArchitectureProjects] = 7
            [BUILDINGS] = 8
            [BuildingStructure] = 9
            [Building_Complex] = 10
            [BuildingsPermits] = 11
            [CONSTRUCT] = 12
            [Cash] = 13
            [CommonOwnershipAssetsOwning] = 14
            [ConstructionModels] = 15
            [Excluded] = 16
            [Fixed] = 17
            [GroupVehicle] = 18
            [House] = 19
            [ImmovableType] = 20
            [InMobileFunds] = 21
            [IncomplProduction] = 22
            [Inventory] = 23
            [ItemCash] = 24
            [ItemNDS] = 25
            [ItemObject] = 26
            [Juveniles] = 27
            [LANDS] = 28
            [MoveMaterialsProduction] = 29
            [NoDebets] = 30
            [OtherMeetingTypeDecisions] = 31
            [Pets] = 32
            [Plot] = 33
            [Projects] = 34
            [QuickReceipt] = 35
            [Realestate] = 36
            [RealestateGroup] = 37
            [RentedAssets] = 38
            [SEPARATE] = 39
            [SecondBank] = 40
            [SecondQuery] = 41
            [Secured] = 42
            [Security] = 43
            [SelectedGroupExist] = 44
            [Shares] = 45
            [SroAccreditation] = 46
            [TransportType] = 47
            [VAT] = 48
            [Vehicle] = 49
            [aircraftVehicle] = 50
            [computers] = 51
            [daValuta] = 52
            [efir_notification] = 53
            [furnitures] = 54
            [machineTool] = 55
            [matAssets] = 56
            [money] = 57
            [nds] = 58
            [shipVehicle] = 59
            [tmcConstruction] = 60
            [vn] = 61
            ''' <summary>
            ''' ДебиторскаяЗадолженность and DeptorDebt share 62, and converting 62 to text may give
            ''' either. The next name continues at 63.
            ''' </summary>
            [ДебиторскаяЗадолженность] = 62
            [DeptorDebt] = 62
            [СергейМаксимыч] = 63
            [СорокИDSerialNumber] = 64
            [СпецОформления] = 65
        End Enum

        ''' <summary>System groups of a citizen's property; GetGuid gives ItemGroup.group_id (013).</summary>
        Public Enum SystemPersonalItemGroups
            ''' <summary>
            ''' The numbers skip 24, 27 and 29 to 31, so a group id between 22 and 33 is a member
            ''' only where Enum.IsDefined says so. The same numbers name other groups in
            ''' SystemItemGroups, so casting by number turns GroupRealEstate (22) into
            ''' IncomplProduction.
            ''' </summary>
            [GroupRealEstate] = 22
            [GroupConstruction] = 23
            [OtherRealty] = 25
            [GroupVehicle] = 26
            [GroupBuilding] = 28
            [GroupParticipationInLegalEntities] = 32
            [GroupShare] = 33
        End Enum

        ''' <summary>
        ''' Numbered 0 to 10 with one name each; AccountTypeNone (0) is the default of an unset
        ''' variable. Unlike the aliases elsewhere, Deposit (3) and DepositAccount (4), or Main (6)
        ''' and MainAccount (7), are distinct values, so a test for one does not match the other.
        ''' </summary>
        Public Enum AccountTypeEnum
            [AccountTypeNone] = 0
            [All] = 1
            [Base] = 2
            [Deposit] = 3
            [DepositAccount] = 4
            [Earnest] = 5
            [Main] = 6
            [MainAccount] = 7
            [OwnAccount] = 8
            [Pledge] = 9
            [SpecialAccount] = 10
        End Enum

        ''' <summary>
        ''' The kinds of an accounting operation as AccountTransaction.transaction_type stores them
        ''' (AccountDS.transaction_type_enum): 1 an income, 2 an outcome, 3 a transfer (two rows),
        ''' 5 an account's start balance; the screens' names stand for these. The last names are
        ''' the screens' own marks, never stored.
        ''' </summary>
        Public Enum AccountingTypeEnum
            ''' <summary>
            ''' No member has 0, so an unset value matches no kind. Income, IncomeAccount, Revenue
            ''' and Majority are all 1 and compare equal.
            ''' </summary>
            [Income] = 1
            [IncomeAccount] = 1
            [Revenue] = 1
            [Majority] = 1
            [Expense] = 2
            [ExpensesAccount] = 2
            [Outcome] = 2
            [Outgo] = 2
            [Cost] = 2
            [Minority] = 2
            [Mailing] = 2
            [Transfer] = 3
            [TransferAccount] = 3
            [Move] = 3
            [BothMinority] = 3
            ''' <summary>
            ''' No name takes 4 or 6 to 9, so after the start balance at 5 the numbers jump to 10.
            ''' </summary>
            [AccountProperty] = 5
            [transfer_in] = 5
            [AccountingAccount] = 10
            [Cancellation] = 11
            [Reservation] = 12
            [deposit] = 13
            [deptor_account] = 14
        End Enum

        ''' <summary>
        ''' The only member sits at 0, so every variable of this type holds РАБ until it is set
        ''' otherwise.
        ''' </summary>
        Public Enum AnalyticTypeEnum
            [РАБ] = 0
        End Enum

        ''' <summary>
        ''' Kreditor and creditors are separate values, 0 and 3. The list counts 0 to 3 in its own
        ''' order, and an unset value is Kreditor.
        ''' </summary>
        Public Enum AnalyticsSearchCategories
            [Kreditor] = 0
            [bankrupts] = 1
            [buyers] = 2
            [creditors] = 3
        End Enum

        ''' <summary>
        ''' Numbered 0 to 9 in list order. Все (9) is an ordinary value, not a combination of the
        ''' others: the type has no Flags attribute and its numbers are not bit values.
        ''' </summary>
        Public Enum AssetsTag
            [FinishedCapitallInProgress] = 0
            [GoodsRecSales] = 1
            [Normal] = 2
            [OtherCurentAssets] = 3
            [Property] = 4
            [Property_immovable] = 5
            [property_houses] = 6
            [property_other] = 7
            [property_social] = 8
            [Все] = 9
        End Enum

        ''' <summary>
        ''' AssetsType.Null is an ordinary value, 3, not Nothing. An unset variable holds 0, which
        ''' is CommonOwnershipAssets.
        ''' </summary>
        Public Enum AssetsType
            [CommonOwnershipAssets] = 0
            [Cur] = 1
            [InOper] = 2
            [Null] = 3
            [OwnAssets] = 4
            [Standart] = 5
            [Имущество] = 6
        End Enum

        ''' <summary>
        ''' Numbered 0 to 16 in list order with one name each. BulletinTypes.Default is 7, while an
        ''' unset variable holds 0, which is Administrator.
        ''' </summary>
        Public Enum BulletinTypes
            [Administrator] = 0
            [Application] = 1
            [Bulletin] = 2
            [Bulletin_by_number_of_creditors_commitee] = 3
            [Bulletin_with_solution_options] = 4
            [Committee] = 5
            [Custom_Bulletin] = 6
            [Default] = 7
            [New] = 8
            [Represent] = 9
            [Simple_Bulletin] = 10
            [Simple_Bulletin_2] = 11
            [Vote_for_DebtorLoss] = 12
            [Vote_for_Realization] = 13
            [Vote_for_Request] = 14
            [Vote_for_Request_points] = 15
            [СописокПлюсДополнительныйВопрос] = 16
        End Enum

        ''' <summary>
        ''' The single member sits at 0, so a variable of this type always starts as FirstPart.
        ''' </summary>
        Public Enum ClaimPartEnum
            [FirstPart] = 0
        End Enum

        ''' <summary>
        ''' The single member sits at 0, so an unset status reads as Confirmed.
        ''' </summary>
        Public Enum ClaimStatusEnum
            [Confirmed] = 0
        End Enum

        ''' <summary>
        ''' An unset deadline type is ByDateStr (0); FixDate has to be set explicitly.
        ''' </summary>
        Public Enum DeadlineType
            [ByDateStr] = 0
            [FixDate] = 1
        End Enum

        ''' <summary>
        ''' The member named Default is 0, which is also the default value of the type.
        ''' </summary>
        Public Enum DeptorAccountType
            [Default] = 0
            [ES] = 1
            [OLS] = 2
        End Enum

        ''' <summary>
        ''' Portrait is 0 and so the value of an unset variable.
        ''' </summary>
        Public Enum DocumentType
            [Portrait] = 0
            [Registry] = 1
        End Enum

        ''' <summary>
        ''' Numbered 0 to 4 in list order; an unset value reads as MeetingMembers.
        ''' </summary>
        Public Enum MailOutType
            [MeetingMembers] = 0
            [ReportMeetingCC] = 1
            [ReportOnTheWork] = 2
            [ReportOnTheWorkKDL] = 3
            [RequestOfCreditors] = 4
        End Enum

        ''' <summary>
        ''' Twenty names, 0 to 19, one number each. Outgoing (8), OutgoingMail (9) and Исходящая
        ''' (19) are therefore three distinct values and do not compare equal.
        ''' </summary>
        Public Enum MailTypeEnum
            [Agreement] = 0
            [Bill] = 1
            [Contract] = 2
            [IncomingMail] = 3
            [MailIn] = 4
            [MailOut] = 5
            [Other] = 6
            [Outcome] = 7
            [Outgoing] = 8
            [OutgoingMail] = 9
            [Protocol] = 10
            [Recieved] = 11
            [Sent] = 12
            [arb_claim] = 13
            [credit_claim] = 14
            [mailDocWorkerNotification] = 15
            [meeting_protocol] = 16
            [Входящая] = 17
            [Запросы] = 18
            [Исходящая] = 19
        End Enum

        ''' <summary>
        ''' Numbered 0 to 8 in list order, one name each; an unset value is Analytic.
        ''' </summary>
        Public Enum MessageObjectType
            [Analytic] = 0
            [AnalyticsStatus] = 1
            [AssemblyGraph] = 2
            [AssemblyMessage] = 3
            [Deptor] = 4
            [EfirMessage] = 5
            [FileDBAdminMaintenance] = 6
            [News] = 7
            [Task] = 8
        End Enum

        ''' <summary>
        ''' Numbered 0 to 14, one name each, so converting a number back gives a single name.
        ''' </summary>
        Public Enum NotifyAssemblyTemplate
            [AbsentF] = 0
            [AbsentUrik] = 1
            [DSD] = 2
            [OBD] = 3
            [OBS] = 4
            [SOD] = 5
            [SR] = 6
            [TD] = 7
            [TSD] = 8
            [assembly] = 9
            [creditors_committee] = 10
            [extraordinary_meeting] = 11
            [finishing] = 12
            [first_meeting] = 13
            [report_of_progress] = 14
        End Enum

        ''' <summary>
        ''' Fizik is 0 and Uric is 1; an unset value is Fizik.
        ''' </summary>
        Public Enum NotifyCommetteeAssemblyTemplate
            [Fizik] = 0
            [Uric] = 1
        End Enum

        ''' <summary>
        ''' Holds the same six names at the same numbers as NotifyWorkerAssemblyTemplate, but as a
        ''' different type. Converting between the two goes by number, so each name lands on its
        ''' namesake: PKD (2) becomes PKD (2).
        ''' </summary>
        Public Enum NotifyWorkerAssemblyAbsenteeTemplate
            [NRT] = 0
            [PDUpr] = 1
            [PKD] = 2
            [SDR] = 3
            [VOS] = 4
            [VUS] = 5
        End Enum

        Public Enum NotifyWorkerAssemblyTemplate
            [NRT] = 0
            [PDUpr] = 1
            [PKD] = 2
            [SDR] = 3
            [VOS] = 4
            [VUS] = 5
        End Enum

        ''' <summary>
        ''' NoNum, Open and нет all stand for 0, the default. The levels rise from 0 to 3, so &lt;
        ''' and &gt; order them: высокий (3) &gt; средний (1) is True.
        ''' </summary>
        Public Enum SecurityLevels
            [NoNum] = 0
            [Open] = 0
            [нет] = 0
            [средний] = 1
            [повышенный] = 2
            [высокий] = 3
        End Enum

        ''' <summary>
        ''' Numbered 0 to 7 in list order, one name each; an unset value is RequestBank (0).
        ''' </summary>
        Public Enum TplDocumentID
            [RequestBank] = 0
            [RequestProperty] = 1
            [RequestPropertyExt] = 2
            [RequestTransport] = 3
            [АДРАССЫЛКА_Перерыв_Список_почтовые_извещения_опубликовать_РАЗГЛ] = 4
            [АДРАССЫЛКА_Список_почтовые_извещения_результатах_собрания] = 5
            [АдвокатРассылка_ПерерывПубликация] = 6
            [АдвокатРассылка_утвержденные_иски] = 7
        End Enum

    End Class

End Namespace
