using System;
using System.Collections;
using GALRIRIX.Common;
using GALRIRIX.BLL;
using GALRIRIX.Common.Lists;
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Subjects.Hook
{
  /// <summary>
  /// Passes everything to the wrapped home, but remembers the people and companies added through it
  /// in ChangedSubjects.
  /// </summary>
  public class Home : IHome
  {
    public Home(IHome original_home)
    {
      this.original_home = original_home;
    }
    /// <summary>
    /// Таким способом не нужно определять дублирующие события для всех
    /// методов, которые не модифицируют данные.
    /// </summary>
    internal IHome original_home;

    public INaturalPerson AddNaturalPerson(GALRIRIX.BLL.ITransaction t)
    {
      INaturalPerson s = original_home.AddNaturalPerson(t);
      // The subject is recorded only after the wrapped home has created it; if creation throws,
      // nothing is recorded.
      changed_subjects.Add(s);
      return s;
    }

    public ILegalPerson AddLegalPerson(GALRIRIX.BLL.ITransaction t)
    {
      ILegalPerson s = original_home.AddLegalPerson(t);
      changed_subjects.Add(s);
      return s;
    }

    /// <summary>
    /// Здесь записываются контрагенты, добавленные через этот объект.
    /// </summary>
    private System.Collections.Generic.IList<ISubject> changed_subjects = new System.Collections.Generic.List<ISubject>();
    
    /// <summary>
    /// Контрагенты, добавленные через этот объект.
    /// </summary>
    public System.Collections.Generic.IList<ISubject> ChangedSubjects
    {
      get
      {
        return changed_subjects;
      }
    }
    #region IHome Members


    /// <summary>
    /// Reads and duplicate lookups pass straight through, so the wrapped home keeps the full
    /// collection.
    /// </summary>
    public System.Collections.IList EconomicItems
    {
      get
      {
        return original_home.EconomicItems;
      }
    }

    public GALRIRIX.Economic.Import.IEconomicItem FindDuplicate(GALRIRIX.Economic.Import.IEconomicItem em)
    {
      return original_home.FindDuplicate(em);
    }

    /// <summary>
    /// Без изменения.
    /// </summary>
    public bool UseInitialForDuplicates
    {
      get
      {
        return original_home.UseInitialForDuplicates;
      }
      set
      {
        original_home.UseInitialForDuplicates=value;
      }
    }

    public ITransaction StartTransaction()
    {
      // The transaction belongs to the wrapped home; commit and rollback do not touch
      // ChangedSubjects.
      return original_home.StartTransaction();
    }

    public ITimeProvider TimeProvider
    {
      get
      {
        return original_home.TimeProvider;
      }
    }


		#region IHome members

    public void PreviewRow(PreviewRowBase row)
    {
    }

    #endregion

    #region IHome members

    /// <summary>
    /// A separate list of its own; it is not the wrapped home's AddedItems.
    /// </summary>
    public IList AddedItems
    {
      get { return _Items; }
    }

    private IList _Items = new ArrayList();

    /// <summary>
    /// Здесь реализуются плюшки, типа обработки 
    /// поля цены, отношения к категории пользователя, к сегменту
    /// и прочее и прочее.
    /// </summary>
    public virtual void ChangeFields(IEconomicItem item)
    {
      return;
    }

    #endregion

    #region IHome members

    public IList CustomFields { get { return _CustomFields; } }

    private IList _CustomFields = new ArrayList();

    public virtual ICustomField AddCustomField(IEconomicItem em, string name, string value)
    {
      return null;
    }

    #endregion


    #endregion
  }
}
