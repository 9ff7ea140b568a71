namespace GALRIRIX.Economic.Subjects.NumberingProcessor
{
  /// <summary>
  /// Регион рассылки документов 
  /// подставляется код Республики: "RU", "KZ"  
  /// </summary>
  public class Province : SimpleSubstringPattern
  {
    public Province()
        : base("%r%")
    {
    }

    /// <summary>
    /// Задается код Провинции.
    /// </summary>
    public string ProvinceTxt
    {
      // Write-only; it sets the text that replaces "%r%".
      set { m_TextToReplace = value; }
    }
  }
}
