using System;
using System.Collections.Generic;
using System.Data.OleDb;
using System.Data;
using System.Text;
using log4net;
using Newtonsoft.Json;

namespace GALRIRIX.GARTARO.DBUpdate.MettingUpdate
{

    /// <summary>
    /// Обновление признака отображения собраний кредиторов в отчёте до 5.1.0.0.
    /// </summary>
    public class AssemblyTo5100
    {
        #region Поля
        /// <summary>
        /// Логгер
        /// </summary>
        private static ILog log = LogManager.GetLogger(typeof(AssemblyTo5100));

        /// <summary>
        /// Подключение к БД
        /// </summary>
        private IDbConnection connection;

        /// <summary>
        /// Транзакция.
        /// </summary>
        private IDbTransaction updateTrans;
        #endregion

        #region Конструкторы

        /// <summary>
        /// Конструктор
        /// </summary>
        /// <param name="conn"></param>
        /// <param name="updateTrans"></param>
        public AssemblyTo5100(IDbConnection conn, IDbTransaction updateTrans)
        {
            this.connection = conn;
            this.updateTrans = updateTrans;
        }

        #endregion

        #region GET-SET

        /// <summary>
        /// Обновление признака отображения собраний кредиторов в отчёте для собраний у процедур ФЛ если 
        /// версия совпадает с 5.1.0.0. 
        /// </summary>
        /// <param name="versionDB"> версия базы данных</param>
        /// <param name="conn"> соединение с базой данных</param>
        /// <param name="updateTrans"> транзакция обновления базы данных</param>
        /// <exception cref="DBUpdateException"> ошибка обновления данных собраний кредитора</exception>
        public static void UpdateAssemblyTo5100(Version versionDB, IDbConnection conn, IDbTransaction updateTrans)
        {
            // Build < 0 means the version had exactly two parts, so only 5.100 matches.
            if (versionDB.Major == 5 && versionDB.Minor == 100 && versionDB.Build < 0)
            {
                var convert = new AssemblyTo5100(conn, updateTrans);

                try
                {
                    convert.UpdateTo5100();
                }
                catch (Exception ex)
                {
                    throw new DBUpdateException("Произошла ошибка при обновлении признака отображения " +
                        "собраний кредиторов в отчёте до 5.1.", ex);
                } 
            }
        }

        /// <summary>
        /// Обновление собраний у процедур физ лиц
        /// </summary>
        public void UpdateTo5100()
        {
            log.Info("Начало обновления признака отображения собраний кредиторов в отчёте" +
                " до 5.1.0.0..");

            // Собрания по процедурам ФЛ
            var assemblyList = GetAssemblyList();

            #region Указание вопросов, признак, отображения которых нужно сохранить
            // 4. Процедура реструктуризации долгов гр. РФ. «Собрание кредиторов»
            string[] q4 = new string[]
            {
                "Заключение мирового соглашения",
                "Утверждение плана реструктуризации долгов",
                "Обращение в арбитражный суд с ходатайством о внесении изменений в план" +
                " реструктуризации долгов"
            };
            // 3. Процедура реализации имущества гр. РФ. «Собрание кредиторов»
            // 7.Процедура упрощенного банкротства гр. РФ. «Собрания кредиторов»
            string[] q3_q7 = new string[]
            {
                "Заключение мирового соглашения",
                "Результаты проведения оценки имущества",
                "Утверждение Положения о порядке, об условиях и о сроках" +
                " реализации имущества"
            };
            #endregion

            foreach (ProcedureAssembly meeting in assemblyList)
            {
                AssemblyRecord assemblyData = GetMeetingData(meeting.Id);

                if (assemblyData == null)
                {
                    continue;
                }

                bool showInVTManagerReport = false;

                // A meeting keeps its flag unless one of its main questions starts with a title
                // from its procedure's list. Only true is ever written, so existing flags are
                // never cleared.
                if (meeting.ProcedureType == ProcedureKind.Realization ||
                    meeting.ProcedureType == ProcedureKind.SimplifiedRealization)
                {
                    showInVTManagerReport = CheckMeetingQuestions(assemblyData, q3_q7);
                }
                else if (meeting.ProcedureType == ProcedureKind.Restructuring)
                {
                    showInVTManagerReport = CheckMeetingQuestions(assemblyData, q4);
                }

                // обновляем данные в Assembly, если нужно установить новое значение признака отображения
                if (showInVTManagerReport)
                {
                    UpdateBaseData(meeting.Id, showInVTManagerReport);
                }
            }

            log.Info("..Конец обновления признака отображения собраний кредиторов в отчёте" +
               " до 5.1.0.0.");
        }


        /// <summary>
        /// Получение собраний по процедурам ФЛ 
        /// действующих активных менеджеров 
        /// </summary>
        /// <returns></returns>
        private List<ProcedureAssembly> GetAssemblyList()
        {
            // идентификаторы процедур 
            // 4. Процедура реструктуризации долгов гр. РФ. «Собрание кредиторов»
            // 3. Процедура реализации имущества гр. РФ. «Собрание кредиторов»
            // 7. Процедура упрощенного банкротства гр. РФ. «Собрания кредиторов»
            Guid rdId = new Guid("{00000009-0000-0000-0000-000000000000}");
            Guid riId = new Guid("{0000000A-0000-0000-0000-000000000000}");
            Guid udId = new Guid("{0000000B-0000-0000-0000-000000000000}");

            List<ProcedureAssembly> meetings = new List<ProcedureAssembly>();

            StringBuilder sb = new StringBuilder();

            sb.Append("SELECT TAS.assembly_id, ");
            // OLE DB (Access) has no CASE, so IIF is used there. Custom procedures are mapped to
            // their parent so that they can be classified.
            if (this.IsOleDB())
                sb.Append("IIF(P.custom, P.parent_id, P.procedure_id) AS procedure_id ");
            else
                sb.Append("CASE WHEN P.custom THEN P.parent_id ELSE P.procedure_id END AS procedure_id ");
            // The parentheses around the first join are the form Access requires when several
            // joins are chained.
            sb.Append("FROM (Assembly TAS ");
            sb.Append("INNER JOIN ManagerProcedure MP ON MP.manproc_id = TAS.manproc_id) ");
            sb.Append("INNER JOIN ProcedureList P ON P.procedure_id = MP.procedure_id ");
            sb.Append("WHERE TAS.type = @type AND " + (this.IsOleDB() ? "IIF(P.custom, P.parent_id, P.procedure_id)" : "CASE WHEN P.custom THEN P.parent_id ELSE P.procedure_id END") + " IN (@procedure_id_rd, @procedure_id_ri, @procedure_id_ud)");

            // These commands are not given updateTrans, so on a provider that requires a
            // transaction to be set they run outside the caller's transaction.
            IDbCommand cur = connection.CreateCommand();
            cur.CommandText = sb.ToString();

            // OLE DB binds parameters by position, not by name, so they must be added in the same
            // order as they appear in the SQL text.
            AddOleDBParameter(cur, "@type", DbType.Int32, 0);
            AddOleDBParameter(cur, "@procedure_id_rd", DbType.Guid, rdId);
            AddOleDBParameter(cur, "@procedure_id_ri", DbType.Guid, riId);
            AddOleDBParameter(cur, "@procedure_id_ud", DbType.Guid, udId);

            try
            {
                using (cur)
                {
                    using (IDataReader reader = cur.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            ProcedureAssembly meeting = new ProcedureAssembly();

                            for (int i = 0; i < reader.FieldCount; i++)
                            {
                                switch (reader.GetName(i))
                                {
                                    case "assembly_id":
                                        meeting.Id = reader.GetGuid(i);
                                        break;
                                    case "procedure_id":
                                        // Any procedure_id other than rdId or riId is classed as
                                        // simplified. The filter limits the ids to the three known
                                        // ones.
                                        if (reader.GetGuid(i) == rdId)
                                        {
                                            meeting.ProcedureType = ProcedureKind.Restructuring;
                                        }
                                        else if (reader.GetGuid(i) == riId)
                                        {
                                            meeting.ProcedureType = ProcedureKind.Realization;
                                        }
                                        else
                                        {
                                            meeting.ProcedureType = ProcedureKind.SimplifiedRealization;
                                        }
                                        break;
                                }
                            }

                            meetings.Add(meeting);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                throw new DBUpdateException("Произошла ошибка при получении собраний кредиторов по процедурам банкротства физ. лиц" +
                    " во время обновления БД до 5.1.", ex);
            }

            return meetings;
        }

        /// <summary>
        /// Получить данные собрания
        /// </summary>
        /// <param name="meetingId"></param>
        /// <returns></returns>
        private AssemblyRecord GetMeetingData(Guid meetingId)
        {
            StringBuilder query = new StringBuilder();
            query.Append("SELECT json FROM Assembly ");
            query.Append("WHERE assembly_id = @assembly_id");

            IDbCommand cur = connection.CreateCommand();
            cur.CommandText = query.ToString();
            AddOleDBParameter(cur, "@assembly_id", DbType.Guid, meetingId);

            try
            {
                using (cur)
                {
                    // A missing row or a NULL json yields null, and the caller then skips that
                    // meeting.
                    object json = cur.ExecuteScalar();

                    if (json == null || DBNull.Value.Equals(json))
                    {
                        return null;
                    }
                    return new AssemblyRecord
                    {
                        Id = meetingId,
                        Json = json.ToString()
                    };
                }
            }
            catch (Exception ex)
            {
                throw new DBUpdateException("Произошла ошибка при данных о собрании"  +
                    " во время обновления БД до 5.1.", ex);
            }
        }

        /// <summary>
        /// Проверка наличия указанных вопроса в собрании
        /// </summary>
        /// <param name="meetingData"> данные собрания</param>
        /// <param name="questionTitles"> вопросы</param>
        /// <returns> признак успешно выполнения операции </returns>
        private bool CheckMeetingQuestions(AssemblyRecord meetingData, string[] questionTitles)
        {
            // The json must be valid JSON, or this throws. Missing groups or a missing question
            // list yield false.
            Questionnaire meeting = JsonConvert.DeserializeObject<Questionnaire>(meetingData.Json);

            if (meeting?.Questions?.MainQuestions == null)
            {
                return false;
            }

            foreach (Question question in meeting.Questions.MainQuestions)
            {
                if (question?.Title == null)
                {
                    continue;
                }

                foreach (string qTitle in questionTitles)
                {
                    // The match is a prefix match on the title, using the current culture. A title
                    // that continues after the listed wording, such as one with a trailing
                    // clarification, still counts.
                    if (question.Title.StartsWith(qTitle))
                    {
                        return true;
                    }
                }
            }

            return false;
        }

        /// <summary>
        /// Сохранение в собрании данных об отображении
        /// в отчёте менеджера
        /// </summary>
        /// <param name="manMeetId">id проведенного собрания в котором нужно 
        /// овновить отображение в отчёте</param>
        /// <param name="showInManagerReport"> отображать собрание в отчёте</param>
        /// <exception cref="DBUpdateException"></exception>
        private void UpdateBaseData(Guid manMeetId, bool showInManagerReport)
        {
            StringBuilder update = new StringBuilder();
            update.Append("UPDATE Assembly SET ");
            update.Append("show_in_manager_report = @show_in_manager_report ");
            update.Append("WHERE assembly_id = @assembly_id");

            IDbCommand cur = connection.CreateCommand();
            cur.CommandText = update.ToString();

            AddOleDBParameter(cur, "@show_in_manager_report", DbType.Boolean, showInManagerReport);
            AddOleDBParameter(cur, "@assembly_id", DbType.Guid, manMeetId);
            try
            {
                using (cur)
                {
                    cur.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                throw new DBUpdateException("Произошла ошибка при сохранении признака" +
                    " отображения собраний в отчёте АУ" +
                    " во время обновления БД до 5.1.", ex);
            }
        }

        /// <summary>
        /// Вспомогательный метод для добавления 
        /// параметров команды для OLE DB подключения 
        /// и PGSQL подключения
        /// </summary>
        /// <param name="cur"></param>
        /// <param name="paramName"></param>
        /// <param name="paramType"></param>
        /// <param name="paramValue"></param>
        private void AddOleDBParameter(IDbCommand cur, string paramName, DbType paramType, object paramValue)
        {
            IDbDataParameter par = cur.CreateParameter();

            par.ParameterName = paramName;
            par.DbType = paramType;
            par.Value = paramValue;
            cur.Parameters.Add(par);
        }

        /// <summary>
        /// Возвращает является ли подключения OleDbConnection
        /// </summary>
        /// <returns></returns>
        private bool IsOleDB()
        {
            return this.connection is OleDbConnection;
        }

        #region Вспомогательные классы

        /// <summary>
        /// Для десериализации Json собрания
        /// </summary>
        private class Questionnaire 
        {
            [JsonProperty("вопросы")]
            public QuestionGroup Questions { get; set; }
        }

        /// <summary>
        /// Для десериализации данных блока вопросов собрания
        /// </summary>
        private class QuestionGroup 
        {
            /// <summary>
            /// Массив основных вопросов для 
            /// десериализации
            /// </summary>
            [JsonProperty("основныеВопросы")]
            public Question[] MainQuestions { get; set; }
        }

        /// <summary>
        /// Для десериализации одного вопроса
        /// </summary>
        private class Question 
        {
            /// <summary>
            /// Заголовок вопроса
            /// </summary>
            [JsonProperty("названиеВопроса")]
            public string Title { get; set; } = string.Empty;
        }

        /// <summary>
        /// Данные собрания. Только то, что нужно 
        /// для обновления до 5.1.0.0
        /// </summary>
        private class AssemblyRecord
        {
            /// <summary>
            /// Идентификатор собрания
            /// </summary>
            private Guid m_Id;

            /// <summary>
            /// Данные json
            /// </summary>
            private string m_Json;

            /// <summary>
            /// Идентификатор собрания
            /// </summary>
            public Guid Id
            {
                get { return m_Id; }
                set { m_Id = value; }
            }

            /// <summary>
            /// Данные json
            /// </summary>
            public string Json
            {
                get { return m_Json; }
                set { m_Json = value; }
            }
        }

        /// <summary>
        /// Собрание с типом процедуры. Только то, что нужно 
        /// для обновления до 5.1.0.0
        /// </summary>
        private class ProcedureAssembly
        {
            /// <summary>
            /// Идентификатор собрания
            /// </summary>
            private Guid m_Id;

            /// <summary>
            /// Тип процедуры
            /// </summary>
            private ProcedureKind m_ProcedureTypeId;

            /// <summary>
            /// Идентификатор собрания
            /// </summary>
            public Guid Id
            {
                get { return m_Id; }
                set { m_Id = value; }
            }

            /// <summary>
            /// Тип процедуры
            /// </summary>
            public ProcedureKind ProcedureType
            {
                get { return m_ProcedureTypeId; }
                set { m_ProcedureTypeId = value; }
            }
        }

        /// <summary>
        /// Тип процедуры. Только то, что нужно для обновления 
        /// данных до 5.1.0.0
        /// </summary>
        private enum ProcedureKind
        {
            /// <summary>
            /// Упрощённое банкротство
            /// </summary>
            SimplifiedRealization = 11,

            /// <summary>
            /// Реструктуризация долгов
            /// </summary>
            Restructuring = 9,

            /// <summary>
            /// Реализация имущества
            /// </summary>
            Realization = 10,
        }
        #endregion

        #endregion
    }
}
