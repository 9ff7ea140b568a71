using System;
using System.Collections.Generic;
using System.Linq;

/// <summary>
/// Основная библиотека классов
/// </summary>
namespace GALRIRIX.EfirLib
{
    /// <summary>
    /// Класс объекта хранилища данных, которые можно передать в скрипт
    /// </summary>
    public class ActionParams
    {
        /// <summary>
        ///хранилище данных
        /// </summary>
        readonly Dictionary<string, string> DataVault = new Dictionary<string, string>();

        /// <summary>
        /// Получить данные из хранилища по имени параметра
        /// </summary>
        /// <param name="name">имя параматра</param>
        /// <returns></returns>
        public string GetDataByParamName(string name)
        {
            if (DataVault != null && DataVault.Any(x => x.Key == name))
            {
                return DataVault.First(x => x.Key == name).Value;
            }
            return string.Empty;
        }

        /// <summary>
        /// Получить данные по массиву имен
        /// </summary>
        /// <param name="names">массив данных</param>
        /// <returns></returns>
        public string[] GetParamsDataByNames(string[] names)
        {
            var result = new string[names.Count()];
            for (int i = 0; i < names.Count(); i++)
            {
                if (DataVault.Any(x => x.Key == names[i]))
                {
                    result[i] = DataVault.First(x => x.Key == names[i]).Value;
                }
                else
                {
                    result[i] = "";
                }
            }
            return result;
        }

        /// <summary>
        /// Добавить данные в хранилище
        /// </summary>
        /// <param name="key">имя параметра</param>
        /// <param name="value">значение</param>
        public void AddData(string key, string value)
        {
            if (!string.IsNullOrEmpty(key) && !string.IsNullOrEmpty(value))
            {
                DataVault[key] = value;
            }

        }
        /// <summary>
        /// очистка хранилища данных
        /// </summary>
        public void ClearVault()
        {
            DataVault.Clear();
        }
    }
}
