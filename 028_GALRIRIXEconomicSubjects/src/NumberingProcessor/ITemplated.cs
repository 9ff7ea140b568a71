namespace GALRIRIX.Economic.Subjects.NumberingProcessor
{
  /// <summary>
  /// Обработчик шаблона номера: подставляет свое значение вместо своей подстроки.
  /// </summary>
  public interface ITemplated
  {
    /// <summary>
    /// Время, на которое формируется номер.
    /// </summary>
    System.DateTime GenerationTime { set; }

    /// <summary>
    /// Возвращает true, если шаблон содержал подстроку обработчика.
    /// </summary>
    bool Process(ref string templated_number);
  }
}
