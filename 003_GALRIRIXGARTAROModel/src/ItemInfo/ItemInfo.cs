namespace GALRIRIX.GARTARO.Model.ItemInfo
{
    /// <summary>
    /// Строка списка объектов залога в карточке требования кредитора.
    /// </summary>
    public class ItemInfo
    {
        public int Номер { get; set; }
        public string Наименование { get; set; }
        public string Группа { get; set; }
        public decimal Сумма { get; set; }
        public string Описание { get; set; }
    }
}
