using System.Windows.Forms;

namespace GALRIRIX.BLL
{
    /// <summary>
    /// Заготовка интерфейса для объектов, способных регистрироваться в списках 
    /// по Обновлению/Удалению объектов заданного типа
    /// см. TransactionForCollectionLists
    /// </summary>
    public interface ITransactionForCollectionLists
    {
        void RegisterList(BLLList list);
    }
}
namespace GALRIRIX.BLL.Interface
{
    /// <summary>
    /// Специализированный интерфейс для удаляемых в транзакции объектов
    /// </summary>
    public interface ITransaction
    {
        void Commit();
        void Rollback();
    }


    /// <summary>
    /// Интерфейс для удаляемых объектов
    /// </summary>
    public interface IDeleteable
    {
        void Delete();
    }

    /// <summary>
    /// Обертка, предоставляющая внешний доступ к возможностям удаления объектов
    /// </summary>
    public interface IDeleteableRoot
    {
        void Delete(ITransaction transaction);
    }

    /// <summary>
    /// Обертка для реализации функционала транзакционного редактирования
    /// </summary>
    public interface IEditeableRoot
    {
        void StartEdit(ITransaction transaction);
    }

    /// <summary>
    /// Интерфейс для сравнения объектов
    /// </summary>
    public interface IEntityComparable
    {
        /// <summary>
        /// проверка на тождественность объектов
        /// Важно! Метод предназначен для сравнения объектов, имеющих одинаковый тип, если типы не совпали, то возвращается false
        /// </summary>
        /// <param name="o">другой объект для сравнения</param>
        /// <returns>true, если идентвчны по всем полям</returns>
        bool IsTheSame(IEntityComparable o);
    }
}
