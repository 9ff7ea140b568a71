namespace GALRIRIX.Economic.Import.CsvUserControl
{
    /// <summary>
    /// Интерфейс делегата для слушания событий применения изменений
    /// </summary>
    public interface IApply
    {
        /// <summary>
        /// Приминенение изменений
        /// </summary>
        void Apply();
        /// <summary>
        /// Сохранение изменений
        /// </summary>
        void Save();
    }
}
