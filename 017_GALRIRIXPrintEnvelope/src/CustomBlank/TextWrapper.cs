using System;
using System.Collections;
using System.Drawing;

namespace GALRIRIX.PrintEnvelope.CustomBlank
{
	/// <summary>
	/// Summary description for TextWrap.
	/// </summary>
	public class TextWrapper : IDisposable
	{
		public void Dispose()
		{
			FreeFont();
		}

		private void FreeFont()
		{
			// Free font
			if( font != null )
			{
				font.Dispose();
				font = null;
			}
		}

		/* Members */
		string text = string.Empty;
		float precision = 0.1f;
		IFieldSpecification field;
		IPrinter printer;
		Font	font = null;

		/* Properties */
		public Font Font
		{
			get { return font; }
		}

		Hashtable lines = new Hashtable();
		public Hashtable Lines
		{
			get { return lines; }
			set { lines = value; }
		}

		/* Constructor */
		public TextWrapper( string text, float precision, IFieldSpecification field, IPrinter printer )
		{
			this.text = text;
			this.precision = precision;
			this.field = field;
			this.printer = printer;
		}

		/* Life */
		public void Wrap ( WrapType type )
		{
			if ( text == string.Empty ) return;

			float fontSize = field.MaxFontHeight;
			bool exit = false;
			ArrayList locations = new ArrayList();

			// Filling locations array
			foreach ( ITextLineLocation textLocation in field.NormalLocation.Lines )
			{
				if ( textLocation.Enabled )
					locations.Add( textLocation );
			}

			#region Wrap

			// Цикл, в котором будет выполняется разбиение
			// на строки с разными настройками шрифта
			while ( !exit )
			{
				// PreWrap rewrites text in place, so every pass sees the already normalised text;
				// running it again only collapses the double spaces it adds back after commas and
				// dots.
				PreWrap( type );

				// Разбивает текст на блоки (слова, буквы или строки)
				Queue blocks = new Queue();
				switch ( type )
				{
					case WrapType.Word:
						blocks = new Queue( text.Split( ' ' ) );
						break;
					case WrapType.Char:
						blocks = new Queue( text.ToCharArray() );
						break;
					case WrapType.Line:
						blocks = new Queue ( text.Split( '\n' ) );
						break;
				}

				// The font from the previous pass is freed before a smaller one replaces it, so
				// only the last font stays alive and Dispose frees that one.
				FreeFont();

				// Создаем шрифт
                font = GetFont(field.FontName, fontSize, field.Bold, field.Italic);

				// Выравнивание по строкам
				lines = Align( blocks, locations, type );

				// Пробуем другие настройки шрифта
				fontSize -= precision;

				if ( 
					blocks.Count == 0 // Строк для разбиения уже не осталось
					)
				{
					exit = true;
				}

				// Once the size drops below the minimum, extra lines are added ahead of the normal
				// ones and the size resets to maximum. This happens only once, because after the
				// first retry the location count equals extra plus normal.
				if ( fontSize < field.MinFontHeight ) // Не вышло разбить на строки
				{
					// Если это была блочная линия, то не добавляем
					if ( field.ExtraLocation.Lines.Count > 0 && // Предотвращяет зацикливание
						(locations.Count != field.ExtraLocation.Lines.Count + field.NormalLocation.Lines.Count) &&
						blocks.Count != 0 // Условие - если строк было слишком мало в блоке,то такую картину не надо разбивать больше и необходимо напечатать так как есть
                        )
					{
						// Добавляем дополнительные поля в начало
						locations = new ArrayList ( field.ExtraLocation.Lines );
						locations.AddRange( field.NormalLocation.Lines );
						fontSize = field.MaxFontHeight;
						// и пробуем еще раз
					}
					else // Не получилось
					{
						// Out of sizes: the blocks still left are forced into lines at the
						// smallest size, even if they overflow the field width.
						exit = true;

						if ( type == WrapType.Line )
						{
							int i = 0;
							if ( lines.Count > 0 )
							{
								ArrayList locationsKeys = new ArrayList(lines.Keys);
								ITextLineLocation t = null;
								i = -1;
								foreach ( ITextLineLocation k in locationsKeys )
								{
									int ki = field.NormalLocation.Lines.IndexOf( k );
									if ( ki > i ) { i = ki; t = k; }
								}
								// Filling starts after the last normal line already placed, or on
								// it while it is empty; with none placed, at the first normal line.
								if ( t == null || (string)lines[t] != string.Empty )
								{
									// (если это не дополнительная строка)
									i++;
								}
							}

							while ( blocks.Count > 0 )
							{
								if ( i >= field.NormalLocation.Lines.Count )
									break;

                                // Line mode places one leftover block per normal line and drops
                                // whatever is left once the normal lines run out.
                                ITextLineLocation nl = field.NormalLocation.Lines[i] as ITextLineLocation;
								if ( !lines.ContainsKey( nl ) )
								{
									lines.Add( nl, string.Empty );
								}

								string line = (string)lines[nl];
								line +=  " " + blocks.Dequeue().ToString();
								lines[nl] = line.Trim();
								if ( i < field.NormalLocation.Lines.Count )
									i++;
							}
						}
						else
						{
							// Если строк еще не хватает, то добавляем их
							while ( blocks.Count > 0 )
							{
								if ( lines.Count == 0 )
								{
									lines.Add( field.NormalLocation.Lines[0], string.Empty );
								}

								int i = 0;
								// Finds the first normal line that is still empty, or the last
								// normal line if none is.
								while ( i < field.NormalLocation.Lines.Count - 1
									&& (string)lines[field.NormalLocation.Lines[i]]
									!= string.Empty )
								{
									i++;
								}

								string line = (string)lines[field.NormalLocation.Lines[i]];
								line +=  " " + blocks.Dequeue().ToString();
								lines[field.NormalLocation.Lines[i]] = line.Trim();
							}
						}
					}
				}
			} // while

			#endregion // Wrap
		}


		/// <summary>
		/// Вставляет пробелы после знаков препинания и обрезает концы
		/// </summary>
		/// <param name="type"></param>
		private void PreWrap( WrapType type )
		{
			switch ( type )
			{
				case WrapType.Word:
				case WrapType.Char:
					// In word and char modes a CRLF becomes a space. A lone LF is left in place.
					text = text.Replace("\r\n", " ");
					text = text.Replace(",", ", ").Replace(".",". ");

					while ( text.IndexOf("  ") != -1 )
					{
						text = text.Replace("  ", " ");
					}
					break;

				case WrapType.Line:
					// In line mode CRLF is cut to LF so that the split on '\n' in Wrap yields one
					// block per line.
					text = text.Replace("\r\n", "\n");
					text = text.Replace(",", ", ").Replace(".", ". ").Trim();
					while ( text.IndexOf("  ") != -1 )
					{
						text = text.Replace("  ", " ");
					}
					break;
			}
		}

		/// <summary>
		/// Fills each location in order with as many blocks as fit within its Length at the current
		/// font. Blocks that do not fit stay in the queue for the caller to check.
		/// </summary>
		private Hashtable Align ( Queue bloks, IList textLocations, WrapType wrap )
		{
			bool line = wrap == WrapType.Line;
			Hashtable locations = new Hashtable();

			// Выравнивание в поля
			foreach ( ITextLineLocation textLocation in textLocations )
			{
				if ( textLocation.Enabled == false ) continue;

				string blokLine = string.Empty;

				while ( bloks.Count != 0 )
				{
					if (  printer.MeasureString(
						GetLine ( blokLine, bloks.Peek().ToString(), wrap ), font ).Width < textLocation.Length )
					{
						blokLine = GetLine ( blokLine, bloks.Dequeue().ToString(), wrap );
						// Word and char modes keep adding to the same line. Line mode puts at most
						// one block on each location.
						if ( line == false ) continue;
						break;
					}
					else
					{
						if ( line == false ) break;
						else return locations;
					}
				}
				locations.Add ( textLocation, blokLine );
			}

			return locations;
		}

		/// <summary>
		/// Char mode joins blocks with no separator. Other modes put exactly one space between
		/// words, for example "a" and " b " give "a b".
		/// </summary>
		private string GetLine ( string l, string r, WrapType wrap )
		{
			if ( wrap == WrapType.Char )
				return l + r;

			if ( l == string.Empty )
				return r.Trim();

			if ( l[l.Length - 1] != ' ' )
				return l + " " + r.Trim();

			return l + r.Trim();
		}

		/// <summary>
		/// If both bold and italic are set the style is combined, otherwise the later flag wins.
		/// The size is in millimetres, not points.
		/// </summary>
		private Font GetFont( string fontName, float size, bool bold, bool italic )
		{
			FontStyle fontStyle = FontStyle.Regular;
			if ( bold == true )
			{
				fontStyle = FontStyle.Bold;
			}
			if ( italic == true )
			{
				fontStyle = FontStyle.Italic;
			}

			if ( bold == true && italic == true )
			{
				fontStyle = FontStyle.Bold | FontStyle.Italic;
			}

			Font font = new Font(
				fontName, size, fontStyle, GraphicsUnit.Millimeter );

			return font;
		}
	}
}
