using System;

namespace GALRIRIX.SROExpert.Client
{
	/// <summary>
	/// Ссылка на бизнес-объект ППКУ
	/// </summary>
	public class ObjLink
	{
		/// <summary>Id процедуры</summary>
		public long manproc_id;
		/// <summary>Id группы объектов</summary>
		public long group_id;
		/// <summary>Id объекта</summary>
		public long item_id;
		/// <summary>Идентификатор Guid</summary>
		public Guid id;

		/// <summary>
		/// Конструктор по умолчанию
		/// </summary>
		public ObjLink() {}
		/// <summary>
		/// Конструктор по предком и группе
		/// </summary>
		public ObjLink( long ManprocId, long GroupId, long ItemId )
		{
			// The Guid id is left as Guid.Empty when a link is built from the three numeric ids.
			manproc_id = ManprocId;
			group_id   = GroupId;
			item_id    = ItemId;
		}
		/// <summary>
		/// Конструктор по идентификатору
		/// </summary>
		public ObjLink( Guid Id ) { id = Id; }
	}
}
