using System;
using System.IO;
using System.Reflection;
using System.Runtime.InteropServices;

namespace GALRIRIX.Interop.Application1C
{
	/// <summary>
	/// There is no COM here: a ProgID names the class of the program whose ProgId attribute or
	/// full name fits, looked up in the loaded assemblies and then in the program's folder.
	/// </summary>
	internal static class ProgIdTypes
	{
		public static Type GetTypeFromProgID(string progId)
		{
			foreach (Assembly assembly in AppDomain.CurrentDomain.GetAssemblies())
			{
				Type type = Find(assembly, progId);
				if (type != null) return type;
			}
			foreach (string file in Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory, "*.dll"))
			{
				try
				{
					Type type = Find(Assembly.LoadFrom(file), progId);
					if (type != null) return type;
				}
				catch (BadImageFormatException) { }
				catch (FileLoadException) { }
			}
			return null;
		}

		private static Type Find(Assembly assembly, string progId)
		{
			Type[] types;
			try { types = assembly.GetExportedTypes(); }
			catch (Exception) { return null; }
			foreach (Type type in types)
			{
				ProgIdAttribute attribute = (ProgIdAttribute)Attribute.GetCustomAttribute(type, typeof(ProgIdAttribute), false);
				if (string.Equals(attribute != null ? attribute.Value : type.FullName, progId, StringComparison.OrdinalIgnoreCase))
					return type;
			}
			return null;
		}
	}
}
