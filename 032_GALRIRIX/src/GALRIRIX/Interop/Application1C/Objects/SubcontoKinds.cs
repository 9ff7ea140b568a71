using System;
using GALRIRIX.Interop.Application1C.Interfaces;
using SubcontoKindModels;

namespace GALRIRIX.Interop.Application1C.Objects
{
    /// <summary>
    /// Объект SubcontoKinds (видов субконто).
    /// </summary>
    public class SubcontoKinds : BaseObject, ISubcontoKinds
    {
        /// <summary>
        /// Конструктор SubcontoKinds.
        /// </summary>
        /// <param name="parent">
        /// Родительский объект в иерархи объекта 1C.
        /// </param>
        public SubcontoKinds(object parent) : base(parent){}

        /// <summary>
        /// Возвращает количество видов субконто в наборе SubcontoKinds.
        /// </summary>
        /// <returns>
        /// Целое  — количество видов субконто в наборе SubcontoKinds.
        /// </returns>
        public int Count()
        {
            // The value is converted to int whatever numeric type the server returns.
            return Convert.ToInt32(InvokeMethod("Count"));
        }

        /// <summary>
        /// Доступ к элементу набора SubcontoKinds по его порядковому номеру.
        /// </summary>
        /// <param name="index">
        /// Целое  — порядковый номер элемента в наборе SubcontoKinds.
        /// </param>
        /// <returns>
        /// ISubcontoKind (вид субконто).
        /// </returns>
        public ISubcontoKind ValueByIndex(int index)
        {
            // Every call creates a new wrapper, so repeated lookups of the same index give
            // distinct wrapper objects.
            return (ISubcontoKind)new SubcontoKind(this).Update(InvokeMethod("ValueByIndex", index));
        }

        /// <summary>
        /// Доступ к элементу набора SubcontoKinds по идентификатору.
        /// </summary>
        /// <param name="identifier">
        /// Строковое выражение для поиска элементов по идентификатору.
        /// </param>
        /// <returns>
        /// ISubcontoKind (вид субконто).
        /// </returns>
        public ISubcontoKind ValueByIdentifier(string identifier)
        {
            // identifier is passed unchanged; what comes back for an unknown identifier is up to
            // the server.
            return (ISubcontoKind)new SubcontoKind(this).Update(InvokeMethod("ValueByIdentifier", identifier));
        }
    }
}
