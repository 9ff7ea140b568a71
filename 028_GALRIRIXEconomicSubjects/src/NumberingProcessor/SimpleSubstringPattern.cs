namespace GALRIRIX.Economic.Subjects.NumberingProcessor
{
  /// <summary>
  /// Подставляемый текст задается свойством TextToReplace.
  /// </summary>
  public class SimpleSubstringPattern : ASimpleSubstringPattern
  {
    override public string TextToReplace
    {
      get
      {
        return m_TextToReplace;
      }
    }
    /// <summary>
    /// Заменяющий текст.
    /// </summary>
    protected string m_TextToReplace = "";

    public SimpleSubstringPattern(string pattern)
      : base(pattern)
    {
    }
  }
}
