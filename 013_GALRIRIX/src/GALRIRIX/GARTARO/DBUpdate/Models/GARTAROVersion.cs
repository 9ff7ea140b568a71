using System;
using System.Collections.Generic;

namespace GALRIRIX.GARTARO.DBUpdate.Models
{
    /// <summary>
    /// Вершия приложения System
    /// </summary>
    public class GARTAROVersion
    {
        /// <summary>
        /// Длина версии
        /// </summary>
        public int Length
        {
            get { return length; }
        }

        /// <summary>
        /// Версия системы
        /// </summary>
        public System.Version Version
        {
            get { return version; }
        }

        /// <summary>
        /// Строка версии
        /// </summary>
        private readonly string versionStr = null;

        /// <summary>
        /// Версия системы
        /// </summary>
        private readonly System.Version version = null;

        /// <summary>
        /// Длина версии
        /// </summary>
        private readonly int length = 0;

        /// <summary>
        /// Конструктор
        /// </summary>
        /// <param name="versionStr"></param>
        public GARTAROVersion(string versionStr)
        {
            this.versionStr = versionStr;

            // Parts that are not integers are skipped and not rejected, so "3.x.5" parses as the
            // two numbers 3 and 5.
            string[] ss = this.versionStr.Split('.');

            //парсинг версии
            List<int> ii = new List<int>();

            foreach (string s in ss)
            {
                int i;
                if (Int32.TryParse(s, out i))
                    ii.Add(i);
            }

            // With fewer than two or more than four numeric parts, Version stays null while Length
            // still records the count. Callers must check Version before using it.
            switch (ii.Count)
            {
                case 2:
                    {
                        //формат (Major.Minor)
                        version = new System.Version(ii[0], ii[1]);
                        break;
                    }
                case 3:
                    {
                        //формат (Major.Minor.Build)
                        version = new System.Version(ii[0], ii[1], ii[2]);
                        break;
                    }
                case 4:
                    {
                        //формат (Major.Minor.Build.Revision)
                        version = new System.Version(ii[0], ii[1], ii[2], ii[3]);
                        break;
                    }
            }
            //длинна версии
            length = ii.Count;
        }

        /// <summary>
        /// Переопределение представления версии в строковом варианте
        /// </summary>
        public override string ToString()
        {
            // This returns the original string unchanged, even when some parts were dropped during
            // parsing.
            return versionStr;
        }
    }

}
