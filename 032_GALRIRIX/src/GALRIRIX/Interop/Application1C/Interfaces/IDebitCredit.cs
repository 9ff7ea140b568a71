/// Интерфейсы объектов платформы 1с
/// 
namespace GALRIRIX.Interop.Application1C.Interfaces
{
	public interface IDebitCredit
	{
		IAccount Account{get;}
		/// <summary>
		/// The subconto is selected by its index.
		/// </summary>
		ISubconto Subconto(int Index);
	}
}
