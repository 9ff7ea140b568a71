namespace GALRIRIX.Economic.Subjects.NumberingProcessor
{
  /// <summary>
  /// Канал рассылки документов. Подставляется адрес почты,
  /// например: "Email" или "Доставка", или "Курьер" и прочее.  
  /// </summary>
  public class DispatchChannel : SimpleSubstringPattern
  {
    public DispatchChannel()
        : base("%s%")
    {
    }

    /// <summary>
    /// Задается код канала.
    /// </summary>
    public string ChannelTxt
    {
      // Write-only; it sets the text that replaces "%s%".
      set { m_TextToReplace = value; }
    }

    /// <summary>
    /// Префикс для данного канала под "Доставку".
    /// </summary>
    public const string PrefixPost = "К";
    
    /// <summary>
    /// Префикс для данного канала под "Факс".
    /// </summary>
    public const string PrefixFax = "ФК";
  }
}
