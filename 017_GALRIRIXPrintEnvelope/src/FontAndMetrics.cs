/*
 * Keeps a font together with its line height and a table of measured sizes keyed by text, and
 * moves that data to and from a plain text block. Write emits the font attributes, then a
 * brace-delimited block with Height, a key count and, for each key, its length, the raw key text,
 * Width and Height. Read scans name=value lines until the closing brace. When it reaches the key
 * count it hands the same reader to ReadData, which reads each key by its length rather than by
 * line.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Printing;
using System.IO;
using log4net;

namespace GALRIRIX.PrintEnvelope
{
	/// <summary>
	/// Шрифт и все его размеры для печати
	/// </summary>
	class FontAndMetrics
	{
		internal Font Font;
		internal float Height;
		internal Hashtable Values = new Hashtable();

		internal FontAndMetrics(Font font) { Font = font; }

		internal static bool Equal(Font f1, Font f2)
		{
			// Only family, size and boldness are compared; italic, underline and other styles are
			// ignored.
			bool
				b1 = f1.FontFamily.Equals(f2.FontFamily),
				b2 = f1.Size == f2.Size,
				b3 = f1.Bold == f2.Bold;
			return b1 && b2 && b3;
		}

		internal void Write(TextWriter writer)
		{
			writer.WriteLine("Font.Name={0}", Font.Name);
			writer.WriteLine("Font.Size={0}", Font.Size);
			writer.WriteLine("Font.Bold={0}", Font.Bold);
			writer.WriteLine("{");
			writer.WriteLine("Height={0}", Height);
			writer.WriteLine("");
			ArrayList keys = new ArrayList();
			keys.AddRange(Values.Keys);
			// Sorting gives the same output order for the same table, since Hashtable enumeration
			// order is not defined; every key must be a string.
			keys.Sort();
			writer.WriteLine("keys={0}", keys.Count);
			foreach(string key in keys)
			{
				writer.WriteLine("");
				SizeF size = (SizeF)Values[key];
				writer.WriteLine("key.Length={0}", key.Length);
				writer.WriteLine("{0}", key);
				writer.WriteLine("Width={1}", key, size.Width);
				writer.WriteLine("Height={1}", key, size.Height);
			}
			writer.WriteLine("}");
		}

		internal static FontAndMetrics Read(string name, StreamReader reader)
		{
			float height = 0;
			string param = "", value = "";
			string line;
			bool bold = false;
			// Defaults used when the block has no Font.Size or Font.Bold line: 10 points, regular.
			float size = 10;
			Hashtable data = null;
			while((line = reader.ReadLine()) != null)
			{
				if(line.Trim() == "}")
					break;
				if(line.Trim()!="" && ConstPrinterParams.SeparateParam(line,ref param, ref value))
				{
					switch(param)
					{
						case "Font.Bold":
							bold = bool.Parse(value);
							break;
						case "Font.Size":
							size = float.Parse(value);
							break;
						case "Height":
							height = float.Parse(value);
							break;
						case "keys":
							data = ReadData(reader, int.Parse(value));
							break;
					}
				}
			}
			FontStyle fs = bold?FontStyle.Bold:FontStyle.Regular;
			Font font = new Font(name, size, fs);
			FontAndMetrics r = new FontAndMetrics(font);
			r.Height = height;
			if(data!=null)
				r.Values = data;
			return r;
		}

		internal static Hashtable ReadData(StreamReader reader, int keys)
		{
			Hashtable data = new Hashtable();
			if(keys!=0)
			{
				string line;
				string param = "", value = "";
				string key = "";
				float width = 0, height = 0;
				while((line = reader.ReadLine()) != null)
				{
					if(line.Trim()!="" && ConstPrinterParams.SeparateParam(line,ref param, ref value))
					{
						switch(param)
						{
							case "Width":
								width = float.Parse(value);
								break;
							case "Height":
								height = float.Parse(value);
								break;
							case "key.Length":
								if(key!="")
									data[key] = new SizeF(width, height);
								width = 0;
								height = 0;
								int l = int.Parse(value);
								char[] chs = new char[l];
								reader.Read(chs, 0, l);
								key = "";
								foreach(char c in chs)
									key = key + c;
								break;
						}
					}
					// Stops once all but the last key are stored and the last key has a nonzero
					// Width and Height. For keys=3 that is right after the third key's Width and
					// Height lines, which leaves the closing brace for Read to consume.
					if(data.Count >= keys-1 && width!=0 && height!=0)
						break;
				}
				if(key!="")
					data[key] = new SizeF(width, height);
			}
			return data;
		}
	}
}
