/*
 * Reads text attached to enum members through attributes, using reflection, and maps in both
 * directions between an enum value and its code or description. Each forward lookup takes the
 * member or field named by the value, reads its first matching attribute and returns one of its
 * strings. The reverse lookups scan the public fields or members of the enum type and stop at the
 * first one whose attribute text equals the input. DescriptionAttribute's GetDescription(object)
 * reads this class itself, while its Enum overload, list method and reverse method read
 * System.ComponentModel.DescriptionAttribute instead.
 */
using System;
using System.Reflection;

namespace GALRIRIX.Common.DataMap
{
	// decription attribute
	[AttributeUsage( AttributeTargets.All )]
	public class DescriptionAttribute : Attribute
	{
		string _description;

		public DescriptionAttribute(string description)
		{
			_description = description;
		}

		/// <summary>
		/// ct must be a boxed enum value equal to a named member, because that member's name drives
		/// the lookup. The result is an empty string when the member lacks this attribute. An
		/// argument whose static type is an enum binds to the Enum overload below, so this overload
		/// runs only when the argument is typed as object.
		/// </summary>
		static public string GetDescription( object ct )
		{
			MemberInfo [] m = ct.GetType().GetMember( Enum.GetName(ct.GetType(), ct ) );
			if ( m.Length > 0 )
			{
				object [] atrs = m[0].GetCustomAttributes( typeof(DescriptionAttribute), true );

				if ( atrs.Length > 0 )
					return ((DescriptionAttribute)atrs[0])._description;
			}
			return string.Empty;
		}

		/// <summary>
		/// Reads System.ComponentModel.DescriptionAttribute, not this class, and falls back to
		/// ToString. For example, a member named Open that has no such attribute returns "Open".
		/// </summary>
		static public string GetDescription(Enum val)
		{
			FieldInfo fi = val.GetType().GetField(val.ToString());
			System.ComponentModel.DescriptionAttribute[] attributes =
				(System.ComponentModel.DescriptionAttribute[])fi.GetCustomAttributes(typeof(System.ComponentModel.DescriptionAttribute), false);
			if (attributes.Length > 0) return attributes[0].Description; else return val.ToString();
		}

		/// <summary>
		/// Fields of t without a System.ComponentModel description add nothing, so the list can
		/// hold fewer entries than t has members. Entries come in the order GetFields returns the
		/// fields.
		/// </summary>
		static public System.Collections.IList GetDescriptions(System.Type t)
		{
			System.Reflection.FieldInfo[] fi = t.GetFields();
			System.Collections.ArrayList res = new System.Collections.ArrayList();
			foreach (System.Reflection.FieldInfo field in fi)
			{
				System.ComponentModel.DescriptionAttribute[] attributes =
					(System.ComponentModel.DescriptionAttribute[])field.GetCustomAttributes(typeof(System.ComponentModel.DescriptionAttribute), false);
				if (attributes.Length > 0) res.Add( attributes[0].Description );
			}
			return res;
		}

		static public object GetValueByDescription(System.Type t, string description)
		{
			FieldInfo [] fi = t.GetFields();
			// The counter advances once for every public field visited, whether or not it has the
			// attribute. A match found at counter i selects entry i - 1 of Enum.GetValues(t).
			int i = 0;
			foreach (FieldInfo field in fi)
			{
				System.ComponentModel.DescriptionAttribute[] attributes =
					(System.ComponentModel.DescriptionAttribute[])field.GetCustomAttributes(typeof(System.ComponentModel.DescriptionAttribute), false);
				if ( (attributes.Length > 0) && ( attributes[0].Description == description ) )
				{
					return Enum.GetValues(t).GetValue(i - 1);
				}
				i ++;
			}
			// When nothing matches, the result is a boxed int -1, not a value of t.
			return -1;
		}
	}

	// code and description attribute 
	[AttributeUsage( AttributeTargets.All )]
	public class CodeAndDescriptionAttribute : Attribute
	{
		string _code;
		string _description;

		public string Code
		{
			get
			{
				return _code;
			}
		}

		public string Description
		{
			get
			{
				return _description;
			}
		}
		public CodeAndDescriptionAttribute( string code, string description )
		{
			_code = code;
			_description = description;
		}

		/// <summary>
		/// Uses the same lookup as GetDescription(object) but returns the code. The result is an
		/// empty string when the member has no CodeAndDescriptionAttribute.
		/// </summary>
		static public string GetCode( object ct )
		{
			MemberInfo [] m = ct.GetType().GetMember( Enum.GetName(ct.GetType(), ct ) );
			if ( m.Length > 0 )
			{
				object [] atrs = m[0].GetCustomAttributes( typeof(CodeAndDescriptionAttribute), true );

				if ( atrs.Length > 0 )
					return ((CodeAndDescriptionAttribute)atrs[0])._code;
			}
			return string.Empty;
		}

		/// <summary>
		/// Codes are compared with exact, case-sensitive string equality, and the first match wins.
		/// The cast to int needs the field value to unbox as int, as members of an int-based enum
		/// do. A result of -1 means no match, the same value a member equal to -1 would return.
		/// </summary>
		static public int GetValueByCode( System.Type t, string code )
		{
			FieldInfo [] fi = t.GetFields();
			foreach (FieldInfo field in fi)
			{
				CodeAndDescriptionAttribute[] attributes =
					(CodeAndDescriptionAttribute[])field.GetCustomAttributes(typeof(CodeAndDescriptionAttribute), false);
				
				// The attribute is tested first, so GetValue(null) is reached only for fields that
				// carry the attribute.
				if ( (attributes.Length > 0) && ( attributes[0].Code == code ) )
				{
					return (int)field.GetValue(null);
				}
			}
			return -1;
		}

		static public int GetValueByDescription( System.Type t, string description )
		{
			FieldInfo [] fi = t.GetFields();
			foreach (FieldInfo field in fi)
			{
				CodeAndDescriptionAttribute[] attributes =
					(CodeAndDescriptionAttribute[])field.GetCustomAttributes(typeof(CodeAndDescriptionAttribute), false);
				
				if ( (attributes.Length > 0) && ( attributes[0].Description == description ) )
				{
					return (int)field.GetValue(null);
				}
			}
			return -1;
		}

		static public string GetDescription( object ct )
		{
			MemberInfo [] m = ct.GetType().GetMember( Enum.GetName(ct.GetType(), ct ) );
			if ( m.Length > 0 )
			{
				object [] atrs = m[0].GetCustomAttributes( typeof(CodeAndDescriptionAttribute), true );

				if ( atrs.Length > 0 )
					return ((CodeAndDescriptionAttribute)atrs[0])._description;
			}
			return string.Empty;
		}

		/// <summary>
		/// Walks every public member of typeEnum, methods included, although only members that
		/// carry the attribute can match. The first match in reflection order wins, so when codes
		/// are duplicated only one of their descriptions is returned.
		/// </summary>
		static public string GetDescriptionByCode( string code, System.Type typeEnum )
		{
			System.Reflection.MemberInfo[] mi = typeEnum.GetMembers();
			foreach (System.Reflection.MemberInfo m in mi)
			{
				object[] atrs = m.GetCustomAttributes(typeof(CodeAndDescriptionAttribute), true);
				if ((atrs.Length > 0) && (((CodeAndDescriptionAttribute)atrs[0]).Code == code))
					return ((CodeAndDescriptionAttribute)atrs[0]).Description;
			}
			return string.Empty;
		}

		/// <summary>
		/// The inverse of GetDescriptionByCode, with the same first-match rule. It returns an empty
		/// string when no description matches.
		/// </summary>
		static public string GetCodeByDescription( string description, System.Type typeEnum )
		{
			System.Reflection.MemberInfo[] mi = typeEnum.GetMembers();
			foreach (System.Reflection.MemberInfo m in mi)
			{
				object[] atrs = m.GetCustomAttributes(typeof(CodeAndDescriptionAttribute), true);
				if ((atrs.Length > 0) && (((CodeAndDescriptionAttribute)atrs[0]).Description == description))
					return ((CodeAndDescriptionAttribute)atrs[0]).Code;
			}
			return string.Empty;
		}

		/// <summary>
		/// Lists the descriptions of all public members that carry the attribute, in reflection
		/// order. GetCodes below gathers the codes the same way.
		/// </summary>
		static public System.Collections.ArrayList GetDescriptions( System.Type typeEnum )
		{
			System.Reflection.MemberInfo[] mi = typeEnum.GetMembers();
			System.Collections.ArrayList res = new System.Collections.ArrayList();

			foreach (System.Reflection.MemberInfo m in mi)
			{
				object[] atrs = m.GetCustomAttributes(typeof(CodeAndDescriptionAttribute), true);
				if (atrs.Length > 0) res.Add( ((CodeAndDescriptionAttribute)atrs[0]).Description );
			}

			return res;
		}

		static public System.Collections.ArrayList GetCodes( System.Type typeEnum )
		{
			System.Reflection.MemberInfo[] mi = typeEnum.GetMembers();
			System.Collections.ArrayList res = new System.Collections.ArrayList();

			foreach (System.Reflection.MemberInfo m in mi)
			{
				object[] atrs = m.GetCustomAttributes(typeof(CodeAndDescriptionAttribute), true);
				if (atrs.Length > 0) res.Add( ((CodeAndDescriptionAttribute)atrs[0]).Code );
			}

			return res;
		}
	}

	// compare variant attribute 
	[AttributeUsage( AttributeTargets.All )]
	public class CompareVariant : Attribute
	{
		string _description;
		string _name;

		string _whereCondition;
		string _formatParameterValue;

		public CompareVariant(string name, string description, string whereCondition, string formatParameterValue)
		{
			_name = name;
			_description = description;
			_whereCondition = whereCondition;
			_formatParameterValue = formatParameterValue;
		}

		/// <summary>
		/// This constructor leaves the format string null, so GetFormatParameterValue returns null
		/// for members declared with it.
		/// </summary>
		public CompareVariant(string name, string description, string whereCondition)
		{
			_name = name;
			_description = description;
			_whereCondition = whereCondition;
		}
		
		static public string GetName( object cv )
		{
			MemberInfo [] m = cv.GetType().GetMember( Enum.GetName(cv.GetType(), cv ) );
			if ( m.Length > 0 )
			{
				object [] atrs = m[0].GetCustomAttributes( typeof(CompareVariant), true );

				if ( atrs.Length > 0 )
					return ((CompareVariant)atrs[0])._name;
			}
			return string.Empty;
		}

		static public string GetDescription( object cv )
		{
			MemberInfo [] m = cv.GetType().GetMember( Enum.GetName(cv.GetType(), cv ) );
			if ( m.Length > 0 )
			{
				object [] atrs = m[0].GetCustomAttributes( typeof(CompareVariant), true );

				if ( atrs.Length > 0 )
					return ((CompareVariant)atrs[0])._description;
			}
			return string.Empty;
		}

		/// <summary>
		/// Unlike GetName and GetDescription, a missing attribute yields null here and in
		/// GetFormatParameterValue, not an empty string.
		/// </summary>
		static public string GetWhereCondition( object cv )
		{
			MemberInfo [] m = cv.GetType().GetMember( Enum.GetName(cv.GetType(), cv ) );
			if ( m.Length > 0 )
			{
				object [] atrs = m[0].GetCustomAttributes( typeof(CompareVariant), true );

				if ( atrs.Length > 0 )
					return ((CompareVariant)atrs[0])._whereCondition;
			}
			return null;
		}

		static public string GetFormatParameterValue( object cv )
		{
			MemberInfo [] m = cv.GetType().GetMember( Enum.GetName(cv.GetType(), cv ) );
			if ( m.Length > 0 )
			{
				object [] atrs = m[0].GetCustomAttributes( typeof(CompareVariant), true );

				if ( atrs.Length > 0 )
					return ((CompareVariant)atrs[0])._formatParameterValue;
			}
			return null;
		}
	}
}
