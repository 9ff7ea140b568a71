using System;

namespace GALRIRIX.Economic.Subjects.NumberingProcessor
{
  /// <summary>
  /// Часто используемые разделы, реализуемые в терминах даты-времени.
  /// </summary>
  public class DateTimeBased : ASimpleSubstringPattern
  {
    /// <summary>
    /// Время, начиняющее с которого обработчик должен советовать свое наименование.
    /// </summary>
    protected DateTime m_GenerationTime;

    #region ITemplated Members

    public override System.DateTime GenerationTime
    {
      set
      {
        m_GenerationTime = value;
      }
    }

    public override string TextToReplace
    {
      get
      {
        // Uses the current culture's default format.
        return m_GenerationTime.ToString();
      }
    }
	

    #endregion

    public DateTimeBased(string pattern) : base(pattern)
    {
    }
	
  }
}
