namespace GALRIRIX.Economic.Subjects.NumberingProcessor
{
  /// <summary>
  /// %y%/%nn%-%RETAIL%/RU 
  /// %y% - последние две цифры года (Обязательно два знака.) 
  /// </summary>
  public class ShortYear : DateTimeBased
  {
    public ShortYear()
        : base("%y%")
    {
    }

    public override string TextToReplace
    {
      get
      {
        // Always two digits: 2005 becomes "05".
        return (m_GenerationTime.Year % 100).ToString("00");
      }
    }
  }
}
