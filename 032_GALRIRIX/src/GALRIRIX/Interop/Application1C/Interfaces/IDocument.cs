using System;

namespace GALRIRIX.Interop.Application1C.Interfaces
{
	/// <summary>
	/// Document of the 1C platform with its lines and its accounting operation.
	/// </summary>
	public interface IDocument : IBaseObject
	{
		string DocNum{get;set;}
		DateTime DocDate{get;set;}
		IOperation Operation{get;}

		string Kind();
		string KindPresent();
		bool IsTransacted();
		IDocument CurrentDocument();
		double Total(string NameAttrib);
		bool FindDocument(IDocument Document);
		bool FindByNum(string Number, DateTime Date);
		object GetAttrib(string Name);
		void SetAttrib(string Name, object Value);
		bool SelectLines();
		bool GetLine();
	}
}
