namespace GALRIRIX.GARTARO.Model.Procedures
{
    /// <summary>
    /// Сведения о субсидиарной ответственности по процедуре (вкладка "Субсидиарка" карточки
    /// процедуры); их поля заполняет диалог, которым карточка их правит.
    /// </summary>
    public class SubsidiaryInfo
    {
    }
}
