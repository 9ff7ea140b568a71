using System;

namespace GALRIRIX.ReportLib
{
	/// <summary>
	/// Interface for generation engine
	/// </summary>
	public interface IEngineFactory
	{
		/// <summary>
		/// Registers an engine associated with defined id
		/// </summary>
		/// <param name="key"></param>
		/// <param name="engineType"></param>
		void Register(string key, Type engineType);
		
		/// <summary>
		/// Produces an engine referenced by the indefied id
		/// </summary>
		/// <param name="key"></param>
		/// <returns></returns>
		IGenerationEngine Produce(string key);
	}
}
