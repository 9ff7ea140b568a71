/*
 * Import home that buffers incoming persons in a fresh Mock Home and writes them into the real
 * home through its TransactionBase. Additions go to the buffer, and the duplicate flag reads and
 * writes the real home. The HomeWriter base keeps both homes.
 */
using GALRIRIX.BLL;
using GALRIRIX.Common;
using GALRIRIX.Common.Lists;

using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Subjects.Mock;

namespace GALRIRIX.Economic.Subjects.Smart
{
  /// <summary>
  /// Возвращает ссылки на EconomicItem, заполненные свойствами SmartID
  /// </summary>
  public class Home: HomeWriter, IHome
  {
    /// <summary>
    /// Генератор идентификаторов для порции файла, что импортируется сейчас.
    /// </summary>
    public static IDgenerator CIDgenerator;

    public Home(IHome original_home) : base(original_home, new Mock.Home())
    {
    }

    public Home(IHome original_home, IChecker checker): 
      base(original_home, new Mock.Home(), checker)
    {
    }
    
    public IHome OriginalHome
    {
      get
      {
        // Read with as, so it yields null if the wrapped home is not an IHome.
        return original_home as IHome;
      }
    }

    public Mock.Home BufferHome
    {
      get
      {
        return buffer_home as Mock.Home;
      }
    }

    public override ITransaction StartTransaction()
    {
      // Hands out the Smart transaction, which copies buffered items into OriginalHome when it
      // adds them.
      return new TransactionBase(this);
    }

    public INaturalPerson AddNaturalPerson(GALRIRIX.BLL.ITransaction t)
    {
      // The item goes into the buffer only; it reaches the real home through the transaction's
      // AddItem.
      return BufferHome.AddNaturalPerson(t);
    }

    public ILegalPerson AddLegalPerson(GALRIRIX.BLL.ITransaction t)
    {
      return BufferHome.AddLegalPerson(t);
    }

    public bool UseInitialForDuplicates
    {
      get
      {
        return OriginalHome.UseInitialForDuplicates;
      }
      set
      {
        OriginalHome.UseInitialForDuplicates=value;
      }
    }
  }
}
