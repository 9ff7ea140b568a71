using System;
using System.Collections;
using System.Globalization;
using System.IO;
using System.Reflection;
using System.Text;
using System.Text.RegularExpressions;

namespace GALRIRIX.UDoc.Reportf
{
	/// <summary>
	/// Names a property for report templates: a template reaches it as Object.Name.
	/// </summary>
	[AttributeUsage(AttributeTargets.Property | AttributeTargets.Field)]
	public class PropertyAttribute : Attribute
	{
		public readonly string Name;
		public readonly string Title;
		public readonly string Description;

		public PropertyAttribute(string name, string title, string description)
		{
			Name = name;
			Title = title;
			Description = description;
		}
	}

	/// <summary>
	/// What a template sees: the named properties of the objects added and the methods of the
	/// function sets added.
	/// </summary>
	public class Store
	{
		internal readonly Hashtable Values = new Hashtable();
		internal readonly ArrayList Functions = new ArrayList();

		/// <summary>
		/// Each property of obj marked with PropertyAttribute becomes a top-level name.
		/// </summary>
		public void AddObject(object obj)
		{
			foreach (PropertyInfo p in obj.GetType().GetProperties(BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance))
				foreach (PropertyAttribute a in p.GetCustomAttributes(typeof(PropertyAttribute), true))
					Values[a.Name] = p.GetValue(obj, null);
		}

		public void AddFunctions(object functions)
		{
			Functions.Add(functions);
		}
	}

	public interface IContext
	{
		object GetValue(string path);
		object Call(string function, object[] args);
	}

	/// <summary>
	/// Resolves dotted paths: the first name from the loop variables or the store, each next one
	/// as a named (or plain) property of the value before.
	/// </summary>
	public class Context : IContext
	{
		private readonly Store m_Store;
		private readonly Context m_Parent;
		private readonly string m_Name;
		private readonly object m_Value;

		public Context(Store store)
		{
			m_Store = store;
		}

		internal Context(Context parent, string name, object value)
		{
			m_Store = parent.m_Store;
			m_Parent = parent;
			m_Name = name;
			m_Value = value;
		}

		private object GetRoot(string name)
		{
			for (Context c = this; c.m_Parent != null; c = c.m_Parent)
				if (c.m_Name == name)
					return c.m_Value;
			if (!m_Store.Values.ContainsKey(name))
				throw new ArgumentException("Неизвестное имя в шаблоне: " + name);
			return m_Store.Values[name];
		}

		public object GetValue(string path)
		{
			string[] names = path.Split('.');
			object value = GetRoot(names[0]);
			for (int i = 1; i < names.Length && value != null; i++)
				value = GetMember(value, names[i]);
			return value;
		}

		private static object GetMember(object obj, string name)
		{
			PropertyInfo plain = null;
			foreach (PropertyInfo p in obj.GetType().GetProperties())
			{
				foreach (PropertyAttribute a in p.GetCustomAttributes(typeof(PropertyAttribute), true))
					if (a.Name == name)
						return p.GetValue(obj, null);
				if (p.Name == name && p.GetIndexParameters().Length == 0)
					plain = p;
			}
			if (plain == null)
				throw new ArgumentException("У объекта " + obj.GetType().Name + " нет свойства " + name);
			return plain.GetValue(obj, null);
		}

		public object Call(string function, object[] args)
		{
			foreach (object set in m_Store.Functions)
			{
				MethodInfo m = set.GetType().GetMethod(function);
				if (m != null && m.GetParameters().Length == args.Length)
					return m.Invoke(set, args);
			}
			throw new ArgumentException("Неизвестная функция в шаблоне: " + function);
		}
	}

	/// <summary>
	/// Functions every template may call: Format(value, "format") and Date(value).
	/// </summary>
	public class StandartFunctions
	{
		public string Format(object value, string format)
		{
			IFormattable f = value as IFormattable;
			return f != null ? f.ToString(format, CultureInfo.GetCultureInfo("ru-RU")) : Convert.ToString(value);
		}

		public string Date(object value)
		{
			return value is DateTime ? GALRIRIX.Common.StringUtil.FormatDate((DateTime)value) : "";
		}
	}

	/// <summary>
	/// Fills an RTF template. Marks in the text: &lt;&lt;Path&gt;&gt; puts a value,
	/// &lt;&lt;Function(Path, "text")&gt;&gt; the result of a function, and
	/// &lt;&lt;foreach Name in Path&gt;&gt; ... &lt;&lt;end&gt;&gt; repeats the part between
	/// for each element of a list, with Name standing for the element.
	/// </summary>
	public static class Engine
	{
		private static readonly Regex Mark = new Regex("<<(.*?)>>", RegexOptions.Singleline);
		private static readonly Regex Foreach = new Regex(@"^\s*foreach\s+(\w+)\s+in\s+([\w.]+)\s*$");
		private static readonly Regex Function = new Regex(@"^\s*(\w+)\s*\((.*)\)\s*$");

		public static void Do(Stream template, IContext context, Stream output)
		{
			Encoding encoding = Encoding.GetEncoding(1251);
			string text = new StreamReader(template, encoding).ReadToEnd();
			string[] parts = Mark.Split(text);
			StringBuilder result = new StringBuilder();
			int i = 0;
			Render(parts, ref i, (Context)context, result);
			if (i < parts.Length)
				throw new FormatException("Лишний <<end>> в шаблоне");
			byte[] bytes = encoding.GetBytes(result.ToString());
			output.Write(bytes, 0, bytes.Length);
			output.Flush();
		}

		/// <summary>
		/// Even parts are text, odd parts are marks. Stops after the "end" that closes a block.
		/// </summary>
		private static void Render(string[] parts, ref int i, Context context, StringBuilder result)
		{
			for (; i < parts.Length; i++)
			{
				if (i % 2 == 0)
				{
					result.Append(parts[i]);
					continue;
				}
				string mark = parts[i].Trim();
				if (mark == "end")
					return;
				Match loop = Foreach.Match(mark);
				if (!loop.Success)
				{
					result.Append(Escape(Evaluate(mark, context)));
					continue;
				}
				int start = ++i;
				IEnumerable items = context.GetValue(loop.Groups[2].Value) as IEnumerable;
				bool any = false;
				if (items != null)
					foreach (object item in items)
					{
						i = start;
						Render(parts, ref i, new Context(context, loop.Groups[1].Value, item), result);
						any = true;
					}
				if (!any)
					Render(parts, ref i, context, new StringBuilder());
				if (i >= parts.Length)
					throw new FormatException("Нет <<end>> для <<" + mark + ">>");
			}
		}

		private static string Evaluate(string mark, IContext context)
		{
			Match call = Function.Match(mark);
			if (!call.Success)
				return Convert.ToString(context.GetValue(mark));
			ArrayList args = new ArrayList();
			foreach (Match arg in Regex.Matches(call.Groups[2].Value, "\"([^\"]*)\"|([\\w.]+)"))
				args.Add(arg.Groups[1].Success ? arg.Groups[1].Value : context.GetValue(arg.Groups[2].Value));
			return Convert.ToString(context.Call(call.Groups[1].Value, args.ToArray()));
		}

		/// <summary>
		/// RTF text: the control characters escaped, other than ASCII as \uN?.
		/// </summary>
		private static string Escape(string value)
		{
			StringBuilder s = new StringBuilder();
			foreach (char c in value)
			{
				if (c == '\\' || c == '{' || c == '}')
					s.Append('\\').Append(c);
				else if (c == '\n')
					s.Append("\\par ");
				else if (c > 127)
					s.Append("\\u").Append((int)(short)c).Append('?');
				else if (c != '\r')
					s.Append(c);
			}
			return s.ToString();
		}
	}
}
