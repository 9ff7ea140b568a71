/*
 * Supplies lookup items for an enum type. Each member carrying CodeAndDescriptionAttribute becomes
 * an Item that holds its description as display text and its code as the value to compare. The two
 * accessor methods read those values back from the items.
 */
using System;
using System.Collections;
using System.Reflection;
using System.Runtime.Serialization;
using GALRIRIX.Common.DataMap;
using GALRIRIX.Common;

namespace GALRIRIX.Filters.Interface
{
	[Serializable]
	public class EnumLookupSpec : ILookupSpec, ISerializable
	{
		// allow only enums
		Type enum_type;

		public EnumLookupSpec(Type enum_type)
		{
			this.enum_type = enum_type;
		}

		#region ILookupSpec implementation

		/// <summary>
		/// Assumes o is an Item; any other type throws an InvalidCastException.
		/// </summary>
		public object GetMemberToShowInList(object o)
		{
			return ((Item)o).text_to_show;
		}

		public object GetMemberToSelect(object o)
		{
			return ((Item)o).value_to_compare;
		}

		/// <summary>
		/// Members without the attribute are skipped, and only the first matching attribute is
		/// used; an empty description is shown as the label Простой.
		/// </summary>
		public IList PrepareListForCombo(object home)
		{
			ArrayList al = new ArrayList();

			foreach (MemberInfo field in enum_type.GetMembers())
			{
				object[] arr_ca = field.GetCustomAttributes(typeof(CodeAndDescriptionAttribute), true);
				if (arr_ca.Length > 0)
				{
					CodeAndDescriptionAttribute cad = (CodeAndDescriptionAttribute)arr_ca[0];
					string description = cad.Description;

					al.Add(new Item((description.Length != 0) ? description : "Простой", cad.Code));
				}
			}
			return al;
		}

		#endregion
		#region ISerializable implementation

		public void GetObjectData(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
		{
			info.AddValue("enum_type", this.enum_type);
		}

		protected EnumLookupSpec(System.Runtime.Serialization.SerializationInfo info, System.Runtime.Serialization.StreamingContext context)
		{
			enum_type = (Type)info.GetValue("enum_type", typeof(Type));
		}

		#endregion

		#region nested classes
		[Serializable]
		public class Item
		{
			public string text_to_show;
			public object value_to_compare;

			public Item(string title, object val)
			{
				text_to_show = title;
				value_to_compare = val;
			}

			/// <summary>
			/// Reads the description and the code from the attribute on val itself.
			/// </summary>
			public Item(object val)
			{
				text_to_show = CodeAndDescriptionAttribute.GetDescription(val);
				value_to_compare = CodeAndDescriptionAttribute.GetCode(val);
			}
		}
		#endregion

	}
}
