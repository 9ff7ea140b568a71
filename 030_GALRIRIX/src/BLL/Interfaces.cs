using System.Collections;
using GALRIRIX.Common;

namespace GALRIRIX.BLL
{
    /// <summary>
    /// Транзакция хранилища объектов: фиксация, откат и предупреждения, собранные при фиксации
    /// </summary>
    public interface ITransaction : GALRIRIX.BLL.Interface.ITransaction
    {
        IEnumerable Warnings { get; }
    }

    /// <summary>
    /// Объект, изменения которого входят в транзакцию
    /// </summary>
    public interface IEditable
    {
        void StartEdit(ITransaction transaction);
    }

    /// <summary>
    /// Хранилище объектов: открывает транзакции и знает текущее время
    /// </summary>
    public interface IHome
    {
        ITransaction StartTransaction();
        ITimeProvider TimeProvider { get; }
    }
}
