/*
 * Builds fixed sample ManagerProcedure objects with contracts, a debtor organization and its
 * economic state, for use as reference data. The constructor fills two decimal tables and creates
 * the shared persons and organizations, and GenBase assembles a procedure from them. GenAuction
 * and GenExt each start from a fresh GenBase result and add auction items or court and insurance
 * details. GenRandomized starts from GenExt and swaps in a new debtor whose base index table is
 * scaled and jittered. All generators reuse the same Person and Organization instances across
 * calls, so changes to those objects in one returned procedure show up in later ones.
 */
using System;
using System.Collections;
using log4net;

namespace GALRIRIX.SROExpert.Client
{
	/// <summary>
	/// One instance holds the shared sample objects. Each Gen call returns a new ManagerProcedure
	/// but overwrites the proc and incarcon fields.
	/// </summary>
	public class EtalonDataGenerator
	{
        
        /// <summary>
        /// Last procedure built by GenBase. It is replaced on every call, so it only refers to the
        /// most recent result.
        /// </summary>
        private ManagerProcedure proc;
        private static ILog log = LogManager.GetLogger("Generator");

        /// <summary>
        /// Sample parties created once in ThisPersons and reused by reference in every generated
        /// procedure.
        /// </summary>
        private Person maxPerson;
        private Organization SRO;
        private Organization eliteProfil;
        private Person inko;
        private Organization spold;
        /// <summary>
        /// Debtor organization. It stays null until GenBase reaches CreateOrganization, and
        /// CreateBasicEconomicState reads its director, so it must be set before that call.
        /// </summary>
        private Organization incarcon;
        private Person tomasPerson;
        private Person zamDirPerson;
        private Person gmPure;
        private Organization gm;
        private Organization taltimp;
        private Organization reno;

        /// <summary>
        /// Debt index rows, two columns each, passed to EconomicState.AddDebtIndexes by GenBase and
        /// GenRandomized.
        /// </summary>
        internal decimal[,] idxHistory;
        /// <summary>
        /// Base index rows, two columns each. GenBase adds them unchanged, while Randomize uses
        /// them as the template for scaled copies, so this table's shape (7 by 2) also sets the
        /// shape of the random table.
        /// </summary>
        internal decimal[,] indexHistory;

        public EtalonDataGenerator()
        {
            idxHistory = new decimal[,] 
                        { 
                                { 0.00M, 0.00M },
                                { 57999.99M, 0.00M },
                                { 218789.25M, 43555.00M }
                        };

            indexHistory = new decimal[,]
                        {
                                { 1500000.00M, 500000.00M },
                                { 1006700.00M, 103665.19M },
                                { 789000.00M, 0.00M },
                                { 120000.00M, 0.00M },
                                { 0.00M, 10000.00M },
                                { 430345.89M, 50077.00M },
                                { 87345.37M, 570.11M }
                        };
            // Runs after the tables are filled, so every Gen method can rely on both the tables
            // and the parties.
            ThisPersons();
        }

        /// <summary>
        /// Creates the fixed parties once per generator. The debtor is not created here but in
        /// GenBase.
        /// </summary>
        private void ThisPersons()
        {
            tomasPerson     = new Person("Петр", "Николаевич", "Иванов", "1234567894");
            zamDirPerson    = new Person("Инна", "Георгиевна", "Васильева", string.Empty);
            gmPure          = new Person("Василий", "Николаевич", "Белов", string.Empty);

            gm          = new Organization("Закрытое Акционерное Общество 'Металлокомплект'", "ЗАО Металлокомплект", string.Empty);
            taltimp     = new Organization("ООО Экспериментально-производственное объединение 'Комфорт'", "ООО Комфорт", "1834100935");
            reno        = new Organization("ЗАО Страховая компания 'Содействие'", "ЗАО Содействие", "1818002514");

            maxPerson       = new Person("Сергей", "Павлович", "Орлов", "890200922932");
            SRO             = new Organization("Межрайонная инспекция Федеральной налоговой службы №8 по Удмуртской республике", "МРИ ФНС №8 по УР", "891100203502");
            // Built with the parameterless constructor. GenExt later replaces this court with a
            // named one.
            eliteProfil     = new Organization();
            
            spold       = new Organization("Закрытое акционерное общество 'Оценка-сервис'", "ЗАО 'Оценка-сервис'", "0000000000");
            spold.kpp = @"""бла-бла""";

            inko = new Person("Ольга", "Викторовна", "Соколова", "0000000000");
        }

		/// <summary>
		/// Assembles the base procedure in this order: parties, planned deals, registered deals,
		/// debtor registration data, then economic state. A new debtor is created on every call, so
		/// an earlier procedure keeps its own debtor.
		/// </summary>
		public ManagerProcedure GenBase()
		{
            log.Info("Init etalon procedure generation ...");
            proc = new ManagerProcedure();

            proc.type = ReportMetainfo.ProcedureType.Konkurs;
            proc.finishDate = new DateTime(2006, 6, 13);

            proc.manager = maxPerson;
            proc.applicant = SRO;
            proc.court = eliteProfil;

            // Planned contracts come from AccreditedContract's short constructor, so they have no
            // number and a NULLDATE date. Each one goes through PlanDeal.
            ArrayList planAcct = new ArrayList();
            planAcct.Add(
                new AccreditedContract(spold, "Оценка имущества", 50000.00M, 5000.00M)
                );
            planAcct.Add(
                new AccreditedContract(inko, "Организация торгов", 23000.00M, 1789.25M)
                );

            foreach(AccreditedContract c in planAcct)
            {
                proc.PlanDeal(c);
            }

            // Registered contracts carry kind, number and date, and go through RegisterDeal rather
            // than PlanDeal.
            AccreditedContract registeredContract1 = 
                new AccreditedContract(spold, "Оценка имущества", 75000.00M, 5000.00M);

            registeredContract1.kind = "Договор на оказание услуг";
            registeredContract1.number = "197/02-2007";
            registeredContract1.date = new DateTime(2007,6,18);

            AccreditedContract registeredContract2 = 
                new AccreditedContract(inko, "Формирование конкурсной массы", 20000.00M, 1589.25M);

            registeredContract2.kind = "Договор на оказание услуг";
            registeredContract2.number = "5/01";
            registeredContract2.date = new DateTime(2006,3,5);
            registeredContract2.starting = registeredContract2.date;
            // Strict expiration one month after the start, so 2006-03-05 becomes 2006-04-05.
            registeredContract2.expiration = new FuzzyEvent(registeredContract2.starting.AddMonths(1));
            registeredContract2.foundigSource = "Конкурсная масса";


            AccreditedContract orgServ = 
                new AccreditedContract(inko, "Бухгалтерские услуги", 6000.00M, 500.00M);
            // Monthly contract that ends with a text description instead of a date, so
            // FmtRequisities prints that text.
            orgServ.regularity = Contract.RegularityEnum.MONTHLY;
            orgServ.kind = "Трудовой договор";
            orgServ.number = "6";
            orgServ.date = new DateTime(2006,11,15);

            orgServ.starting = new DateTime(2006,12,1);
            orgServ.expiration = new FuzzyEvent("по дату окончания процедуры");
            orgServ.foundigSource = "Доход от погашения дебиторской задолженности";

            proc.RegisterDeal(registeredContract1);
            proc.RegisterDeal(registeredContract2);
            proc.RegisterDeal(orgServ);

            // The debtor must exist before CreateBasicEconomicState runs, because that method
            // reads incarcon.director.person for one asset change.
            incarcon = CreateOrganization("Стройремонтсервис");
            proc.deptor = incarcon;

            EconomicRegInfo egrul = new EconomicRegInfo();
            egrul.ogrn = "1234567890127";
            egrul.ogrnDate = new DateTime(1998,7,8);
            egrul.ogrnRegistrator = SRO;
            egrul.okved = "45.1; 45.3; 45.4";
            egrul.activity = "Строительство и ремонт зданий (квартир) непроизводственного назначения";
            egrul.capitalStatePart = 30.0M;
            
            incarcon.regInfo = egrul;


            EconomicState egs = CreateBasicEconomicState();
            // Dates derive from finishDate 2006-06-13. debtsDate is 2005-06-13 plus 55 days, which
            // is 2005-08-07. mainIndexesDates[0] is 2004-06-13 and mainIndexesDates[1] is
            // 2005-08-09.
            egs.debtsDate = proc.finishDate.AddYears(-1).AddDays(55);

            egs.mainIndexesDates[0] = proc.finishDate.AddYears(-2); 
            egs.mainIndexesDates[1] = proc.finishDate.AddYears(-1).AddDays(57);

            // Clear comes before both Add calls. GenRandomized repeats this sequence on the same
            // EconomicState object.
            egs.Clear();
            egs.AddDebtIndexes(idxHistory);
            egs.AddBaseIndexes(indexHistory);
            incarcon.stateInfo = egs;    
		    
            return proc;
		}

		/// <summary>
		/// Extends a fresh GenBase procedure with two Massa items and an auction holding two
		/// documents.
		/// </summary>
		public ManagerProcedure GenAuction()
		{
			// The three longs go to the first item's ObjLink, and the Guid goes to the second
			// item's ObjLink.
			long gg1 = 1;
			long gg2 = 2;
			long gg3 = 3;
			Guid itemGuid = new Guid(@"F9168C5E-CEB2-4faa-B6BF-329BF39FA1E4");


			ManagerProcedure pres = GenBase();
			Organization orgX = new Organization(
				"Организация", "Орг1", "0000000000");
			DebtorDebt debk = new DebtorDebt("Дебиторская задолженость",
				100m, 100m, orgX, 
				DateTime.Parse("1.1.2007"));
			debk.number = "1";
			debk.quantity = 5;
			debk.link = new ObjLink(gg1, gg2, gg3);

			FixedAssets fa = new FixedAssets ("Основные средства", 200m, 200m, "123", 2007);
			fa.number = "2";
			fa.quantity = 3;
			fa.link = new ObjLink(itemGuid);
			// Massa and Documents are created only when null, so items are appended to any list
			// already present.
			if(pres.Massa == null)
			{
				pres.Massa = new ArrayList();
			}

			pres.Massa.Add(debk);
			pres.Massa.Add(fa);

			
			pres.auction = new Auction();
			pres.auction.AuctionDate = new DateTime(2006, 6, 13);
			if(pres.auction.Documents == null)
			{
				pres.auction.Documents = new ArrayList();
			}
            pres.auction.Documents.Add(new Document("1", new DateTime(2006, 6, 10), "Subject1"));
            pres.auction.Documents.Add(new Document("2", new DateTime(2006, 6, 7), "Subject2"));

            return pres;
		}

		/// <summary>
		/// Starts from GenBase and fills in court, case number, dates, fee, insurance policy and
		/// publication.
		/// </summary>
		public ManagerProcedure GenExt()
		{
			ManagerProcedure pres = GenBase();

			log.Info("Init additional data for procedure ...");

			pres.dealNumber = @"А18-82/2005-Г21";
			pres.court = new Organization("Арбитражный суд Удмуртской Республики", "Арбитражный суд УР", "0000000000");
			// From finishDate 2006-06-13: startDate is 2005-06-10 and designationDate is
			// 2005-06-11. The policy is dated 2005-06-11 and expires strictly on 2006-06-13. The
			// publication date is 2005-07-01.
			pres.startDate = pres.finishDate.AddYears(-1).AddDays(-3);
			pres.designationDate = pres.startDate.AddDays(1);
			pres.managerFee = 15000.00M;
            pres.insurancePolicy = new Contract("12-05/4", pres.startDate.AddDays(1), "страховой полис", 0.0M, reno);
			pres.insurancePolicy.expiration = new FuzzyEvent(pres.finishDate);
			
			pres.publication = new Publication(pres.startDate.AddDays(21), "18", "15");
			return pres;
		}

        /// <summary>
        /// Builds a GenExt procedure, then replaces its debtor with a new organization named
        /// deptorName and sets the given procedure type.
        /// </summary>
        public ManagerProcedure GenRandomized(ReportMetainfo.ProcedureType type, string 
            deptorName, int scale)
        {
            ManagerProcedure proc = GenExt();
            log.Info("Init randomized data for procedure ...");

            Organization dep = CreateOrganization(deptorName);

            // eci is the same EconomicState object the old debtor holds. It is cleared, refilled
            // and attached to dep, so both organizations share it. regInfo is shared the same way.
            EconomicState eci = proc.deptor.stateInfo;
            eci.Clear();
            eci.AddDebtIndexes(idxHistory);
            // Debt indexes stay fixed; only the base indexes are randomized.
            eci.AddBaseIndexes(Randomize(scale));
            dep.stateInfo = eci;
            dep.regInfo = proc.deptor.regInfo;

            proc.type = type;
            proc.deptor = dep;

            return proc;            
        }

        /// <summary>
        /// Every organization made here gets the same identifier string, addresses, phone and
        /// director person. Only the full and short names depend on name.
        /// </summary>
        private Organization CreateOrganization(string name)
        {
            Organization org = new Organization("Закрытое акционерное общество '" + name 
                + "'", "ЗАО '" + name + "'", "563800146101");
            org.innDate = new DateTime(1998, 7, 12);
            org.regAddress = new Address("644034", "пр. Космонавтов 123", "г.Дальногорск", "Новосибирская область");
            org.factAddress = new Address("644000", "ул. Советская, 34, корп.2", "г.Дальногорск", "Новосибирская область");
            org.phone = "(3312) 75-34-89";
            // gmPure is set in ThisPersons, which the constructor always runs first.
            org.director = new Emploee("Генеральный директор", gmPure);
            
            return org;
        }

        /// <summary>
        /// Returns a table the same shape as indexHistory. Each cell is v*scale plus v*(r-0.5)/0.5,
        /// where r comes from NextDouble in [0,1), so the added term lies in [-v, v). Example:
        /// v=1500000, scale=2, r=0.75 gives 3000000 + 750000 = 3750000. Zero cells stay zero, and
        /// with scale 0 a cell can become negative.
        /// </summary>
        private decimal[,] Randomize(int scale)
        {
            long cmax_i = indexHistory.GetLongLength(0);
            long cmax_j = indexHistory.GetLongLength(1);

            decimal[,] result = new decimal[cmax_i, cmax_j];
            // A new Random is created on each call. The noise term is computed in double and
            // converted back to decimal.
            Random dice = new Random();

            for(int i = 0; i < cmax_i; ++i)
            {
                for(int j = 0; j < cmax_j; ++j)
                {
                    result[i,j] = indexHistory[i,j] * scale + (decimal)
                        ((double)indexHistory[i,j] * 
                        (dice.NextDouble() - 0.5) / 0.5);
                }
            }

            return result;
        }

        /// <summary>
        /// Builds the debtor's economic state with salary, headcount, two property claims and three
        /// asset changes. It must run after incarcon has a director, as GenBase arranges.
        /// </summary>
        private EconomicState CreateBasicEconomicState()
        {
            EconomicState eci = new EconomicState();

            eci.avgSalary = 5673.34M;
            eci.numEmploees = 32;


            eci.ClaimProperty(
                new PropertyClaim("Акт описи имущества №АО-123/05 от 18 августа 2005 г.",
                56789.45M, "Петров К.Л., Смирнова О.Д."));

            eci.ClaimProperty(
                new PropertyClaim("Акт ареста имущества №АА-173/05 от 23 сентября 2005 г.",
                76789.45M, "Петров К.Л."));

            // The buyer organization is built from tomasPerson's full name, short name and inn
            // field.
            eci.LogAssetChange(new 
                AssetDelta(AssetDelta.DeltaType.Acquisition, 
                new Contract(string.Empty, new DateTime(2004,3,3), "Договор купли недвижимости", 500000.00M,
                    new Organization(tomasPerson.Fullname, tomasPerson.Shortname, tomasPerson.inn)), 
                "квартира", @"1-комнатная квартира для главного бухгалтера, ул.Школьная 34-15а"));

            eci.LogAssetChange(new 
                AssetDelta(AssetDelta.DeltaType.Retirement, 
                new Contract(string.Empty, new DateTime(2005,3,3), 
                "Договор продажи недвижимости", 100000.00M, 
                    new Organization(incarcon.director.person.Fullname, incarcon.director.person.Shortname, string.Empty)), 
                "квартира", @"Корпоративная 1-комнатная квартира, ул.Школьная 34-15а"));

            eci.LogAssetChange(new 
                AssetDelta(AssetDelta.DeltaType.Retirement, 
                new Contract("76/3-05", new DateTime(2005,5,17),
                "Договор продажи вычислительной техники", 10000.00M, 
                taltimp), 
                "компьютеры, 5 шт.", @"Б/у компьютеры с мониторами из офиса, 5 шт."));

            return eci;
        }
	}
}
