namespace GALRIRIX.Economic.Subjects.NumberingProcessor
{
  /// <summary>
  /// Класс, реализующий интерфейс ITemplated простейшим способом: 
  /// текстовая подстановка вместо имеющейся подстроки (если таковая 
  /// имеется (в этом случае возвращается true). Если подстрока не
  /// содержится в шаблоне, то возвращается false.
  /// </summary>
  public abstract class ASimpleSubstringPattern : ITemplated
  {
    /// <summary>
    /// Шаблон для замены.
    /// </summary>
    string m_pattern;

    /// <summary>
    /// Возвращает шаблон, заменяющий подстроку.
    /// </summary>
    public abstract string TextToReplace { get; }


    public ASimpleSubstringPattern(string pattern)
    {
      m_pattern = pattern;
    }

    #region ITemplated Members

    /// <summary>
    /// Ignored by default; subclasses that depend on the time override it.
    /// </summary>
    public virtual System.DateTime GenerationTime
    {
      set
      {
        // as is
      }
    }

    public bool Process(ref string templated_number)
    {
      // Every occurrence is replaced, and TextToReplace is read once. Returns false when the
      // pattern is absent. A null number throws.
      if (!templated_number.Contains(m_pattern)) return false;
      templated_number = templated_number.Replace(m_pattern, this.TextToReplace);
      return true;
    }

		
    #endregion
  }
}
