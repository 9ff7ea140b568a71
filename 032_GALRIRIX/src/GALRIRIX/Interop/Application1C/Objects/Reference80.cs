/*
 * Adapts the catalog reference to iteration over a selection: SelectItems, GetItem and GetAttrib
 * all work through the object returned by CreateSelect, which subclasses may override to build
 * that selection differently.
 */
using System;

namespace GALRIRIX.Interop.Application1C.Objects
{
	using GALRIRIX.Interop.Application1C.Interfaces;

	/// <summary>
	/// Reference for Applcation1C v.8.0
	/// </summary>
	public class Reference80 : Reference
	{
		#region Constructors
		public Reference80(string localName, object parent) : base(parent)
		{
			_localName = localName;
		}
		#endregion

		#region IReference80 Members
		
		/// <summary>
		///  Инициализирует цикл поиска.
		/// </summary>
		/// <param name="Flag">Параметр цикла</param>
		/// <returns>Возвращает 1 при успешной инициализации</returns>
		public override bool SelectItems(bool Flag)
		{
			// Flag is not used; the result is true whenever CreateSelect returns an object.
			return (CreateSelect()!=null);
		}

		public override bool GetItem(bool Flag)
		{
			BaseObject select = CreateSelect();
			// Advances the selection with Next; Flag is not used, and the answer goes through
			// Convert.ToBoolean rather than TypesUtils.
			return Convert.ToBoolean(select.InvokeMethod("Next"));
		}

		public override Object GetAttrib(String NameAttrib)
		{
			BaseObject select = CreateSelect();
			return select.GetProperty(NameAttrib);
		}

		#endregion

		#region Helpers

		public virtual BaseObject CreateSelect()
		{
          string selectName = String.Format("{0}.Выборка",_localName);
			BaseObject res = GetChild(selectName) as BaseObject;
			if (res==null)
			{
				res = new BaseObject(selectName, this);
				res.Update(InvokeMethod("Select"));
			}
			return res;
		}
		#endregion

	}
}
