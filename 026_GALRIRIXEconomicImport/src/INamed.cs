using System;

namespace GALRIRIX.Economic.Import
{
	/// <summary>
	/// An imported item with a name.
	/// </summary>
	public interface INamed
	{
		string Name { get; set; }
	}

	/// <summary>
	/// An imported item with a sequence number.
	/// </summary>
	public interface INumbered
	{
		int Number { get; set; }
	}

	/// <summary>
	/// An imported item with an amount of money.
	/// </summary>
	public interface IQuantifiable
	{
		double Amount { get; set; }
	}

	/// <summary>
	/// An imported item with a date, which may be unknown.
	/// </summary>
	public interface IDated
	{
		DateTime? Date { get; set; }
	}
}
