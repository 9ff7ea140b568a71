using System;
using System.Text;

namespace GALRIRIX.Interop.Application1C
{
    /// <summary>
    /// Контейнер для парметров подключения и создания подключения к клиент-серверным\файловым базам v7.7, v8.0, v8.1.
    /// </summary>
    public class ConnectionParams
    {
        /// <summary>
        /// Пользователь. Укажите имя пользователя 1С.
        /// </summary>
        public string UserName1C = string.Empty;

        /// <summary>
        /// Пароль. Укажите пароль для указанного пользователя 1С.
        /// </summary>
        public string Password1C = string.Empty;

        /// <summary>
        /// Кластер 1С. Укажите имя кластера 1С.
        /// </summary>
        public string SrvName1C = string.Empty;

        /// <summary>
        /// На кластере. Укажите имя информационной базы 1С на кластере.
        /// </summary>
        public string FileName1C = string.Empty;

        /// <summary>
        /// Локальный сервер. Укажите каталог информационной базы 1С.
        /// </summary>
        public string LocalFile1C = string.Empty;

        /// <summary>
        /// Сервер баз данных. Укажите, если подключение осуществляется к клиент-серверной базе.
        /// </summary>
        public bool IsSrvType = false;

        /// <summary>
        /// Очищает все поля связанные с данными о подключении.
        /// </summary>
        public void Clear()
        {
            UserName1C = string.Empty;
            Password1C = string.Empty;
            SrvName1C = string.Empty;
            FileName1C = string.Empty;
            LocalFile1C = string.Empty;
            IsSrvType = false;
        }

        /// <summary>
        /// Выставляет настройки подключения к 1C 7.7  по переданной строке для свойств LocalFile1C и UserName1C.
        /// </summary>
        /// <param name="cs1CData">
        /// Строка с информацией о подключении.
        /// </param> 
        private void SetConnectionSettings77(string cs1CData)
        {
            // Tokens start with '/' and carry a quoted value. For example, /n"User" /d"C:\Base"
            // sets UserName1C to User and LocalFile1C to C:\Base; other switches such as /p are
            // ignored.
            int pos = 0;
            int endPos = 0;

            while (true)
            {
                pos = cs1CData.IndexOf('/', endPos);

                if( pos == -1 )
                    return;

                // A token runs to the next '/' after its quoted value or to the end of the string.
                endPos = cs1CData.IndexOf('/', pos + 1);
                int q1 = cs1CData.IndexOf('"', pos + 1);
                if (q1 != -1 && (endPos == -1 || q1 < endPos))
                {
                    int q2 = cs1CData.IndexOf('"', q1 + 1);
                    endPos = (q2 == -1) ? -1 : cs1CData.IndexOf('/', q2 + 1);
                }

                if (endPos == -1)
                    endPos = cs1CData.Length;

                string cs = cs1CData.Substring(pos, endPos - pos);
                char pChar = cs1CData[pos + 1];

                // Takes the text between the first and last quote of the token; an empty value
                // leaves the field unchanged.
                int fq = cs.IndexOf('"');
                int lq = cs.LastIndexOf('"');
                cs = (lq > fq) ? cs.Substring(fq + 1, lq - fq - 1) : string.Empty;

                if (cs.Length > 0)
                    if (pChar == 'n') //Входим как
                        UserName1C = cs;
                    else if (pChar == 'd') //Базу
                        LocalFile1C = cs;
            }
        }

        /// <summary>
        /// Выставляет настройки подключения к 1C 8.0 по переданной строке для свойств SrvName1C, FileName1C, LocalFile1C и UserName1C.
        /// </summary>
        /// <param name="cs1CData">
        /// Строка с информацией о подключении.
        /// </param> 
        private void SetConnectionSettings80(string cs1CData)
        {
            int pos = 0;
            int endPos = 0;

            while (true)
            {
                // Each pair must end with ';', and text after the last ';' is never read. For
                // example, Usr="Ivan";File="C:\Base"; sets UserName1C and LocalFile1C.
                endPos = cs1CData.IndexOf(';', pos);
                int q1 = cs1CData.IndexOf('"', pos);
                if (q1 != -1 && endPos != -1 && q1 < endPos)
                {
                    int q2 = cs1CData.IndexOf('"', q1 + 1);
                    endPos = (q2 == -1) ? -1 : cs1CData.IndexOf(';', q2 + 1);
                }

                if(endPos == -1)
                    return;

                string cs = cs1CData.Substring(pos, endPos - pos);
                // Parameter name is the text before '='; names are matched case-sensitively.
                string param = cs.Substring(0, cs.IndexOf('='));
                int fq = cs.IndexOf('"');
                int lq = cs.LastIndexOf('"');
                cs = (lq > fq) ? cs.Substring(fq + 1, lq - fq - 1) : string.Empty;
                // The next pair starts just after the semicolon.
                pos = endPos + 1;

                if(cs.Length > 0)
                    if (param == "Usr") //Входим как
                        UserName1C = cs;
                    else if (param == "File") //Базу
                        LocalFile1C = cs;
                    else if (param == "Srvr") //Кластер
                        SrvName1C = cs;
                    else if (param == "Ref") //На кластере
                        FileName1C = cs;
            }
        }

        /// <summary>
        /// Выставляет настройки подключения к 1C 7.7 или 1C 8
        /// </summary>
        /// <param name="t1C">
        /// Версия 1С.
        /// </param> 
        /// <param name="cs1CData">
        /// Строка с информацией о подключении.
        /// </param> 
        /// <returns>
        /// Истина - в случае успешного парсинга, ложь иначе
        /// </returns>
        public bool SetConnectionSettings(Version t1C, string cs1CData)
        {
            // Cleared first so fields absent from the new string do not keep old values; this also
            // applies when false is returned.
            Clear();

            switch (t1C)
            {
                case Version.r1C77:
                    IsSrvType = false;
                    SetConnectionSettings77(cs1CData);
                    return true;

                case Version.r1С80:
                    SetConnectionSettings80(cs1CData);
                    // Server mode is inferred only from a non-empty Srvr value.
                    IsSrvType = (SrvName1C.Length > 0? true: false);
                    return true;

                // Only the 7.7 and 8.0 formats are parsed.
                default:
                    return false;
            }
        }

        /// <summary>
        /// Возвращает строку-содержательное описание настроек подключения.
        /// Для вывеода в GUI.
        /// </summary>
        /// <returns>
        /// Содержательное описание настроек подключения
        /// </returns>
        public string GetLabelString()
        {
            StringBuilder sb = new StringBuilder();
            if (UserName1C != "" && UserName1C != null)
                sb.AppendFormat("пользователь 1С: \"{0}\"; ", UserName1C);
            // The password is shown as asterisks of the same length, so only its length is
            // revealed.
            if (Password1C != "" && Password1C != null)
                sb.AppendFormat("пароль пользователя 1С: \"{0}\"; ", StringToAsterisks(Password1C));
            // Only the fields of the active mode are listed, matching what ToString8X writes.
            if (!IsSrvType)
            {
                if (LocalFile1C != "" && LocalFile1C != null)
                    sb.AppendFormat("каталог информационной базы 1С: \"{0}\"; ", LocalFile1C);
            }
            else
            {
                if (SrvName1C != "" && SrvName1C != null)
                    sb.AppendFormat("имя сервера 1С: \"{0}\"; ", SrvName1C);
                if (FileName1C != "" && FileName1C != null)
                    sb.AppendFormat("имя информационной базы на сервере 1С: \"{0}\"; ", FileName1C);
            }
            // Fallback text when no field produced output.
            if (sb.ToString() == "")
                sb.Append("Параметры подключения не введены");
            return sb.ToString();
        }

        /// <summary>
        /// Возвращает строку с символами звездочки длины, равной входной строке.
        /// </summary>
        /// <returns>
        /// Строка из звездочек
        /// </returns>
        public string StringToAsterisks(string str)
        {
            StringBuilder sb = new StringBuilder();
            // Throws on a null string; an empty string gives an empty result.
            for (int i = 0; i < str.Length; i++)
            {
                sb.Append("*");
            }
            return sb.ToString();
        }

        /// <summary>
        /// Проверяет, все ли необходимые поля класса заполнены.
        /// </summary>
        /// <returns>
        /// True, если есть все, необходимое для успешного подключения к базе.
        /// </returns>
        public bool IsEnoughDataToConnect(Version t1C)
        {
            // 7.7 always passes. 8.0 in server mode needs both server and base name. Any other
            // version returns false.
            bool result = false;
            switch (t1C)
            {
                case Version.r1C77:
                    result = true;
                    break;

                case Version.r1С80:
                    result = IsSrvType ?
                        SrvName1C != null && SrvName1C != String.Empty && FileName1C != null && FileName1C != String.Empty :
                        true;
                    break;
            }
            return result;
        }

        /// <summary>
        /// Конвертирует данные в строку подключения 1С77.
        /// </summary>
        /// <param name="addPassword">
        /// Флаг "включать ли пароль в результирующую строку".
        /// </param>
        /// <param name="havePwd">
        /// Выходной параметр "добавлен ли в результирующую строку пароль".
        /// </param>
        /// <returns>
        /// Строка, пригодная для обмена данными с 1С
        /// </returns>
        public string ToString77(bool addPassword, ref bool havePwd)
        {
            // Reset first so the out flag is false whenever no password is written.
            havePwd = false;
            StringBuilder sb = new StringBuilder();

            // Order is /n, /p, /d, each followed by a space, e.g. /n"User" /d"C:\Base" . Values
            // are inserted unchanged.
            if (UserName1C != "" && UserName1C != null)
                sb.AppendFormat("/n\"{0}\" ", UserName1C);

            //Пароль включается только в случае addPassword = true и Password1C not ""
            if (addPassword && Password1C != "" && Password1C != null)
            {
                sb.AppendFormat("/p\"{0}\" ", Password1C);
                havePwd = true;
            }
            if (LocalFile1C != "" && LocalFile1C != null)
                sb.AppendFormat("/d\"{0}\" ", LocalFile1C);
            return sb.ToString();
        }

        /// <summary>
        /// Конвертирует данные в строку подключения 1С80.
        /// </summary>
        /// <param name="addPassword">
        /// Флаг "включать ли пароль в результирующую строку".
        /// </param>
        /// <param name="havePwd">
        /// Выходной параметр "добавлен ли в результирующую строку пароль".
        /// </param>
        /// <returns>
        /// Строка, пригодная для обмена данными с 1С
        /// </returns>
        public string ToString8X(bool addPassword, ref bool havePwd)
        {
            // Each pair is terminated by ';' as SetConnectionSettings80 requires, e.g.
            // Usr="User";File="C:\Base";.
            havePwd = false;
            StringBuilder sb = new StringBuilder();

            if (UserName1C != "" && UserName1C != null)
                sb.AppendFormat("Usr=\"{0}\";", UserName1C);

            //Пароль включается только в случае addPassword = true и Password1C not ""
            if (addPassword && Password1C != "" && Password1C != null)
            {
                sb.AppendFormat("Pwd=\"{0}\";", Password1C);
                havePwd = true;
            }
            // Writes either the file or the server fields, never both, depending on IsSrvType.
            if (!IsSrvType)
            {
                if (LocalFile1C != "" && LocalFile1C != null)
                    sb.AppendFormat("File=\"{0}\";", LocalFile1C);
            }
            else
            {
                if (SrvName1C != "" && SrvName1C != null)
                    sb.AppendFormat("Srvr=\"{0}\";", SrvName1C);
                if (FileName1C != "" && FileName1C != null)
                    sb.AppendFormat("Ref=\"{0}\";", FileName1C);
            }
            return sb.ToString();
        }

        /// <summary>
        /// Конвертирует данные в строку с разделителями.
        /// </summary>
        /// <param name="version">
        /// Версия 1С.
        /// </param>
        /// <param name="addPassword">
        /// Флаг "включать ли пароль в результирующую строку".
        /// </param>
        /// <param name="containsPassword">
        /// Выходной параметр "добавлен ли в результирующую строку пароль".
        /// </param>
        /// <returns>
        /// Строка, пригодная для обмена данными с 1С
        /// </returns>
        public string ToString(Version version, bool addPassword, ref bool containsPassword)
        {
            // Versions other than 7.7 and 8.0 give an empty string and leave containsPassword
            // unchanged.
            switch (version)
            {
                case Version.r1C77:
                    return ToString77(addPassword, ref containsPassword);
                case Version.r1С80:
                    return ToString8X(addPassword, ref containsPassword);
                default:
                    return string.Empty;
            }
        }

        /// <summary>
        /// Конвертирует данные в строку с разделителями.
        /// </summary>
        /// <param name="version">
        /// Версия 1С.
        /// </param>
        /// <param name="addPassword">
        /// Флаг "включать ли пароль в результирующую строку".
        /// </param>
        /// <returns>
        /// Строка, пригодная для обмена данными с 1С
        /// </returns>
        public string ToString(Version version, bool addPassword)
        {
            // The password flag is computed but discarded; use the ref overload to learn whether a
            // password was included.
            bool containsPassword = false;
            switch (version)
            {
                case Version.r1C77:
                    return ToString77(addPassword, ref containsPassword);
                case Version.r1С80:
                    return ToString8X(addPassword, ref containsPassword);
                default:
                    return string.Empty;
            }
        }

        /// <summary>
        /// Конвертирует данные в строку с разделителями без указания пароля.
        /// </summary>
        /// <param name="version">
        /// Версия 1С.
        /// </param>
        /// <returns>
        /// Строка, пригодная для обмена данными с 1С
        /// </returns>
        public string ToStringWithoutPassword(Version version)
        {
            // The result is safe to display or log only in the sense that Password1C is omitted.
            return ToString(version, false);
        }

        /// <summary>
        /// Конвертирует данные в строку с разделителями с указанием пароля.
        /// </summary>
        /// <param name="version">
        /// Версия 1С.
        /// </param>
        /// <returns>
        /// Строка, пригодная для обмена данными с 1С
        /// </returns>
        public string ToStringWithPassword(Version version)
        {
            return ToString(version, true);
        }
    }
}
