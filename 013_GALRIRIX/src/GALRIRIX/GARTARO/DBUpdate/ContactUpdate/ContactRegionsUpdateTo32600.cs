/*
 * Fills in numeric region codes for contacts during the database step to 3.260. Rows of Contact
 * with a non-null region1 or region2 are read in pages of 100, ordered by contact_id, and each
 * page starts after the last id of the previous one. Each region name is looked up in a fixed
 * name-to-code dictionary built in the constructor. Matches are written to id_region and
 * id_region_postal through one prepared UPDATE command that is reused for every row. All reads and
 * writes use the caller's connection and transaction, and the loop stops at the first empty page.
 */
using log4net;
using GALRIRIX.GARTARO.Data;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.OleDb;
using System.Linq;
using System.Text;

namespace GALRIRIX.GARTARO.DBUpdate.ContactUpdate
{
    /// <summary>
    /// The constructor fills the lookup table, so Update can be called right away. Update expects
    /// an open connection and a transaction owned by the caller, and it never commits or rolls that
    /// transaction back itself.
    /// </summary>
    public class ContactRegionsUpdateTo32600
    {
        private static ILog _logger = LogManager.GetLogger(typeof(ContactRegionsUpdateTo32600));

        /// <summary>
        /// Maps the exact region text stored in Contact to its code. The default string comparer is
        /// ordinal and case-sensitive, so a name that differs only in case or spacing gets no code.
        /// </summary>
        private readonly Dictionary<string, short> _regionsDictionary = new Dictionary<string, short>();

        /// <summary>
        /// One page of rows plus the id of its last row, which becomes the lower bound of the next
        /// page's query.
        /// </summary>
        private class ContactBatchResult
        {
            /// <summary>
            /// Null before the first page and after an empty page; otherwise the largest contact_id
            /// read, since rows come sorted by it.
            /// </summary>
            public Guid? LastContactId { get; set; }

            public IEnumerable<ContactRegion> ContactsBatch { get; set; }
        }

        private class ContactRegion
        {
            public Guid ContactId { get; set; }

            /// <summary>
            /// A NULL column leaves this default in place, and it is not a key of the dictionary,
            /// so such a name gets no code.
            /// </summary>
            public string RegionNameFact { get; set; } = string.Empty;

            public string RegionNamePostal { get; set; } = string.Empty;

            /// <summary>
            /// Stays null when the name has no entry in the dictionary. UpdateDatabase skips the
            /// row only when both codes are null.
            /// </summary>
            public Int32? IdRegionFact { get; set; }

            public Int32? IdRegionPostal { get; set; }
        }

        public ContactRegionsUpdateTo32600()
        {
            InitRegionsDictionary();
        }

        /// <summary>
        /// Runs the migration only when versionDb is exactly 3.260 with no build part.
        /// System.Version reports an unset Build as -1, so "3.260" qualifies while "3.260.0" or
        /// "3.260.1" does not.
        /// </summary>
        public static void UpdateContactRegions3260(Version versionDb, IDbConnection conn, IDbTransaction updateTrans)
        {
            if (versionDb.Major == 3 && versionDb.Minor == 260 && versionDb.Build < 0)
            {
                var obj = new ContactRegionsUpdateTo32600();
                obj.Update(conn, updateTrans);
            }
        }

        /// <summary>
        /// Drives the paging loop: the first GetNextBatch call passes a null id and so reads from
        /// the start, and each later call passes the last id of the previous page.
        /// </summary>
        public void Update(IDbConnection conn, IDbTransaction updateTrans)
        {
            _logger.Info("Начало обновления кодов регионов контрагентов 3.250.1--3.260..");

            // Starts with a null LastContactId so the first query has no lower bound on
            // contact_id.
            var batch = new ContactBatchResult();

            IDbCommand updateCommand = this.CreateUpdateCommand(conn, updateTrans);

            // Prepared once before the loop and reused for every row; only the parameter values
            // change, in FillParameters.
            updateCommand.Prepare();

            // The using block disposes the update command after the last page, and also when
            // UpdateDatabase or GetNextBatch throws.
            using (updateCommand)
            {
                // Example: 250 matching rows give pages of 100, 100 and 50. A fourth query,
                // starting after the 250th id, returns nothing and ends the loop.
                do
                {
                    batch = GetNextBatch(conn, updateTrans, batch.LastContactId);

                    foreach (var contact in batch.ContactsBatch)
                    {
                        this.UpdateRegions(contact);

                        this.UpdateDatabase(updateCommand, contact);
                    }


                } while (batch.ContactsBatch.Any());
            }

            _logger.Info("Окончание обновления кодов регионов контрагентов 3.250.1--3.260.");

        }

        /// <summary>
        /// Reads one page and returns it with the id of its last row. Any database error is wrapped
        /// in DBUpdateException, with the original kept as the inner exception.
        /// </summary>
        private ContactBatchResult GetNextBatch(IDbConnection conn, IDbTransaction transaction, Guid? lastContactId)
        {
            List<ContactRegion> contacts = new List<ContactRegion>();
            // Stays null if the page is empty.
            Guid? theNextContactId = null;

            try
            {
                // The command and the reader are both disposed before returning, so the reader is
                // closed before the caller runs the UPDATE on the same connection.
                using (var selectCommand = this.CreateSelectRegionsCommand(conn, transaction, lastContactId))
                using (var rd = selectCommand.ExecuteReader())
                {
                    while (rd.Read())
                    {
                        var contact = new ContactRegion();

                        // Columns are read by position, 0 contact_id, 1 region1 and 2 region2,
                        // matching the SELECT list.
                        contact.ContactId = rd.GetGuid(0); //contact_id

                        if (!rd.IsDBNull(1))
                            contact.RegionNameFact = rd.GetString(1); //region1

                        if (!rd.IsDBNull(2))
                            contact.RegionNamePostal = rd.GetString(2); //region2

                        contacts.Add(contact);
                        // Overwritten on every row, so after the loop it holds the last id of the
                        // page, which the ORDER BY makes the largest.
                        theNextContactId = contact.ContactId;
                    }
                }

                return new ContactBatchResult
                {
                    LastContactId = theNextContactId,
                    ContactsBatch = contacts
                };
            }
            catch (Exception ex)
            {
                throw new DBUpdateException("Произошла ошибка при загрузке списка регионов контрагентов", ex);
            }
        }

        /// <summary>
        /// Builds the page query for the connection's dialect. The row cap together with the
        /// contact_id ordering and the strict &gt; bound makes each later page start strictly after
        /// the earlier ones.
        /// </summary>
        private IDbCommand CreateSelectRegionsCommand(IDbConnection conn, IDbTransaction transaction, Guid? lastContactId)
        {
            var builder = new StringBuilder();
            // An OleDbConnection is treated as Access and gets TOP 100; any other connection gets
            // LIMIT 100 at the end.
            if (this.IsAccess(conn))
            {
                builder.Append("SELECT TOP 100 contact_id, region1, region2 ");
                builder.Append("FROM Contact ");
                builder.Append("WHERE (region1 IS NOT NULL OR region2 IS NOT NULL) ");
                // The lower bound is added only from the second page on; the first query reads
                // from the smallest contact_id.
                if (lastContactId.HasValue)
                    builder.Append("AND contact_id > @contact_id ");
                builder.Append("ORDER BY contact_id");
            }
            else
            {
                builder.Append("SELECT contact_id, region1, region2 ");
                builder.Append("FROM Contact ");
                builder.Append("WHERE (region1 IS NOT NULL OR region2 IS NOT NULL) ");
                if (lastContactId.HasValue)
                    builder.Append("AND contact_id > @contact_id ");
                builder.Append("ORDER BY contact_id ");
                builder.Append("LIMIT 100");
            }

            var command = conn.CreateCommand();
            command.CommandText = builder.ToString();
            command.Transaction = transaction;

            // The parameter is added only when the SQL contains its placeholder, which keeps the
            // SQL and the parameter list in step.
            if (lastContactId.HasValue)
                this.AddParameter(command, "@contact_id", DbType.Guid, lastContactId.Value);

            return command;
        }

        /// <summary>
        /// Sets each code from the dictionary when the name matches a key exactly. An unmatched
        /// name leaves its code null.
        /// </summary>
        private void UpdateRegions(ContactRegion contact)
        {
            // The short value from the dictionary is widened into the int? properties and is
            // overwritten by each successful lookup.
            short idRegion = 0;
            if (_regionsDictionary.TryGetValue(contact.RegionNameFact, out idRegion))
                contact.IdRegionFact = idRegion;

            if (_regionsDictionary.TryGetValue(contact.RegionNamePostal, out idRegion))
                contact.IdRegionPostal = idRegion;
        }

        /// <summary>
        /// Skips contacts with no code at all. If only one code was found, the other column is
        /// written as NULL, replacing any value it held.
        /// </summary>
        private void UpdateDatabase(IDbCommand updateCommand, ContactRegion contact)
        {
            //в таком случае не имеет смысла пытаться изменить запись в БД
            //(код региона не найден)
            if (!contact.IdRegionFact.HasValue && !contact.IdRegionPostal.HasValue)
                return;

            try
            {
                this.FillParameters(updateCommand, contact);
                updateCommand.ExecuteNonQuery();
            }
            catch (Exception ex)
            {
                throw new DBUpdateException("Произошла ошибка при сохранении кодов регионов в адресах контрагента.", ex);
            }
        }

        /// <summary>
        /// Creates the UPDATE once with typed parameters holding DBNull.Value, so Prepare can run
        /// before any real values exist.
        /// </summary>
        private IDbCommand CreateUpdateCommand(IDbConnection conn, IDbTransaction transaction)
        {
            var builder = new StringBuilder();

            // The placeholders appear in the order @id_region, @id_region_postal, @contact_id,
            // which is the same order in which the parameters are added below. OleDb binds
            // parameters by position, not by name.
            builder.Append("UPDATE Contact SET ");
            builder.Append("id_region = @id_region, ");
            builder.Append("id_region_postal = @id_region_postal ");
            builder.Append("WHERE contact_id = @contact_id");

            var command = conn.CreateCommand();
            command.CommandText = builder.ToString();
            command.Transaction = transaction;

            //вынужден добавить параметры как объекты, т.к. нужно установить тип
            this.AddParameter(command, "@id_region", DbType.Int32, DBNull.Value);
            this.AddParameter(command, "@id_region_postal", DbType.Int32, DBNull.Value);
            this.AddParameter(command, "@contact_id", DbType.Guid, DBNull.Value);

            return command;
        }

        /// <summary>
        /// Writes one contact's values into the prepared command. ToObject turns a missing code
        /// into DBNull.Value so the column is set to NULL.
        /// </summary>
        private void FillParameters(IDbCommand updateCommand, ContactRegion contact)
        {
            this.ReplaceParameterValue(updateCommand, "@id_region", ToObject(contact.IdRegionFact));
            this.ReplaceParameterValue(updateCommand, "@id_region_postal", ToObject(contact.IdRegionPostal));
            this.ReplaceParameterValue(updateCommand, "@contact_id", contact.ContactId);
        }

        /// <summary>
        /// Dialect test used for the paging syntax: an OleDb connection is taken to mean Access.
        /// </summary>
        private bool IsAccess(IDbConnection conn)
        {
            return conn is OleDbConnection;
        }

        /// <summary>
        /// Creates a parameter with an explicit DbType and appends it, so its position in the
        /// collection follows the order of the calls.
        /// </summary>
        private void AddParameter(IDbCommand command, string name, DbType type, object value)
        {
            var parameter = command.CreateParameter();
            parameter.ParameterName = name;
            parameter.DbType = type;
            parameter.Value = value;
            command.Parameters.Add(parameter);
        }

        private object ToObject(Int32? value)
        {
            return value.HasValue ? (object) value.Value : DBNull.Value;
        }

        /// <summary>
        /// Looks up a parameter by the name given in CreateUpdateCommand and sets only its value;
        /// the name and type stay as created.
        /// </summary>
        private void ReplaceParameterValue(IDbCommand command, string paramName, object value)
        {
            var parameter = command.Parameters[paramName] as IDbDataParameter;
            parameter.Value = value;
        }

        /// <summary>
        /// Keys must match the stored region text exactly. Dictionary.Add throws on a repeated key,
        /// so each name may appear only once, while the codes need not be contiguous.
        /// </summary>
        private void InitRegionsDictionary()
        {
            _regionsDictionary.Add("Республика Адыгея", 1);
            _regionsDictionary.Add("Республика Башкортостан", 2);
            _regionsDictionary.Add("Республика Бурятия", 3);
            _regionsDictionary.Add("Республика Алтай", 4);
            _regionsDictionary.Add("Республика Дагестан", 5);
            _regionsDictionary.Add("Республика Ингушетия", 6);
            _regionsDictionary.Add("Кабардино-Балкарская Республика", 7);
            _regionsDictionary.Add("Республика Калмыкия", 8);
            _regionsDictionary.Add("Карачаево-Черкесская Республика", 9);
            _regionsDictionary.Add("Республика Карелия", 10);
            _regionsDictionary.Add("Республика Коми", 11);
            _regionsDictionary.Add("Республика Марий Эл", 12);
            _regionsDictionary.Add("Республика Мордовия", 13);
            _regionsDictionary.Add("Республика Саха (Якутия)", 14);
            _regionsDictionary.Add("Республика Северная Осетия — Алания", 15);
            _regionsDictionary.Add("Республика Татарстан", 16);
            _regionsDictionary.Add("Республика Тыва", 17);
            _regionsDictionary.Add("Удмуртская Республика", 18);
            _regionsDictionary.Add("Республика Хакасия", 19);
            _regionsDictionary.Add("Чеченская Республика", 20);
            _regionsDictionary.Add("Чувашская Республика", 21);
            _regionsDictionary.Add("Алтайский край", 22);
            _regionsDictionary.Add("Краснодарский край", 23);
            _regionsDictionary.Add("Красноярский край", 24);
            _regionsDictionary.Add("Приморский край", 25);
            _regionsDictionary.Add("Ставропольский край", 26);
            _regionsDictionary.Add("Хабаровский край", 27);
            _regionsDictionary.Add("Амурская область", 28);
            _regionsDictionary.Add("Архангельская область", 29);
            _regionsDictionary.Add("Астраханская область", 30);
            _regionsDictionary.Add("Белгородская область", 31);
            _regionsDictionary.Add("Брянская область", 32);
            _regionsDictionary.Add("Владимирская область", 33);
            _regionsDictionary.Add("Волгоградская область", 34);
            _regionsDictionary.Add("Вологодская область", 35);
            _regionsDictionary.Add("Воронежская область", 36);
            _regionsDictionary.Add("Ивановская область", 37);
            _regionsDictionary.Add("Иркутская область", 38);
            _regionsDictionary.Add("Калининградская область", 39);
            _regionsDictionary.Add("Калужская область", 40);
            _regionsDictionary.Add("Камчатский край", 41);
            _regionsDictionary.Add("Кемеровская область", 42);
            _regionsDictionary.Add("Кировская область", 43);
            _regionsDictionary.Add("Костромская область", 44);
            _regionsDictionary.Add("Курганская область", 45);
            _regionsDictionary.Add("Курская область", 46);
            _regionsDictionary.Add("Ленинградская область", 47);
            _regionsDictionary.Add("Липецкая область", 48);
            _regionsDictionary.Add("Магаданская область", 49);
            _regionsDictionary.Add("Московская область", 50);
            _regionsDictionary.Add("Мурманская область", 51);
            _regionsDictionary.Add("Нижегородская область", 52);
            _regionsDictionary.Add("Новгородская область", 53);
            _regionsDictionary.Add("Новосибирская область", 54);
            _regionsDictionary.Add("Омская область", 55);
            _regionsDictionary.Add("Оренбургская область", 56);
            _regionsDictionary.Add("Орловская область", 57);
            _regionsDictionary.Add("Пензенская область", 58);
            _regionsDictionary.Add("Пермский край", 59);
            _regionsDictionary.Add("Псковская область", 60);
            _regionsDictionary.Add("Ростовская область", 61);
            _regionsDictionary.Add("Рязанская область", 62);
            _regionsDictionary.Add("Самарская область", 63);
            _regionsDictionary.Add("Саратовская область", 64);
            _regionsDictionary.Add("Сахалинская область", 65);
            _regionsDictionary.Add("Свердловская область", 66);
            _regionsDictionary.Add("Смоленская область", 67);
            _regionsDictionary.Add("Тамбовская область", 68);
            _regionsDictionary.Add("Тверская область", 69);
            _regionsDictionary.Add("Томская область", 70);
            _regionsDictionary.Add("Тульская область", 71);
            _regionsDictionary.Add("Тюменская область", 72);
            _regionsDictionary.Add("Ульяновская область", 73);
            _regionsDictionary.Add("Челябинская область", 74);
            _regionsDictionary.Add("Забайкальский край", 75);
            _regionsDictionary.Add("Ярославская область", 76);
            _regionsDictionary.Add("г. Москва", 77);
            _regionsDictionary.Add("г. Санкт-Петербург", 78);
            _regionsDictionary.Add("Еврейская автономная область", 79);
            _regionsDictionary.Add("Ненецкий автономный округ", 83);
            _regionsDictionary.Add("Ханты-Мансийский автономный округ - Югра", 86);
            _regionsDictionary.Add("Чукотский автономный округ", 87);
            _regionsDictionary.Add("Ямало-Ненецкий автономный округ", 89);
            _regionsDictionary.Add("Запорожская область", 90);
            _regionsDictionary.Add("Республика Крым", 91);
            _regionsDictionary.Add("г. Севастополь", 92);
            _regionsDictionary.Add("Донецкая Народная Республика", 93);
            _regionsDictionary.Add("Луганская Народная Республика", 94);
            _regionsDictionary.Add("Херсонская область", 95);
            _regionsDictionary.Add("г. Байконур", 99);
        }
    }
}
