/*
 * Classifies procedure types as being for an individual or a legal entity, and converts them to
 * and from fixed GUIDs. IsForJuradical builds on IsForPhysical by negating it, after first setting
 * Неизвестно aside. GetGuid and GetProcedureTypeByGuid are inverses for the six named types. An
 * unlisted value gets the Наблюдение GUID, so it reads back as Наблюдение.
 */
using System;

namespace GALRIRIX.GARTARO.WebForms.Model
{
    /// <summary>
    /// Расширение для ProcedureType
    /// </summary>
    public static class ProcedureTypeExtension
    {
        /// <summary>
        /// Тип является процедурой для физ лица
        /// </summary>
        /// <param name="procedureType">Тип процедуры</param>
        /// <returns>В случае, если процедура для ФЛ - true, в остальных случаях false.</returns>
        public static bool IsForPhysical(this ProcedureType procedureType)
        {
            // Only the two cases that return true count as procedures for individuals; Неизвестно
            // and any numeric value outside the named members reach the default and give false.
            switch (procedureType)
            {
                case ProcedureType.Наблюдение:
                case ProcedureType.Конкурсное_Производство:
                case ProcedureType.Внешнее_Управление:
                case ProcedureType.Отсутствующий_Должник:
                    return false;

                case ProcedureType.Реструктуризация_Долгов:
                case ProcedureType.Реализация_Имущества:
                    return true;

                default:
                    return false;
            }
        }
        /// <summary>
        /// Тип является процедурой для юр. лица
        /// </summary>
        /// <param name="procedureType">Тип процедуры</param>
        /// <returns>В случае, если процедура для ЮЛ - true, в остальных случаях false.</returns>
        public static bool IsForJuradical(this ProcedureType procedureType)
        {
            switch (procedureType)
            {
                // Неизвестно must be caught here: IsForPhysical returns false for it, so the
                // negation below would otherwise report it as a legal-entity procedure.
                case ProcedureType.Неизвестно:
                    return false;
            }

            // Every other value that is not for individuals counts as a legal-entity procedure,
            // including numeric values outside the named members.
            return !IsForPhysical(procedureType);
        }


        /// <summary>
        /// Получить GUID по типу процедуры
        /// </summary>
        /// <param name="procedureType">Тип процедуры</param>
        /// <returns>GUID типа процедуры</returns>
        public static Guid GetGuid(this ProcedureType procedureType)
        {
            // Each GUID here must match the one tested for the same type in
            // GetProcedureTypeByGuid, or a type converted to a GUID and back comes out as
            // Неизвестно.
            switch (procedureType)
            {
                    //Наблюдение 
                case ProcedureType.Наблюдение:
                    return new Guid("00000005-0000-0000-0000-000000000000");
                    //Конкурсное производство
                case ProcedureType.Конкурсное_Производство:
                    return new Guid("00000006-0000-0000-0000-000000000000");
                    //Внешнее управление 
                case ProcedureType.Внешнее_Управление:
                    return new Guid("00000007-0000-0000-0000-000000000000");
                    //Отсутствующий должник 
                case ProcedureType.Отсутствующий_Должник:
                    return new Guid("00000008-0000-0000-0000-000000000000");
                    //Реструктуризация долгов 
                case ProcedureType.Реструктуризация_Долгов:
                    return new Guid("00000009-0000-0000-0000-000000000000");
                    //Реализация имущества 
                case ProcedureType.Реализация_Имущества:
                    return new Guid("0000000A-0000-0000-0000-000000000000");
                // Unlisted values share Наблюдение's GUID, so
                // GetProcedureTypeByGuid(ProcedureType.Неизвестно.GetGuid()) returns Наблюдение,
                // not Неизвестно.
                default:
                    return new Guid("00000005-0000-0000-0000-000000000000");
            }
        }

        /// <summary>
        /// Not an extension method, so it is called on the class, for example with the Guid held in
        /// ProcedureInfo.ProcedureType; it matches by exact equality, one constant at a time.
        /// </summary>
        public static ProcedureType GetProcedureTypeByGuid(Guid procedureTypeGuid)
        {
            if (procedureTypeGuid == new Guid("00000005-0000-0000-0000-000000000000"))
                return ProcedureType.Наблюдение;
            if (procedureTypeGuid == new Guid("00000006-0000-0000-0000-000000000000"))
                return ProcedureType.Конкурсное_Производство;
            if (procedureTypeGuid == new Guid("00000007-0000-0000-0000-000000000000"))
                return ProcedureType.Внешнее_Управление;
            if (procedureTypeGuid == new Guid("00000008-0000-0000-0000-000000000000"))
                return ProcedureType.Отсутствующий_Должник;
            if (procedureTypeGuid == new Guid("00000009-0000-0000-0000-000000000000"))
                return ProcedureType.Реструктуризация_Долгов;
            if (procedureTypeGuid == new Guid("0000000A-0000-0000-0000-000000000000"))
                return ProcedureType.Реализация_Имущества;

            // Any GUID that matches none of the six constants falls through to Неизвестно rather
            // than throwing.
            return ProcedureType.Неизвестно;
        }
    }
}
