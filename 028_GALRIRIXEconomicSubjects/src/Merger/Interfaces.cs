using System.Windows.Forms;

namespace GALRIRIX.Economic.Subjects.Merger
{
	/// <summary>
	/// Проверка значения контрола, введенного в редакторе конфликта.
	/// </summary>
	public delegate void ValidateControl(Control c);

	/// <summary>
	/// Шаг пути к полю объекта: свойство Name, при Index - элемент списка; IsNull - значение,
	/// которым заполняется пустой шаг.
	/// </summary>
	public interface ITreeChild
	{
		string Name { get; }
		int? Index { get; }
		object IsNull { get; }
		bool Nullable { get; }
	}

	/// <summary>
	/// Формат поля ввода в редакторе конфликта.
	/// </summary>
	public interface IFormatTextBox
	{
		int? Length { get; }
		bool? ReadOnly { get; }
		ValidateControl ValidateFunc { get; }
	}
}
