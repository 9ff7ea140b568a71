using System;

using GALRIRIX.BLL;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Subjects.Mock;

namespace GALRIRIX.Economic.Subjects.Smart
{
  /// <summary>
  /// Transaction that turns a buffered import item into a real person in the original home.
  /// </summary>
  internal class TransactionBase : TransactionWriter
  {
    protected Home Home { get { return home as Home; } }
    public TransactionBase(Home home) : base(home)
    {
    }

    protected override void  AddItem(GALRIRIX.Economic.Import.IEconomicItem em, ref ITransaction t)
    {
      // Items whose Type can be assigned to ILegalPerson, which includes a Mock Bank, take this
      // branch; anything else is treated as a natural person and must be an INaturalPerson, or the
      // cast below throws.
      if (typeof(ILegalPerson).IsAssignableFrom(em.Type))
      {
        // Создадим ЮЛ 
        ILegalPerson lp = Home.OriginalHome.AddLegalPerson(t);
        // Fields are copied before ChangeFields so that the home's extra field handling sees the
        // imported values; custom fields are prepared after that.
        LegalPersonUtil.CopyFromTo((ILegalPerson)em, lp);
        #region / Увязывание в Home элементов, хранящих объекты и значения /
        Home.OriginalHome.ChangeFields(lp);
        PrepareCustomFields((ICustomFields)lp, Home.OriginalHome);
        #endregion
        home.AddedItems.Add(lp);
      }
      else
      {
        // Создадим ФЛ 
        INaturalPerson np = Home.OriginalHome.AddNaturalPerson(t);
        NaturalPersonUtil.CopyFromTo((INaturalPerson)em, np);
        #region / Увязывание в Home элементов, хранящих объекты и значения /
        Home.OriginalHome.ChangeFields(np);
        PrepareCustomFields((ICustomFields)np, Home.OriginalHome);
        #endregion
        home.AddedItems.Add(np);
      }

    }
    public override void  Rollback()
    {
      // Умоем результирующий список 
     Home.BufferHome.Clear();
    }
  }
}
