namespace GALRIRIX.Common.UI.Grids
{
	/// <summary>
	/// Вид группировки грида: его имя (имя набора настроек) и колонка первого уровня группировки.
	/// </summary>
	public class GroupingInfo
	{
		public readonly string Name;
		public readonly string Column;

		public GroupingInfo(string name, string column)
		{
			Name = name;
			Column = column;
		}

		public override string ToString()
		{
			return Name;
		}
	}
}
