using System;
namespace GALRIRIX.Economic.Subjects.NumberingProcessor
{
  /// <summary>
  /// SimpleNumber that remembers the generation time it is given, where the base class ignores it,
  /// and that holds a previous generation time set by the caller, so subclasses can compare the two
  /// when they build the next number.
  /// </summary>
  public class DateBasedNumber : SimpleNumber
  {

    #region ITemplated Members

    /// <summary>
    /// время, начиняющее с которого обработчик должен советовать свое наименование.
    /// </summary>
    protected DateTime m_GenerationTime;

    public override System.DateTime GenerationTime
    {
      set
      {
        m_GenerationTime = value;
      }
    }
    
    /// <summary>
    /// Set only from outside; until then it is default(DateTime), whose year is 1.
    /// </summary>
    private DateTime _PreviousGenerationTime;
    

    public DateTime PreviousGenerationTime
    {
      get{ return _PreviousGenerationTime; }
      set{  _PreviousGenerationTime=value; }  
    }

    #endregion

    public DateBasedNumber(string pattern) : base(pattern)
    {
    }
	
  }
}
