using System;

namespace GALRIRIX.Common
{
	/// <summary>
	/// A control that checks its own input: it hangs the handler on its change events and marks
	/// its bad values in the context.
	/// </summary>
	public interface IValidateable
	{
		void InitializeValidation(EventHandler handler);
		void ValidateControls(ValidationContext context);
	}

	/// <summary>
	/// Source of the current time.
	/// </summary>
	public interface ITimeProvider
	{
		DateTime Now { get; }
	}

	/// <summary>
	/// Builds the text of a progress message when it is shown.
	/// </summary>
	public interface IMessageBuilder
	{
		string MessageText { get; }
	}

	/// <summary>
	/// Turns an object into another one that stands for it.
	/// </summary>
	public interface IWrapper
	{
		object Wrap(object o);
	}

	/// <summary>
	/// A long process that reports its progress through ProgressEvent.
	/// </summary>
	public interface ILongProcess
	{
		void Do();
		event ProgressHandler ProgressEvent;
	}

	/// <summary>
	/// An item that names its own type.
	/// </summary>
	public interface ITypedList
	{
		Type Type { get; }
	}
}
