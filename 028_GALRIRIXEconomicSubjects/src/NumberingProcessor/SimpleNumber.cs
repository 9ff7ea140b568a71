/*
 * Sequential counter for a pattern: each replacement advances Number by one step and substitutes
 * the new value.
 */
namespace GALRIRIX.Economic.Subjects.NumberingProcessor
{
  /// <summary>
  /// Класс, выдающий следующий порядковый номер.
  /// </summary>
  public class SimpleNumber : ASimpleSubstringPattern
  {
    public bool Changed
    {
      get { return _Changed; }
    }

    private bool _Changed;

    public int Number
    {
      get{ return _Number; }
      set{  _Number=value; }  
    }

    private int _Number;

    public override string TextToReplace
    {
      // Reading this has a side effect: the number is advanced before it is formatted. With the
      // constructor's Number = 1, the first replacement writes "2", the next writes "3". Process
      // reads it once per matching call.
      get
      {
        BuildNextNumber();
        string result = Number.ToString();
        // Set on the first read and never cleared in this class, so it tells whether any number
        // has been issued by this instance.
        _Changed = true;
        return result;
      }
    }

    protected virtual void BuildNextNumber()
    {
      Number = Number + 1;
    }
    

    public SimpleNumber(string pattern)
      : base(pattern)
    {
      Number = 1;
    }
  }
}
