/*
 * Declares a disposable set of named sources that are fetched by index and can have default column
 * parsers prepared.
 */
using System;
using System.Collections;

namespace GALRIRIX.Economic.Import
{
	public interface ISourceBatch : IDisposable
	{
		IEnumerable GetSourceNames();
		ISource GetSource(int i);
		string SourceTitle { get; }
		bool WantChooseFirstLine { get; }
		void PrepareColumnParsersByDefault(ISource s, SettingsBase settings);
	}
}
