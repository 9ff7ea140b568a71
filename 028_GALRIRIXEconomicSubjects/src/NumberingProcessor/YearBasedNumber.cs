/*
 * Counter that restarts at 1 whenever the generation year differs from the previous generation
 * year.
 */
namespace GALRIRIX.Economic.Subjects.NumberingProcessor
{
  public class YearBasedNumber : DateBasedNumber
  {
    public YearBasedNumber(string pattern)
        : base(pattern)
    {
    }

    protected override void BuildNextNumber()
    {
      // Example: previous time in 2023 and current in 2024 gives 1; both in 2024 with Number 7
      // gives 8. PreviousGenerationTime is not updated here, so the caller must move it forward,
      // or every number in a new year stays 1.
      if (this.PreviousGenerationTime.Year != this.m_GenerationTime.Year)
      {
        this.Number = 1;
      }
      else
      {
        this.Number = this.Number + 1;
      }
    }
  }
}
