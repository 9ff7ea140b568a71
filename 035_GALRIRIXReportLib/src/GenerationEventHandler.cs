using System;

namespace GALRIRIX.ReportLib
{
	/// <summary>
	/// For VS.NET 2002 and greater, the preferred method for an
	/// object's event delegate is to pass object sender and
	/// another object derived from EventArgs.
	/// <para>If you are using Visual Studio 2002 and greater and you
	/// want to create an IDE friendly control, make sure you follow
	/// this format.
	/// </para>
	/// </summary>
	public delegate void GenerationEventHandler(object sender, GenerationEventArgs e);
}
