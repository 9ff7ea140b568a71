/*
 * Replaces "%Y%" with the full year of the generation time.
 */
namespace GALRIRIX.Economic.Subjects.NumberingProcessor
{
  public class Year : DateTimeBased
  {
    public Year()
        : base("%Y%")
    {
    }
    public override string TextToReplace
    {
      get
      {
        // Not padded: 2024 gives "2024", but year 5 would give "5".
        return m_GenerationTime.Year.ToString();
      }
    }
  }
}
