/*
 * Runs several template processors over one number string in turn, passing the generation time on
 * to each of them.
 */
using System.Collections.Generic;

namespace GALRIRIX.Economic.Subjects.NumberingProcessor
{
  public class Complex : ITemplated
  {
    /// <summary>
    /// Коллекция обработчиков.
    /// </summary>
    protected IEnumerable<ITemplated> m_Processors;

    #region ITemplated Members

    public virtual System.DateTime GenerationTime
    {
      set
      {
        // m_Processors is never assigned in this class, so a subclass must set it first, otherwise
        // this loop throws.
        foreach(ITemplated item in m_Processors)
        {
          item.GenerationTime = value;
        }
      }
    }

    public virtual bool Process(ref string templated_number)
    {
      bool result = false;
      foreach(ITemplated item in m_Processors)
      {
        // Processors run in enumeration order, and each one sees the string as the previous one
        // left it.
        item.Process(ref templated_number);
      }
      // Always false, whatever the processors did; callers cannot learn from it whether anything
      // was replaced.
      return result;
    }

    #endregion
  }
}
