/*
 * Holds the hard-coded default layouts for two printable blanks, an envelope and a notification
 * form, and brings stored custom blanks back in line with them. GetEnvelopePage and GetNotifyPage
 * each build a fresh page of named fields, each field carrying a font range, a color and lists of
 * positioned text lines. BuildEnvelopeBlank and BuildNotifyBlank wrap such pages in a sized
 * CustomBlankTemplate. NormalizeBlank builds a template of the matching type, pairs each stored
 * page with the template page at the same index, matches fields by exact Name and rewrites the
 * stored page's field list in template order, with the private help methods doing the matching.
 */
using System.Collections;
using System.Collections.Generic;
using System.Drawing;

using GALRIRIX.Commons;

namespace GALRIRIX.PrintEnvelope.CustomBlank
{
	/// <summary>
	/// Static-only factory: the private constructor blocks instances, so every member is reached
	/// through the type name.
	/// </summary>
	public class Templates
	{
		/// <summary>
		/// Page count of two, the same number of pages BuildNotifyBlank adds and NormalizeBlank
		/// requests for envelopes through BuildEnvelopeBlank( 2 ).
		/// </summary>
		public const int COUNT_PAGES = 2;

		#region Colors
		/// <summary>
		/// Shared colors for groups of fields. NormalizeBlank copies a template field's Color onto
		/// the matching stored field, so changing one of these values recolors every stored blank
		/// the next time it is normalized. FromArgb with three arguments gives a fully opaque
		/// color. This one is used by «Отметки отправителя» on both pages and by «Особые отметки»
		/// on the envelope.
		/// </summary>
		private static Color SenderMarksColor = Color.FromArgb( 200, 200, 0 );
		/// <summary>
		/// Used for the outgoing number, weight, fee and amount fields and for every bank,
		/// passport, tax and registration field on both pages.
		/// </summary>
		private static Color ExtraFieldColor  = Color.FromArgb( 0, 255, 0 );
		/// <summary>
		/// Used by every PostIndexSpecification built here: one on the envelope page and two on the
		/// notify page.
		/// </summary>
		private static Color PostIndexColor   = Color.FromArgb( 0, 204, 0 );
		/// <summary>
		/// Same RGB value as SenderMarksColor but held in its own field, so the post office lines
		/// can be recolored without touching the sender marks.
		/// </summary>
		private static Color PostOfficeColor  = Color.FromArgb( 200, 200, 0 );
		#endregion

		/// <summary>
		/// Private and empty, so the class cannot be instantiated; all members are static.
		/// </summary>
		private Templates()
		{
		}

		#region GetEnvelopePage
		/// <summary>
		/// Builds one envelope page from scratch. Every call makes new FieldSpecification and
		/// TextLineLocation objects, which matters because NormalizeBlank sets Enabled to false on
		/// template fields it hands over, and BuildEnvelopeBlank adds one call's result per page.
		/// The order of the AddField calls becomes the field order of every normalized envelope
		/// page. Each Name is the key NormalizeBlank matches stored fields by. Renaming a field
		/// here drops stored fields with the old name on normalization unless they are flagged
		/// IsCloned, and the renamed field is then added disabled.
		/// </summary>
		public static PageSpecification GetEnvelopePage()
		{
			PageSpecification page = new PageSpecification();

			// Two locals reused for every field and line below. Each block reassigns them to new
			// objects before use, so no line or field object is shared between fields.
			FieldSpecification fs;
			TextLineLocation   tll;

			// строки «Кому»
			fs = new FieldSpecification();
			// Bold addressee lines with a font height range of 3 to 5. Fields below use the same
			// range unless noted.
			fs.Enabled        = true;
			fs.FontName       = "Verdana";
			fs.MaxFontHeight  = 5;
			fs.MinFontHeight  = 3;
			fs.Bold           = true;
			fs.Color          = Color.FromArgb( 0, 0, 255 );
			fs.Name           = "строки «Кому»";

			// The first two lines end at the same right edge: 85 + 64.5 = 149.5 and 77.5 + 72 =
			// 149.5, inside the 162-wide envelope.
			tll = new TextLineLocation();
			tll.Enabled = true;
			tll.Length  = 64.5F;
			tll.X       = 85F;
			tll.Y       = 50.5F;
			fs.NormalLocation.Add( tll );

			tll = new TextLineLocation();
			tll.Enabled = true;
			tll.Length  = 72F;
			tll.X       = 77.5F;
			tll.Y       = 57F;
			fs.NormalLocation.Add( tll );

			// The third and fourth lines sit at X = 10 on the same rows as the first two (Y = 50.5
			// and 57) and leave Enabled at its default instead of setting it.
			tll = new TextLineLocation();
			tll.Length  = 60;
			tll.X       = 10;
			tll.Y       = 50.5F;
			fs.NormalLocation.Add( tll );

			tll = new TextLineLocation();
			tll.Length  = 60;
			tll.X       = 10;
			tll.Y       = 57;
			fs.NormalLocation.Add( tll );

			// доп. строка «Кому»
			tll = new TextLineLocation();
			// Single extra line above the normal ones at Y = 44, with the same X and Length as the
			// second normal line.
			tll.Enabled = true;
			tll.Length  = 72F;
			tll.X       = 77.5F;
			tll.Y       = 44F;
			fs.ExtraLocation.Add( tll );

			page.AddField( fs );

			// строки «Куда»
			fs = new FieldSpecification();
			// Destination lines step down through Y = 70, 76.5, 83 and 90.5, and all four end at
			// 149.5 like the addressee lines.
			fs.Enabled        = true;
			fs.FontName       = "Verdana";
			fs.MaxFontHeight  = 5;
			fs.MinFontHeight  = 3;
			fs.Color          = Color.FromArgb( 0, 192, 255 );
			fs.Name           = "строки «Куда»";

			tll = new TextLineLocation();
			tll.Enabled = true;
			tll.Length  = 64.5F;
			tll.X       = 85F;
			tll.Y       = 70;
			fs.NormalLocation.Add( tll );

			tll = new TextLineLocation();
			tll.Enabled = true;
			tll.Length  = 72;
			tll.X       = 77.5F;
			tll.Y       = 76.5F;
			fs.NormalLocation.Add( tll );

			tll = new TextLineLocation();
			tll.Enabled = true;
			tll.Length  = 72;
			tll.X       = 77.5F;
			tll.Y       = 83;
			fs.NormalLocation.Add( tll );

			tll = new TextLineLocation();
			tll.Enabled = true;
			tll.Length  = 72;
			tll.X       = 77.5F;
			tll.Y       = 90.5F;
			fs.NormalLocation.Add( tll );

			// доп. строка «Куда»
			tll = new TextLineLocation();
			// Extra destination line on the left at X = 10, Y = 83, with Enabled left at its
			// default.
			tll.Length  = 60;
			tll.X       = 10;
			tll.Y       = 83;
			fs.ExtraLocation.Add( tll );

			page.AddField( fs );

			// Телефон получателя
			fs = new FieldSpecification();
			// Recipient phone sits between the addressee and destination rows at Y = 63.5, with
			// the same X and Length as the first addressee line.
			fs.Enabled        = true;
			fs.FontName       = "Verdana";
			fs.MaxFontHeight  = 5;
			fs.MinFontHeight  = 3;
			fs.Color          = Color.FromArgb( 0, 100, 255 );
			fs.Name           = "Телефон получателя";

			tll = new TextLineLocation();
			tll.Enabled = true;
			tll.Length  = 64.5F;
			tll.X       = 85F;
			tll.Y       = 63.5F;
			fs.NormalLocation.Add( tll );

			page.AddField( fs );

			// Индекс места назначения
			fs = new FieldSpecification();
			// Destination index uses a larger 5 to 7 range; its line runs from X = 78 to 112.5 at
			// Y = 95.5.
			fs.Enabled        = true;
			fs.FontName       = "Verdana";
			fs.MaxFontHeight  = 7;
			fs.MinFontHeight  = 5;
			fs.Color          = Color.FromArgb( 204, 51, 204 );
			fs.Name           = "Индекс места назначения";

			tll = new TextLineLocation();
			tll.Enabled = true;
			tll.Length  = 34.5F;
			tll.X       = 78F;
			tll.Y       = 95.5F;
			fs.NormalLocation.Add( tll );

			page.AddField( fs );

			// Индекс для машинной обработки
			PostIndexSpecification post_index;

			// The PostIndexSpecification is added to the page like any other field. Its Min and
			// Max heights are both 11, so its height is fixed rather than ranged.
			post_index            = new PostIndexSpecification();
			post_index.Enabled    = true;
			post_index.FontName   = "Verdana";
			post_index.MaxFontHeight = 11;
			post_index.MinFontHeight = 11;
			post_index.Color     = Templates.PostIndexColor;
			post_index.Name       = "Индекс для машинной обработки";

			// Machine index line runs from X = 19.7 to 70.7 at Y = 99.5, low on the 114-high
			// envelope.
			tll = new TextLineLocation();
			tll.Enabled = true;
			tll.Length  = 51;
			tll.X       = 19.7F;
			tll.Y       = 99.5F;
			post_index.NormalLocation.Add( tll );

			page.AddField( post_index );

			// строки «От кого»
			fs = new FieldSpecification();
			fs.Enabled        = true;
			fs.FontName       = "Verdana";
			fs.MaxFontHeight  = 5;
			fs.MinFontHeight  = 3;
			fs.Color          = Color.FromArgb( 128, 0, 0 );
			fs.Name           = "строки «От кого»";

			tll = new TextLineLocation();
			tll.Enabled = true;
			tll.Length  = 30;
			tll.X       = 17;
			tll.Y       = 5;
			fs.NormalLocation.Add( tll );

			tll = new TextLineLocation();
			tll.Length  = 10;
			tll.X       = 5;
			tll.Y       = 0;
			fs.NormalLocation.Add( tll );

			tll = new TextLineLocation();
			tll.Length  = 10;
			tll.X       = 5;
			tll.Y       = 6;
			fs.NormalLocation.Add( tll );

			tll = new TextLineLocation();
			tll.Length  = 10;
			tll.X       = 5;
			tll.Y       = 12;
			fs.NormalLocation.Add( tll );

			// доп. строка «От кого»
			tll = new TextLineLocation();
			// Extra sender line directly above the first, at Y = 0 with the same X and Length.
			tll.Enabled = true;
			tll.Length  = 30;
			tll.X       = 17;
			tll.Y       = 0;
			fs.ExtraLocation.Add( tll );

			page.AddField( fs );

			// строки «Откуда»
			fs = new FieldSpecification();
			// Origin lines: the first three end at 72.5 (17 + 55.5 and 5 + 67.5). The fourth stops
			// at 40.5 (5 + 35.5), leaving room for the origin index, which starts at X = 42, Y =
			// 39.
			fs.Enabled        = true;
			fs.FontName       = "Verdana";
			fs.MaxFontHeight  = 5;
			fs.MinFontHeight  = 3;
			fs.Color          = Color.FromArgb( 255, 0, 0 );
			fs.Name           = "строки «Откуда»";

			tll = new TextLineLocation();
			tll.Enabled = true;
			tll.Length  = 55.5F;
			tll.X       = 17;
			tll.Y       = 18;
			fs.NormalLocation.Add( tll );


			tll = new TextLineLocation();
			tll.Enabled = true;
			tll.Length  = 67.5F;
			tll.X       = 5;
			tll.Y       = 24.5F;
			fs.NormalLocation.Add( tll );


			tll = new TextLineLocation();
			tll.Enabled = true;
			tll.Length  = 67.5F;
			tll.X       = 5;
			tll.Y       = 31.5F;
			fs.NormalLocation.Add( tll );

			tll = new TextLineLocation();
			tll.Enabled = true;
			tll.Length  = 35.5F;
			tll.X       = 5;
			tll.Y       = 38;
			fs.NormalLocation.Add( tll );

			// доп. строка «Откуда»
			tll = new TextLineLocation();
			// Extra origin line at X = 75, Y = 11.5, with Enabled left at its default.
			tll.Length  = 35.5F;
			tll.X       = 75;
			tll.Y       = 11.5F;
			fs.ExtraLocation.Add( tll );

			page.AddField( fs );

			// Телефон отправителя
			fs = new FieldSpecification();
			// Sender phone at Y = 11.5 spans 17 to 72.5, the same span as the first origin line.
			fs.Enabled        = true;
			fs.FontName       = "Verdana";
			fs.MaxFontHeight  = 5;
			fs.MinFontHeight  = 3;
			fs.Color          = Color.FromArgb( 190, 0, 0 );
			fs.Name           = "Телефон отправителя";

			tll = new TextLineLocation();
			tll.Enabled = true;
			tll.Length  = 55.5F;
			tll.X       = 17;
			tll.Y       = 11.5F;
			fs.NormalLocation.Add( tll );

			page.AddField( fs );

			// Индекс места отправления
			fs = new FieldSpecification();
			// Origin index uses a 3 to 4 range, smaller than the destination index's 5 to 7.
			fs.Enabled        = true;
			fs.FontName       = "Verdana";
			fs.MaxFontHeight  = 4;
			fs.MinFontHeight  = 3;
			fs.Color          = Color.FromArgb( 204, 51, 204 );
			fs.Name           = "Индекс места отправления";

			tll = new TextLineLocation();
			tll.Enabled = true;
			tll.Length  = 30;
			tll.X       = 42;
			tll.Y       = 39;
			fs.NormalLocation.Add( tll );

			page.AddField( fs );

			// Исходящий номер
			fs = new FieldSpecification();
			// Outgoing number on the right half at X = 77, Y = 5, running to 137.
			fs.Enabled        = true;
			fs.FontName       = "Verdana";
			fs.MaxFontHeight  = 5;
			fs.MinFontHeight  = 3;
			fs.Color          = Templates.ExtraFieldColor;
			fs.Name           = "Исходящий номер";

			tll = new TextLineLocation();
			tll.Enabled = true;
			tll.Length  = 60;
			tll.X       = 77;
			tll.Y       = 5;
			fs.NormalLocation.Add( tll );

			page.AddField( fs );

			// Отметки отправителя
			fs = new FieldSpecification();
			// Sender marks fill the left column under the sender block. Four lines run from Y =
			// 50.5 to 70 in steps of 6.5, each from X = 5 to 72.5, and an extra line sits at Y =
			// 44.
			fs.Enabled      = true;
			fs.FontName     = "Verdana";
			fs.MaxFontHeight = 5;
			fs.MinFontHeight = 3;
			fs.Color          = Templates.SenderMarksColor;
			fs.Name           = "Отметки отправителя";

			tll = new TextLineLocation();
			tll.Enabled = true;
			tll.Length  = 67.5F;
			tll.X       = 5;
			tll.Y       = 50.5F;
			fs.NormalLocation.Add( tll );

			tll = new TextLineLocation();
			tll.Enabled = true;
			tll.Length  = 67.5F;
			tll.X       = 5;
			tll.Y       = 57;
			fs.NormalLocation.Add( tll );

			tll = new TextLineLocation();
			tll.Enabled = true;
			tll.Length  = 67.5F;
			tll.X       = 5;
			tll.Y       = 63.5F;
			fs.NormalLocation.Add( tll );

			tll = new TextLineLocation();
			tll.Enabled = true;
			tll.Length  = 67.5F;
			tll.X       = 5;
			tll.Y       = 70;
			fs.NormalLocation.Add( tll );

			// 2-я строка «Отметки отправителя»
			tll = new TextLineLocation();
			tll.Enabled = true;
			tll.Length  = 67.5F;
			tll.X       = 5;
			tll.Y       = 44;
			fs.ExtraLocation.Add( tll );

			page.AddField( fs );

			// Почтампт
			fs = new FieldSpecification();
			// Post office lines continue the same 6.5 step at Y = 76.5 and 83, with the same span
			// as the sender marks.
			fs.Enabled        = true;
			fs.FontName       = "Verdana";
			fs.MaxFontHeight  = 5;
			fs.MinFontHeight  = 3;
			fs.Color          = Templates.PostOfficeColor;
			fs.Name           = "Почтампт";

			tll = new TextLineLocation();
			tll.Enabled = true;
			tll.Length  = 67.5F;
			tll.X       = 5;
			tll.Y       = 76.5F;
			fs.NormalLocation.Add( tll );

			tll = new TextLineLocation();
			tll.Enabled = true;
			tll.Length  = 67.5F;
			tll.X       = 5;
			tll.Y       = 83;
			fs.NormalLocation.Add( tll );

			page.AddField( fs );

			// Вес
			fs = new FieldSpecification();
			// Weight and the following fee field share the row Y = 11.5: weight spans 84 to 104
			// and the fee 110 to 130.
			fs.Enabled        = true;
			fs.FontName       = "Verdana";
			fs.MaxFontHeight  = 5;
			fs.MinFontHeight  = 3;
			fs.Color          = Templates.ExtraFieldColor;
			fs.Name           = "Вес";

			tll = new TextLineLocation();
			tll.Enabled = true;
			tll.Length  = 20;
			tll.X       = 84;
			tll.Y       = 11.5F;
			fs.NormalLocation.Add( tll );

			page.AddField( fs );

			// Плата за пересылку
			fs = new FieldSpecification();
			fs.Enabled        = true;
			fs.FontName       = "Verdana";
			fs.MaxFontHeight  = 5;
			fs.MinFontHeight  = 3;
			fs.Color          = Templates.ExtraFieldColor;
			fs.Name           = "Плата за пересылку";

			tll = new TextLineLocation();
			tll.Enabled = true;
			tll.Length  = 20;
			tll.X       = 110;
			tll.Y       = 11.5F;
			fs.NormalLocation.Add( tll );

			page.AddField( fs );

			// Особые отметки
			fs = new FieldSpecification();
			// Special marks have a normal line at Y = 5 and an extra line at Y = 0, both from X =
			// 50 to 72.5.
			fs.Enabled      = true;
			fs.FontName     = "Verdana";
			fs.MaxFontHeight = 5;
			fs.MinFontHeight = 3;
			fs.Color          = Templates.SenderMarksColor;
			fs.Name           = "Особые отметки";

			tll = new TextLineLocation();
			tll.Enabled = true;
			tll.Length  = 22.5F;
			tll.X       = 50;
			tll.Y       = 5;
			fs.NormalLocation.Add( tll );

			// Доп. строка «Особые отметки»
			tll = new TextLineLocation();
			tll.Enabled = true;
			tll.Length  = 22.5F;
			tll.X       = 50;
			tll.Y       = 0;
			fs.ExtraLocation.Add( tll );

			page.AddField( fs );

			// Сумма объявленной ценности
			fs = new FieldSpecification();
			// Declared value and the payment amount below stack at Y = 18 and 24.5 on the right
			// half, both from X = 77 to 137.
			fs.Enabled        = true;
			fs.FontName       = "Verdana";
			fs.MaxFontHeight  = 5;
			fs.MinFontHeight  = 3;
			fs.Color          = Templates.ExtraFieldColor;
			fs.Name           = "Сумма объявленной ценности";

				tll = new TextLineLocation();
				tll.Enabled = true;
				tll.Length  = 60;
				tll.X       = 77;
				tll.Y       = 18;
				fs.NormalLocation.Add( tll );

			page.AddField( fs );

			//  Сумма наложенного платежа
			fs = new FieldSpecification();
			fs.Enabled        = true;
			fs.FontName       = "Verdana";
			fs.MaxFontHeight  = 5;
			fs.MinFontHeight  = 3;
			fs.Color          = Templates.ExtraFieldColor;
			fs.Name           = "Сумма наложенного платежа";

				tll = new TextLineLocation();
				tll.Enabled = true;
				tll.Length  = 60;
				tll.X       = 77;
				tll.Y       = 24.5F;
				fs.NormalLocation.Add( tll );

			page.AddField( fs );

			// Номер документа
			fs = new FieldSpecification();
			// Document numbers are bold blue like the addressee lines. The Name, in its plural
			// form, is the matching key, not the comment above it.
			fs.Enabled        = true;
			fs.FontName       = "Verdana";
			fs.MaxFontHeight  = 5;
			fs.MinFontHeight  = 3;
			fs.Bold           = true;
			fs.Color          = Color.FromArgb( 0, 0, 255 );
			fs.Name           = "Номера документов";

				tll = new TextLineLocation();
				tll.Enabled = true;
				tll.Length  = 60;
				tll.X       = 77;
				tll.Y       = 24.5F;
				fs.NormalLocation.Add( tll );

			page.AddField( fs );


			// Расчетный счет отправителя
			fs = new FieldSpecification();
			// The ten bank detail fields that follow are all built disabled with a fixed height of
			// 6 and one shared line at X = 70, Y = 5. They still go through AddField, so
			// NormalizeBlank can match stored fields of the same name and keep them in this order.
			fs.Enabled        = false;
			fs.FontName       = "Verdana";
			fs.MaxFontHeight  = 6;
			fs.MinFontHeight  = 6;
			fs.Color          = Templates.ExtraFieldColor;
			fs.Name           = "Расчетный счет отправителя";

				tll = new TextLineLocation();
				tll.Enabled = true;
				tll.Length  = 67.5F;
				tll.X       = 70;
				tll.Y       = 5;
				fs.NormalLocation.Add( tll );

			page.AddField( fs );

			// Название банка отправителя
			fs = new FieldSpecification();
			fs.Enabled        = false;
			fs.FontName       = "Verdana";
			fs.MaxFontHeight  = 6;
			fs.MinFontHeight  = 6;
			fs.Color          = Templates.ExtraFieldColor;
			fs.Name           = "Название банка отправителя";

				tll = new TextLineLocation();
				tll.Enabled = true;
				tll.Length  = 67.5F;
				tll.X       = 70;
				tll.Y       = 5;
				fs.NormalLocation.Add( tll );

			page.AddField( fs );

			// БИК отправителя
			fs = new FieldSpecification();
			fs.Enabled        = false;
			fs.FontName       = "Verdana";
			fs.MaxFontHeight  = 6;
			fs.MinFontHeight  = 6;
			fs.Color          = Templates.ExtraFieldColor;
			fs.Name           = "БИК отправителя";

				tll = new TextLineLocation();
				tll.Enabled = true;
				tll.Length  = 67.5F;
				tll.X       = 70;
				tll.Y       = 5;
				fs.NormalLocation.Add( tll );

			page.AddField( fs );

			// К/с отправителя
			fs = new FieldSpecification();
			fs.Enabled        = false;
			fs.FontName       = "Verdana";
			fs.MaxFontHeight  = 6;
			fs.MinFontHeight  = 6;
			fs.Color          = Templates.ExtraFieldColor;
			fs.Name           = "К/с отправителя";

				tll = new TextLineLocation();
				tll.Enabled = true;
				tll.Length  = 67.5F;
				tll.X       = 70;
				tll.Y       = 5;
				fs.NormalLocation.Add( tll );

			page.AddField( fs );

			// Название РКЦ отправителя
			fs = new FieldSpecification();
			fs.Enabled        = false;
			fs.FontName       = "Verdana";
			fs.MaxFontHeight  = 6;
			fs.MinFontHeight  = 6;
			fs.Color          = Templates.ExtraFieldColor;
			fs.Name           = "Название РКЦ отправителя";

				tll = new TextLineLocation();
				tll.Enabled = true;
				tll.Length  = 67.5F;
				tll.X       = 70;
				tll.Y       = 5;
				fs.NormalLocation.Add( tll );

			page.AddField( fs );

			// Расчетный счет получателя
			fs = new FieldSpecification();
			fs.Enabled        = false;
			fs.FontName       = "Verdana";
			fs.MaxFontHeight  = 6;
			fs.MinFontHeight  = 6;
			fs.Color          = Templates.ExtraFieldColor;
			fs.Name           = "Расчетный счет получателя";

				tll = new TextLineLocation();
				tll.Enabled = true;
				tll.Length  = 67.5F;
				tll.X       = 70;
				tll.Y       = 5;
				fs.NormalLocation.Add( tll );

			page.AddField( fs );

			// Название банка получателя
			fs = new FieldSpecification();
			fs.Enabled        = false;
			fs.FontName       = "Verdana";
			fs.MaxFontHeight  = 6;
			fs.MinFontHeight  = 6;
			fs.Color          = Templates.ExtraFieldColor;
			fs.Name           = "Название банка получателя";

				tll = new TextLineLocation();
				tll.Enabled = true;
				tll.Length  = 67.5F;
				tll.X       = 70;
				tll.Y       = 5;
				fs.NormalLocation.Add( tll );

			page.AddField( fs );

			// БИК получателя
			fs = new FieldSpecification();
			fs.Enabled        = false;
			fs.FontName       = "Verdana";
			fs.MaxFontHeight  = 6;
			fs.MinFontHeight  = 6;
			fs.Color          = Templates.ExtraFieldColor;
			fs.Name           = "БИК получателя";

				tll = new TextLineLocation();
				tll.Enabled = true;
				tll.Length  = 67.5F;
				tll.X       = 70;
				tll.Y       = 5;
				fs.NormalLocation.Add( tll );

			page.AddField( fs );

			// К/с получателя
			fs = new FieldSpecification();
			fs.Enabled        = false;
			fs.FontName       = "Verdana";
			fs.MaxFontHeight  = 6;
			fs.MinFontHeight  = 6;
			fs.Color          = Templates.ExtraFieldColor;
			fs.Name           = "К/с получателя";

				tll = new TextLineLocation();
				tll.Enabled = true;
				tll.Length  = 67.5F;
				tll.X       = 70;
				tll.Y       = 5;
				fs.NormalLocation.Add( tll );

			page.AddField( fs );

			// Название РКЦ получателя
			fs = new FieldSpecification();
			fs.Enabled        = false;
			fs.FontName       = "Verdana";
			fs.MaxFontHeight  = 6;
			fs.MinFontHeight  = 6;
			fs.Color          = Templates.ExtraFieldColor;
			fs.Name           = "Название РКЦ получателя";

				tll = new TextLineLocation();
				tll.Enabled = true;
				tll.Length  = 67.5F;
				tll.X       = 70;
				tll.Y       = 5;
				fs.NormalLocation.Add( tll );

			page.AddField( fs );

			// Дата выдачи паспорта отправителя
			fs = new FieldSpecification();
			// The passport, tax and registration fields from here to the end are disabled, use the
			// 3 to 5 range and share one line at X = 77, Y = 24.5.
			fs.Enabled        = false;
			fs.FontName       = "Verdana";
			fs.MaxFontHeight  = 5;
			fs.MinFontHeight  = 3;
			fs.Color          = Templates.ExtraFieldColor;
			fs.Name           = "Дата выдачи паспорта отправителя";

				tll = new TextLineLocation();
				tll.Enabled = true;
				tll.Length  = 60;
				tll.X       = 77;
				tll.Y       = 24.5F;
				fs.NormalLocation.Add( tll );

			page.AddField( fs );

			// Номер паспорта отправителя
			fs = new FieldSpecification();
			fs.Enabled        = false;
			fs.FontName       = "Verdana";
			fs.MaxFontHeight  = 5;
			fs.MinFontHeight  = 3;
			fs.Color          = Templates.ExtraFieldColor;
			fs.Name           = "Номер паспорта отправителя";

				tll = new TextLineLocation();
				tll.Enabled = true;
				tll.Length  = 60;
				tll.X       = 77;
				tll.Y       = 24.5F;
				fs.NormalLocation.Add( tll );

			page.AddField( fs );

			// Серия паспорта отправителя
			fs = new FieldSpecification();
			fs.Enabled        = false;
			fs.FontName       = "Verdana";
			fs.MaxFontHeight  = 5;
			fs.MinFontHeight  = 3;
			fs.Color          = Templates.ExtraFieldColor;
			fs.Name           = "Серия паспорта отправителя";

				tll = new TextLineLocation();
				tll.Enabled = true;
				tll.Length  = 60;
				tll.X       = 77;
				tll.Y       = 24.5F;
				fs.NormalLocation.Add( tll );

			page.AddField( fs );

			// Где выдан паспорт отправителя
			fs = new FieldSpecification();
			fs.Enabled        = false;
			fs.FontName       = "Verdana";
			fs.MaxFontHeight  = 5;
			fs.MinFontHeight  = 3;
			fs.Color          = Templates.ExtraFieldColor;
			fs.Name           = "Где выдан паспорт отправителя";

				tll = new TextLineLocation();
				tll.Enabled = true;
				tll.Length  = 60;
				tll.X       = 77;
				tll.Y       = 24.5F;
				fs.NormalLocation.Add( tll );

			page.AddField( fs );

			// Дата выдачи паспорта получателя
			fs = new FieldSpecification();
			fs.Enabled        = false;
			fs.FontName       = "Verdana";
			fs.MaxFontHeight  = 5;
			fs.MinFontHeight  = 3;
			fs.Color          = Templates.ExtraFieldColor;
			fs.Name           = "Дата выдачи паспорта получателя";

				tll = new TextLineLocation();
				tll.Enabled = true;
				tll.Length  = 60;
				tll.X       = 77;
				tll.Y       = 24.5F;
				fs.NormalLocation.Add( tll );

			page.AddField( fs );

			// Номер паспорта получателя
			fs = new FieldSpecification();
			fs.Enabled        = false;
			fs.FontName       = "Verdana";
			fs.MaxFontHeight  = 5;
			fs.MinFontHeight  = 3;
			fs.Color          = Templates.ExtraFieldColor;
			fs.Name           = "Номер паспорта получателя";

				tll = new TextLineLocation();
				tll.Enabled = true;
				tll.Length  = 60;
				tll.X       = 77;
				tll.Y       = 24.5F;
				fs.NormalLocation.Add( tll );

			page.AddField( fs );

			// Серия паспорта получателя
			fs = new FieldSpecification();
			fs.Enabled        = false;
			fs.FontName       = "Verdana";
			fs.MaxFontHeight  = 5;
			fs.MinFontHeight  = 3;
			fs.Color          = Templates.ExtraFieldColor;
			fs.Name           = "Серия паспорта получателя";

				tll = new TextLineLocation();
				tll.Enabled = true;
				tll.Length  = 60;
				tll.X       = 77;
				tll.Y       = 24.5F;
				fs.NormalLocation.Add( tll );

			page.AddField( fs );

			// Где выдан паспорт получателя
			fs = new FieldSpecification();
			fs.Enabled        = false;
			fs.FontName       = "Verdana";
			fs.MaxFontHeight  = 5;
			fs.MinFontHeight  = 3;
			fs.Color          = Templates.ExtraFieldColor;
			fs.Name           = "Где выдан паспорт получателя";

				tll = new TextLineLocation();
				tll.Enabled = true;
				tll.Length  = 60;
				tll.X       = 77;
				tll.Y       = 24.5F;
				fs.NormalLocation.Add( tll );

			page.AddField( fs );

			// ИНН отправителя
			fs = new FieldSpecification();
			fs.Enabled        = false;
			fs.FontName       = "Verdana";
			fs.MaxFontHeight  = 5;
			fs.MinFontHeight  = 3;
			fs.Color          = Templates.ExtraFieldColor;
			fs.Name           = "ИНН отправителя";

				tll = new TextLineLocation();
				tll.Enabled = true;
				tll.Length  = 60;
				tll.X       = 77;
				tll.Y       = 24.5F;
				fs.NormalLocation.Add( tll );

			page.AddField( fs );

			// ИНН получателя
			fs = new FieldSpecification();
			fs.Enabled        = false;
			fs.FontName       = "Verdana";
			fs.MaxFontHeight  = 5;
			fs.MinFontHeight  = 3;
			fs.Color          = Templates.ExtraFieldColor;
			fs.Name           = "ИНН получателя";

				tll = new TextLineLocation();
				tll.Enabled = true;
				tll.Length  = 60;
				tll.X       = 77;
				tll.Y       = 24.5F;
				fs.NormalLocation.Add( tll );

			page.AddField( fs );

			// ОГРН отправителя
			fs = new FieldSpecification();
			fs.Enabled        = false;
			fs.FontName       = "Verdana";
			fs.MaxFontHeight  = 5;
			fs.MinFontHeight  = 3;
			fs.Color          = Templates.ExtraFieldColor;
			fs.Name           = "ОГРН отправителя";

				tll = new TextLineLocation();
				tll.Enabled = true;
				tll.Length  = 60;
				tll.X       = 77;
				tll.Y       = 24.5F;
				fs.NormalLocation.Add( tll );

			page.AddField( fs );

			// ОГРН получателя
			fs = new FieldSpecification();
			fs.Enabled        = false;
			fs.FontName       = "Verdana";
			fs.MaxFontHeight  = 5;
			fs.MinFontHeight  = 3;
			fs.Color          = Templates.ExtraFieldColor;
			fs.Name           = "ОГРН получателя";

				tll = new TextLineLocation();
				tll.Enabled = true;
				tll.Length  = 60;
				tll.X       = 77;
				tll.Y       = 24.5F;
				fs.NormalLocation.Add( tll );

			page.AddField( fs );

			// Each call returns a new page, so two calls share no field or line objects.
			return page;
		}
		#endregion

		#region GetNotifyPage
		/// <summary>
		/// Builds one page of the notification form the same way as GetEnvelopePage, with fresh
		/// objects each call and Names that serve as NormalizeBlank's matching keys. Several names
		/// here are capitalised (e.g. «Строки «Кому»») where the envelope uses lower case.
		/// FindByName compares with ==, so stored notify pages must carry these exact spellings.
		/// Positions fit the 148 by 104 notify blank; no line built here ends past 138.5.
		/// </summary>
		public static PageSpecification GetNotifyPage()
		{
			PageSpecification page = new PageSpecification();

			FieldSpecification fs;
			TextLineLocation   tll;

			// строки «Кому»
			fs = new FieldSpecification();
			fs.Enabled        = true;
			fs.FontName       = "Verdana";
			fs.MaxFontHeight  = 5;
			fs.MinFontHeight  = 3;
			fs.Bold           = true;
			fs.Color          = Color.FromArgb( 0, 0, 255 );
			fs.Name           = "Строки «Кому»";

			// Addressee lines end at 134: 82 + 52 and 73 + 61. The extra line at Y = 30.9 sits 7
			// above the first normal line at 37.9.
			tll = new TextLineLocation();
			tll.Enabled   = true;
			tll.Length    = 52.00F;
			tll.X         = 82.00F;
			tll.Y         = 37.90F;
			fs.NormalLocation.Add( tll );

			tll = new TextLineLocation();
			tll.Enabled   = true;
			tll.Length    = 61.00F;
			tll.X         = 73.00F;
			tll.Y         = 44.90F;
			fs.NormalLocation.Add( tll );

			// The left-hand lines at X = 10 leave Enabled at its default, as on the envelope.
			tll = new TextLineLocation();
			tll.Length    = 60.00F;
			tll.X         = 10;
			tll.Y         = 37.90F;
			fs.NormalLocation.Add( tll );

			tll = new TextLineLocation();
			tll.Length    = 60.00F;
			tll.X         = 10;
			tll.Y         = 44.90F;
			fs.NormalLocation.Add( tll );

			// доп. строка «Кому»
			tll = new TextLineLocation();
			tll.Enabled   = true;
			tll.Length    = 61.00F;
			tll.X         = 73.00F;
			tll.Y         = 30.90F;
			fs.ExtraLocation.Add( tll );

			page.AddField( fs );

			// строки «Куда»
			fs = new FieldSpecification();
			fs.Enabled        = true;
			fs.FontName       = "Verdana";
			fs.MaxFontHeight  = 5;
			fs.MinFontHeight  = 3;
			fs.Color          = Color.FromArgb( 0, 192, 255 );
			fs.Name           = "Строки «Куда»";

			// Destination lines also end at 134 (84 + 50 and 73 + 61) and step 7 apart: Y = 58.9,
			// 65.9 and 72.9.
			tll = new TextLineLocation();
			tll.Enabled = true;
			tll.Length  = 50.00F;
			tll.X       = 84.00F;
			tll.Y       = 58.90F;
			fs.NormalLocation.Add( tll );

			tll = new TextLineLocation();
			tll.Enabled = true;
			tll.Length  = 61.00F;
			tll.X       = 73.00F;
			tll.Y       = 65.90F;
			fs.NormalLocation.Add( tll );

			tll = new TextLineLocation();
			tll.Enabled = true;
			tll.Length  = 61.00F;
			tll.X       = 73.00F;
			tll.Y       = 72.90F;
			fs.NormalLocation.Add( tll );

			// The fourth line and the extra line sit on the left at X = 10 with Enabled left at
			// its default. The extra line shares Y = 58.9 with the first normal line.
			tll = new TextLineLocation();
			tll.Length  = 60.00F;
			tll.X       = 10;
			tll.Y       = 72.90F;
			fs.NormalLocation.Add( tll );

			// доп. строка «Куда»
			tll = new TextLineLocation();
			tll.Length  = 60.00F;
			tll.X       = 10;
			tll.Y       = 58.9F;
			fs.ExtraLocation.Add( tll );

			page.AddField( fs );

			// Телефон получателя
			fs = new FieldSpecification();
			fs.Enabled        = true;
			fs.FontName       = "Verdana";
			fs.MaxFontHeight  = 5;
			fs.MinFontHeight  = 3;
			// Bold is set explicitly to false here, while the envelope's phone field leaves Bold
			// unset.
			fs.Bold           = false;
			fs.Color          = Color.FromArgb( 0, 100, 255 );
			fs.Name           = "Телефон получателя";

			// Phone row at Y = 51.9, between the second addressee row (44.9) and the first
			// destination row (58.9).
			tll = new TextLineLocation();
			tll.Enabled = true;
			tll.Length  = 61.00F;
			tll.X       = 73.00F;
			tll.Y       = 51.90F;
			fs.NormalLocation.Add( tll );

			page.AddField( fs );

			// Индекс места назначения
			fs = new FieldSpecification();
			fs.Enabled        = true;
			fs.FontName       = "Verdana";
			// Destination index with a fixed height of 4, running from X = 73 to 99.5 at Y = 78.
			fs.MaxFontHeight  = 4;
			fs.MinFontHeight  = 4;
			fs.Color          = Color.FromArgb( 204, 51, 204 );
			fs.Name           = "Индекс места назначения";

			tll = new TextLineLocation();
			tll.Enabled = true;
			tll.Length  = 26.50F;
			tll.X       = 73.00F;
			tll.Y       = 78.00F;
			fs.NormalLocation.Add( tll );

			page.AddField( fs );

			// Индекс для машинной обработки
			PostIndexSpecification post_index;
			post_index               = new PostIndexSpecification();
			post_index.Enabled       = true;
			post_index.FontName      = "Verdana";
			post_index.MaxFontHeight = 11;
			post_index.MinFontHeight = 11;
			post_index.Color         = Templates.PostIndexColor;
			// This name differs from the envelope's «Индекс для машинной обработки». Matching is
			// done per page type, so each name only has to agree with stored pages of its own
			// form.
			post_index.Name          = "Индекс назначения для машинной обработки";

			tll = new TextLineLocation();
			tll.Enabled = true;
			tll.Length  = 52.50F;
			tll.X       = 11.67F;
			tll.Y       = 27.90F;
			// Line from X = 11.67 to 64.17 (11.67 + 52.5) at Y = 27.9.
			post_index.NormalLocation.Add( tll );

			page.AddField( post_index );

			// Исходящий номер
			fs = new FieldSpecification();
			fs.Enabled        = true;
			fs.FontName       = "Verdana";
			fs.MaxFontHeight  = 5;
			fs.MinFontHeight  = 3;
			fs.Color          = Templates.ExtraFieldColor;
			fs.Name           = "Исходящий номер";

			// The outgoing number shares the row Y = 92.34 with the second sender-marks line: it
			// ends at 42.66 (18.36 + 24.3), and that line starts at 43.7.
			tll = new TextLineLocation();
			tll.Enabled = true;
			tll.Length  = 24.30F;
			tll.X       = 18.36F;
			tll.Y       = 92.34F;
			fs.NormalLocation.Add( tll );

			page.AddField( fs );

			// Отметки отправителя
			fs = new FieldSpecification();
			fs.Enabled      = true;
			fs.FontName     = "Verdana";
			fs.MaxFontHeight = 5;
			fs.MinFontHeight = 3;
			fs.Color          = Templates.SenderMarksColor;
			fs.Name           = "Отметки отправителя";

			// Sender marks have four normal lines on rows 86.7, 92.34, 92.51 and 97.92. The first
			// two end near 71, and the last two reach 103.98 (72.42 + 31.56 and 18.36 + 85.62).
			// The extra line at Y = 80.53 sits above them.
			tll = new TextLineLocation();
			tll.Enabled = true;
			tll.Length  = 52.50F;
			tll.X       = 18.50F;
			tll.Y       = 86.70F;
			fs.NormalLocation.Add( tll );

			tll = new TextLineLocation();
			tll.Enabled = true;
			tll.Length  = 27.26F;
			tll.X       = 43.70F;
			tll.Y       = 92.34F;
			fs.NormalLocation.Add( tll );

			tll = new TextLineLocation();
			tll.Enabled = true;
			tll.Length  = 31.56F;
			tll.X       = 72.42F;
			tll.Y       = 92.51F;
			fs.NormalLocation.Add( tll );

			tll = new TextLineLocation();
			tll.Enabled = true;
			tll.Length  = 85.62F;
			tll.X       = 18.36F;
			tll.Y       = 97.92F;
			fs.NormalLocation.Add( tll );

			// 2-я строка «Отметки отправителя»
			tll = new TextLineLocation();
			tll.Enabled = true;
			tll.Length  = 52.65F;
			tll.X       = 18.36F;
			tll.Y       = 80.53F;
			fs.ExtraLocation.Add( tll );

			page.AddField( fs );

			// Номера документов
			fs = new FieldSpecification();
			// On this page document numbers are disabled, with a fixed height of 6 and the shared
			// X = 70, Y = 5 line, unlike the enabled bold field on the envelope.
			fs.Enabled        = false;
			fs.FontName       = "Verdana";
			fs.MaxFontHeight  = 6;
			fs.MinFontHeight  = 6;
			fs.Color          = Templates.ExtraFieldColor;
			fs.Name           = "Номера документов";

				tll = new TextLineLocation();
				tll.Enabled = true;
				tll.Length  = 67.5F;
				tll.X       = 70;
				tll.Y       = 5;
				fs.NormalLocation.Add( tll );

			page.AddField( fs );

			// Строки «От кого»
			fs = new FieldSpecification();
			// Sender lines end at 138: 54.5 + 83.5 and 16.5 + 121.5. The first two are enabled.
			// The lines at Y = 22 and 28 and the extra line at Y = 16 leave Enabled at its
			// default.
			fs.Enabled        = true;
			fs.FontName       = "Verdana";
			fs.MaxFontHeight  = 5;
			fs.MinFontHeight  = 3;
			fs.Color          = Color.FromArgb( 128, 0, 0 );
			fs.Name           = "Строки «От кого»";

			tll = new TextLineLocation();
			tll.Enabled = true;
			tll.Length  = 83.50F;
			tll.X       = 54.50F;
			tll.Y       = 34.90F;
			fs.NormalLocation.Add( tll );

			tll = new TextLineLocation();
			tll.Enabled = true;
			tll.Length  = 121.50F;
			tll.X       = 16.50F;
			tll.Y       = 40.40F;
			fs.NormalLocation.Add( tll );

			tll = new TextLineLocation();
			tll.Length  = 83.50F;
			tll.X       = 54.50F;
			tll.Y       = 22.00F;
			fs.NormalLocation.Add( tll );

			tll = new TextLineLocation();
			tll.Length  = 83.50F;
			tll.X       = 54.50F;
			tll.Y       = 28.00F;
			fs.NormalLocation.Add( tll );

			// Доп. строка «От кого»
			tll = new TextLineLocation();
			tll.Length  = 83.50F;
			tll.X       = 54.50F;
			tll.Y       = 16.00F;
			fs.ExtraLocation.Add( tll );

			page.AddField( fs );

			// Строки «Откуда»
			fs = new FieldSpecification();
			// Origin lines: the first runs from 27 to 138, and the rest from 16.5 to 107, which
			// leaves X = 108 onward for the origin index at Y = 50.9. Only the first two set
			// Enabled.
			fs.Enabled        = true;
			fs.FontName       = "Verdana";
			fs.MaxFontHeight  = 5;
			fs.MinFontHeight  = 3;
			fs.Color          = Color.FromArgb( 255, 0, 0 );
			fs.Name           = "Строки «Откуда»";

			tll = new TextLineLocation();
			tll.Enabled = true;
			tll.Length  = 111.00F;
			tll.X       = 27.00F;
			tll.Y       = 45.90F;
			fs.NormalLocation.Add( tll );

			tll = new TextLineLocation();
			tll.Enabled = true;
			tll.Length  = 90.50F;
			tll.X       = 16.50F;
			tll.Y       = 52.90F;
			fs.NormalLocation.Add( tll );

			tll = new TextLineLocation();
			tll.Length  = 90.50F;
			tll.X       = 16.50F;
			tll.Y       = 61.90F;
			fs.NormalLocation.Add( tll );

			tll = new TextLineLocation();
			tll.Length  = 90.50F;
			tll.X       = 16.50F;
			tll.Y       = 68.90F;
			fs.NormalLocation.Add( tll );

			// Доп. строка «Откуда»
			tll = new TextLineLocation();
			// Extra origin line at X = 5 ends at 25, just before the first normal line starts at
			// 27 on the same row, Y = 45.9.
			tll.Length  = 20.0F;
			tll.X       = 5;
			tll.Y       = 45.90F;
			fs.ExtraLocation.Add( tll );

			page.AddField( fs );

			// Телефон отправителя
			fs = new FieldSpecification();
			fs.Enabled        = true;
			fs.FontName       = "Verdana";
			fs.MaxFontHeight  = 5;
			fs.MinFontHeight  = 3;
			fs.Bold           = false;
			// Sender phone uses the same 128, 0, 0 as the sender lines; on the envelope it is 190,
			// 0, 0.
			fs.Color          = Color.FromArgb( 128, 0, 0 );
			fs.Name           = "Телефон отправителя";

			tll = new TextLineLocation();
			tll.Enabled = true;
			tll.Length  = 68.13F;
			tll.X       = 64.09F;
			tll.Y       = 67.34F;
			fs.NormalLocation.Add( tll );

			page.AddField( fs );

			// Индекс места отправления
			fs = new FieldSpecification();
			// Origin index with a fixed height of 6 spans 108 to 138.5 at Y = 50.9.
			fs.Enabled        = true;
			fs.FontName       = "Verdana";
			fs.MaxFontHeight  = 6;
			fs.MinFontHeight  = 6;
			fs.Color          = Color.FromArgb( 204, 51, 204 );
			fs.Name           = "Индекс места отправления";

			tll = new TextLineLocation();
			tll.Enabled = true;
			tll.Length  = 30.50F;
			tll.X       = 108;
			tll.Y       = 50.90F;
			fs.NormalLocation.Add( tll );

			page.AddField( fs );

			// Индекс отправителя для машинной обработки
			post_index                 = new PostIndexSpecification();
			// This second machine index is disabled, and so is its only line. That line shares X =
			// 18.5, Y = 86.7 with the first sender-marks line.
			post_index.Enabled         = false;
			post_index.FontName        = "Verdana";
			post_index.MaxFontHeight   = 11;
			post_index.MinFontHeight   = 11;
			post_index.Color           = Templates.PostIndexColor;
			post_index.Name            = "Индекс отправителя для машинной обработки";

			tll = new TextLineLocation();
			tll.Enabled   = false;
			tll.Length    = 51.00F;
			tll.X         = 18.50F;
			tll.Y         = 86.70F;
			post_index.NormalLocation.Add( tll );

			page.AddField( post_index );

			// Почтампт
			fs = new FieldSpecification();
			// Post office lines repeat the envelope positions exactly: X = 5, Y = 76.5 and 83,
			// length 67.5.
			fs.Enabled        = true;
			fs.FontName       = "Verdana";
			fs.MaxFontHeight  = 5;
			fs.MinFontHeight  = 3;
			fs.Color          = Templates.PostOfficeColor;
			fs.Name           = "Почтампт";

			tll = new TextLineLocation();
			tll.Enabled = true;
			tll.Length  = 67.5F;
			tll.X       = 5;
			tll.Y       = 76.5F;
			fs.NormalLocation.Add( tll );

			tll = new TextLineLocation();
			tll.Enabled = true;
			tll.Length  = 67.5F;
			tll.X       = 5;
			tll.Y       = 83;
			fs.NormalLocation.Add( tll );

			page.AddField( fs );

			// Номер идентификатора
			fs = new FieldSpecification();
			// Номер идентификатора is enabled with a fixed height of 6 on the shared X = 70, Y = 5
			// line. The bank fields that follow use the same line but start disabled.
			fs.Enabled        = true;
			fs.FontName       = "Verdana";
			fs.MaxFontHeight  = 6;
			fs.MinFontHeight  = 6;
			fs.Color          = Templates.ExtraFieldColor;
			fs.Name           = "Номер идентификатора";

				tll = new TextLineLocation();
				tll.Enabled = true;
				tll.Length  = 67.5F;
				tll.X       = 70;
				tll.Y       = 5;
				fs.NormalLocation.Add( tll );

			page.AddField( fs );

			// Расчетный счет отправителя
			fs = new FieldSpecification();
			fs.Enabled        = false;
			fs.FontName       = "Verdana";
			fs.MaxFontHeight  = 6;
			fs.MinFontHeight  = 6;
			fs.Color          = Templates.ExtraFieldColor;
			fs.Name           = "Расчетный счет отправителя";

				tll = new TextLineLocation();
				tll.Enabled = true;
				tll.Length  = 67.5F;
				tll.X       = 70;
				tll.Y       = 5;
				fs.NormalLocation.Add( tll );

			page.AddField( fs );

			// Название банка отправителя
			fs = new FieldSpecification();
			fs.Enabled        = false;
			fs.FontName       = "Verdana";
			fs.MaxFontHeight  = 6;
			fs.MinFontHeight  = 6;
			fs.Color          = Templates.ExtraFieldColor;
			fs.Name           = "Название банка отправителя";

				tll = new TextLineLocation();
				tll.Enabled = true;
				tll.Length  = 67.5F;
				tll.X       = 70;
				tll.Y       = 5;
				fs.NormalLocation.Add( tll );

			page.AddField( fs );

			// БИК отправителя
			fs = new FieldSpecification();
			fs.Enabled        = false;
			fs.FontName       = "Verdana";
			fs.MaxFontHeight  = 6;
			fs.MinFontHeight  = 6;
			fs.Color          = Templates.ExtraFieldColor;
			fs.Name           = "БИК отправителя";

				tll = new TextLineLocation();
				tll.Enabled = true;
				tll.Length  = 67.5F;
				tll.X       = 70;
				tll.Y       = 5;
				fs.NormalLocation.Add( tll );

			page.AddField( fs );

			// К/с отправителя
			fs = new FieldSpecification();
			fs.Enabled        = false;
			fs.FontName       = "Verdana";
			fs.MaxFontHeight  = 6;
			fs.MinFontHeight  = 6;
			fs.Color          = Templates.ExtraFieldColor;
			fs.Name           = "К/с отправителя";

				tll = new TextLineLocation();
				tll.Enabled = true;
				tll.Length  = 67.5F;
				tll.X       = 70;
				tll.Y       = 5;
				fs.NormalLocation.Add( tll );

			page.AddField( fs );

			// Название РКЦ отправителя
			fs = new FieldSpecification();
			fs.Enabled        = false;
			fs.FontName       = "Verdana";
			fs.MaxFontHeight  = 6;
			fs.MinFontHeight  = 6;
			fs.Color          = Templates.ExtraFieldColor;
			fs.Name           = "Название РКЦ отправителя";

				tll = new TextLineLocation();
				tll.Enabled = true;
				tll.Length  = 67.5F;
				tll.X       = 70;
				tll.Y       = 5;
				fs.NormalLocation.Add( tll );

			page.AddField( fs );

			// Расчетный счет получателя
			fs = new FieldSpecification();
			fs.Enabled        = false;
			fs.FontName       = "Verdana";
			fs.MaxFontHeight  = 6;
			fs.MinFontHeight  = 6;
			fs.Color          = Templates.ExtraFieldColor;
			fs.Name           = "Расчетный счет получателя";

				tll = new TextLineLocation();
				tll.Enabled = true;
				tll.Length  = 67.5F;
				tll.X       = 70;
				tll.Y       = 5;
				fs.NormalLocation.Add( tll );

			page.AddField( fs );

			// Название банка получателя
			fs = new FieldSpecification();
			fs.Enabled        = false;
			fs.FontName       = "Verdana";
			fs.MaxFontHeight  = 6;
			fs.MinFontHeight  = 6;
			fs.Color          = Templates.ExtraFieldColor;
			fs.Name           = "Название банка получателя";

				tll = new TextLineLocation();
				tll.Enabled = true;
				tll.Length  = 67.5F;
				tll.X       = 70;
				tll.Y       = 5;
				fs.NormalLocation.Add( tll );

			page.AddField( fs );

			// БИК получателя
			fs = new FieldSpecification();
			fs.Enabled        = false;
			fs.FontName       = "Verdana";
			fs.MaxFontHeight  = 6;
			fs.MinFontHeight  = 6;
			fs.Color          = Templates.ExtraFieldColor;
			fs.Name           = "БИК получателя";

				tll = new TextLineLocation();
				tll.Enabled = true;
				tll.Length  = 67.5F;
				tll.X       = 70;
				tll.Y       = 5;
				fs.NormalLocation.Add( tll );

			page.AddField( fs );

			// К/с получателя
			fs = new FieldSpecification();
			fs.Enabled        = false;
			fs.FontName       = "Verdana";
			fs.MaxFontHeight  = 6;
			fs.MinFontHeight  = 6;
			fs.Color          = Templates.ExtraFieldColor;
			fs.Name           = "К/с получателя";

				tll = new TextLineLocation();
				tll.Enabled = true;
				tll.Length  = 67.5F;
				tll.X       = 70;
				tll.Y       = 5;
				fs.NormalLocation.Add( tll );

			page.AddField( fs );

			// Название РКЦ получателя
			fs = new FieldSpecification();
			fs.Enabled        = false;
			fs.FontName       = "Verdana";
			fs.MaxFontHeight  = 6;
			fs.MinFontHeight  = 6;
			fs.Color          = Templates.ExtraFieldColor;
			fs.Name           = "Название РКЦ получателя";

				tll = new TextLineLocation();
				tll.Enabled = true;
				tll.Length  = 67.5F;
				tll.X       = 70;
				tll.Y       = 5;
				fs.NormalLocation.Add( tll );

			page.AddField( fs );

			// Вес
			fs = new FieldSpecification();
			// Weight, fee, declared value and payment amount keep their envelope positions but are
			// disabled on this page.
			fs.Enabled        = false;
			fs.FontName       = "Verdana";
			fs.MaxFontHeight  = 5;
			fs.MinFontHeight  = 3;
			fs.Color          = Templates.ExtraFieldColor;
			fs.Name           = "Вес";

			tll = new TextLineLocation();
			tll.Enabled = true;
			tll.Length  = 20;
			tll.X       = 84;
			tll.Y       = 11.5F;
			fs.NormalLocation.Add( tll );

			page.AddField( fs );

			// Плата за пересылку
			fs = new FieldSpecification();
			fs.Enabled        = false;
			fs.FontName       = "Verdana";
			fs.MaxFontHeight  = 5;
			fs.MinFontHeight  = 3;
			fs.Color          = Templates.ExtraFieldColor;
			fs.Name           = "Плата за пересылку";

			tll = new TextLineLocation();
			tll.Enabled = true;
			tll.Length  = 20;
			tll.X       = 110;
			tll.Y       = 11.5F;
			fs.NormalLocation.Add( tll );

			page.AddField( fs );

			// Сумма объявленной ценности
			fs = new FieldSpecification();
			fs.Enabled        = false;
			fs.FontName       = "Verdana";
			fs.MaxFontHeight  = 5;
			fs.MinFontHeight  = 3;
			fs.Color          = Templates.ExtraFieldColor;
			fs.Name           = "Сумма объявленной ценности";

				tll = new TextLineLocation();
				tll.Enabled = true;
				tll.Length  = 60;
				tll.X       = 77;
				tll.Y       = 18;
				fs.NormalLocation.Add( tll );

			page.AddField( fs );

			//  Сумма наложенного платежа
			fs = new FieldSpecification();
			fs.Enabled        = false;
			fs.FontName       = "Verdana";
			fs.MaxFontHeight  = 5;
			fs.MinFontHeight  = 3;
			fs.Color          = Templates.ExtraFieldColor;
			fs.Name           = "Сумма наложенного платежа";

				tll = new TextLineLocation();
				tll.Enabled = true;
				tll.Length  = 60;
				tll.X       = 77;
				tll.Y       = 24.5F;
				fs.NormalLocation.Add( tll );

			page.AddField( fs );

			// Дата выдачи паспорта отправителя
			fs = new FieldSpecification();
			// The passport, tax and registration fields from here to the end match the envelope
			// versions: disabled, 3 to 5 range, one line at X = 77, Y = 24.5.
			fs.Enabled        = false;
			fs.FontName       = "Verdana";
			fs.MaxFontHeight  = 5;
			fs.MinFontHeight  = 3;
			fs.Color          = Templates.ExtraFieldColor;
			fs.Name           = "Дата выдачи паспорта отправителя";

				tll = new TextLineLocation();
				tll.Enabled = true;
				tll.Length  = 60;
				tll.X       = 77;
				tll.Y       = 24.5F;
				fs.NormalLocation.Add( tll );

			page.AddField( fs );

			// Номер паспорта отправителя
			fs = new FieldSpecification();
			fs.Enabled        = false;
			fs.FontName       = "Verdana";
			fs.MaxFontHeight  = 5;
			fs.MinFontHeight  = 3;
			fs.Color          = Templates.ExtraFieldColor;
			fs.Name           = "Номер паспорта отправителя";

				tll = new TextLineLocation();
				tll.Enabled = true;
				tll.Length  = 60;
				tll.X       = 77;
				tll.Y       = 24.5F;
				fs.NormalLocation.Add( tll );

			page.AddField( fs );

			// Серия паспорта отправителя
			fs = new FieldSpecification();
			fs.Enabled        = false;
			fs.FontName       = "Verdana";
			fs.MaxFontHeight  = 5;
			fs.MinFontHeight  = 3;
			fs.Color          = Templates.ExtraFieldColor;
			fs.Name           = "Серия паспорта отправителя";

				tll = new TextLineLocation();
				tll.Enabled = true;
				tll.Length  = 60;
				tll.X       = 77;
				tll.Y       = 24.5F;
				fs.NormalLocation.Add( tll );

			page.AddField( fs );

			// Где выдан паспорт отправителя
			fs = new FieldSpecification();
			fs.Enabled        = false;
			fs.FontName       = "Verdana";
			fs.MaxFontHeight  = 5;
			fs.MinFontHeight  = 3;
			fs.Color          = Templates.ExtraFieldColor;
			fs.Name           = "Где выдан паспорт отправителя";

				tll = new TextLineLocation();
				tll.Enabled = true;
				tll.Length  = 60;
				tll.X       = 77;
				tll.Y       = 24.5F;
				fs.NormalLocation.Add( tll );

			page.AddField( fs );

			// Дата выдачи паспорта получателя
			fs = new FieldSpecification();
			fs.Enabled        = false;
			fs.FontName       = "Verdana";
			fs.MaxFontHeight  = 5;
			fs.MinFontHeight  = 3;
			fs.Color          = Templates.ExtraFieldColor;
			fs.Name           = "Дата выдачи паспорта получателя";

				tll = new TextLineLocation();
				tll.Enabled = true;
				tll.Length  = 60;
				tll.X       = 77;
				tll.Y       = 24.5F;
				fs.NormalLocation.Add( tll );

			page.AddField( fs );

			// Номер паспорта получателя
			fs = new FieldSpecification();
			fs.Enabled        = false;
			fs.FontName       = "Verdana";
			fs.MaxFontHeight  = 5;
			fs.MinFontHeight  = 3;
			fs.Color          = Templates.ExtraFieldColor;
			fs.Name           = "Номер паспорта получателя";

				tll = new TextLineLocation();
				tll.Enabled = true;
				tll.Length  = 60;
				tll.X       = 77;
				tll.Y       = 24.5F;
				fs.NormalLocation.Add( tll );

			page.AddField( fs );

			// Серия паспорта получателя
			fs = new FieldSpecification();
			fs.Enabled        = false;
			fs.FontName       = "Verdana";
			fs.MaxFontHeight  = 5;
			fs.MinFontHeight  = 3;
			fs.Color          = Templates.ExtraFieldColor;
			fs.Name           = "Серия паспорта получателя";

				tll = new TextLineLocation();
				tll.Enabled = true;
				tll.Length  = 60;
				tll.X       = 77;
				tll.Y       = 24.5F;
				fs.NormalLocation.Add( tll );

			page.AddField( fs );

			// Где выдан паспорт получателя
			fs = new FieldSpecification();
			fs.Enabled        = false;
			fs.FontName       = "Verdana";
			fs.MaxFontHeight  = 5;
			fs.MinFontHeight  = 3;
			fs.Color          = Templates.ExtraFieldColor;
			fs.Name           = "Где выдан паспорт получателя";

				tll = new TextLineLocation();
				tll.Enabled = true;
				tll.Length  = 60;
				tll.X       = 77;
				tll.Y       = 24.5F;
				fs.NormalLocation.Add( tll );

			page.AddField( fs );

			// ИНН отправителя
			fs = new FieldSpecification();
			fs.Enabled        = false;
			fs.FontName       = "Verdana";
			fs.MaxFontHeight  = 5;
			fs.MinFontHeight  = 3;
			fs.Color          = Templates.ExtraFieldColor;
			fs.Name           = "ИНН отправителя";

				tll = new TextLineLocation();
				tll.Enabled = true;
				tll.Length  = 60;
				tll.X       = 77;
				tll.Y       = 24.5F;
				fs.NormalLocation.Add( tll );

			page.AddField( fs );

			// ИНН получателя
			fs = new FieldSpecification();
			fs.Enabled        = false;
			fs.FontName       = "Verdana";
			fs.MaxFontHeight  = 5;
			fs.MinFontHeight  = 3;
			fs.Color          = Templates.ExtraFieldColor;
			fs.Name           = "ИНН получателя";

				tll = new TextLineLocation();
				tll.Enabled = true;
				tll.Length  = 60;
				tll.X       = 77;
				tll.Y       = 24.5F;
				fs.NormalLocation.Add( tll );

			page.AddField( fs );

			// ОГРН отправителя
			fs = new FieldSpecification();
			fs.Enabled        = false;
			fs.FontName       = "Verdana";
			fs.MaxFontHeight  = 5;
			fs.MinFontHeight  = 3;
			fs.Color          = Templates.ExtraFieldColor;
			fs.Name           = "ОГРН отправителя";

				tll = new TextLineLocation();
				tll.Enabled = true;
				tll.Length  = 60;
				tll.X       = 77;
				tll.Y       = 24.5F;
				fs.NormalLocation.Add( tll );

			page.AddField( fs );

			// ОГРН получателя
			fs = new FieldSpecification();
			fs.Enabled        = false;
			fs.FontName       = "Verdana";
			fs.MaxFontHeight  = 5;
			fs.MinFontHeight  = 3;
			fs.Color          = Templates.ExtraFieldColor;
			fs.Name           = "ОГРН получателя";

				tll = new TextLineLocation();
				tll.Enabled = true;
				tll.Length  = 60;
				tll.X       = 77;
				tll.Y       = 24.5F;
				fs.NormalLocation.Add( tll );

			page.AddField( fs );

			return page;
		}
		#endregion

		#region BuildEnvelopeBlank
		/// <summary>
		/// Wraps count_pages envelope pages, each from its own GetEnvelopePage call, in a
		/// Letter-type template sized 162 by 114. A count of zero or less gives a blank with no
		/// pages.
		/// </summary>
		public static ICustomBlank BuildEnvelopeBlank( int count_pages )
		{
			CustomBlankTemplate blank = new CustomBlankTemplate();
			// TypeBlank decides which template NormalizeBlank later pairs a stored blank with.
			blank.TypeBlank = ETypeBlank.Letter;
			blank.Width  = 162;
			blank.Height = 114;
			blank.Name   = "Конверт";

			for ( int i = 0; i < count_pages; i ++ )
				blank.AddPage( GetEnvelopePage() );

			return blank;
		}
		#endregion

		#region BuildNotifyBlank
		/// <summary>
		/// Always builds a two-page Notify-type template sized 148 by 104. It calls GetNotifyPage
		/// once per page, so the two pages share no objects.
		/// </summary>
		public static ICustomBlank BuildNotifyBlank()
		{
			CustomBlankTemplate blank = new CustomBlankTemplate();
			blank.TypeBlank = ETypeBlank.Notify;
			blank.Width  = 148;
			blank.Height = 104;
			blank.Name   = "Уведомление";

			blank.AddPage( GetNotifyPage() );
			blank.AddPage( GetNotifyPage() );

			return blank;
		}
		#endregion

		#region help
		/// <summary>
		/// Appends to lines the entries of normal_lines whose index lies past the current end of
		/// lines. A stored field thus gains the template lines it lacks, while its own lines stay
		/// untouched. Example: 2 stored lines and 4 template lines add template entries 2 and 3; 4
		/// or more stored lines add nothing; an empty lines list receives every template entry.
		/// </summary>
		private static void Clone( IList lines, IList normal_lines )
		{
			int n_0 = lines.Count;
			int n_1 = normal_lines.Count;
			if ( n_1 > n_0 )
			{
				for ( int i = n_0; i < n_1; i ++ )
					lines.Add( normal_lines[ i ] );
			}
		}

		/// <summary>
		/// Linear scan returning the first field whose Name equals name, or null when none does.
		/// String == is ordinal and case-sensitive, and with duplicate names only the first can
		/// ever be found.
		/// </summary>
		private static IFieldSpecification FindByName( IPageSpecification page,
													   string name )
		{
			foreach ( IFieldSpecification field in page.Fields )
			{
				if ( field.Name == name )
					return field;
			}
			return null;
		}

		/// <summary>
		/// Collects the fields flagged IsCloned, in page order. NormalizeBlank appends them after
		/// the template-ordered fields, so they survive the rebuild of the page.
		/// </summary>
		private static IList<IFieldSpecification> GetClonedFields( IPageSpecification page )
		{
			IList<IFieldSpecification> cloned_fields = new List<IFieldSpecification>();
			foreach ( IFieldSpecification field in page.Fields )
			{
				if ( field.IsCloned )
					cloned_fields.Add( field );
			}
			return cloned_fields;
		}
		#endregion

		/// <summary>
		/// Rewrites each page of a stored blank, in place, into the field layout of the built-in
		/// template of its type. The template is rebuilt on every call, so the template objects
		/// handed over belong to no other blank. Fields of a page that neither match a template
		/// Name nor are flagged IsCloned are left out of the rebuilt page. The stored blank must
		/// have no more pages than the template, which has two for either type.
		/// </summary>
		public static void NormalizeBlank( ICustomBlank blank )
		{
			// A blank with no pages gets only the first page of a fresh two-page envelope build,
			// whatever its TypeBlank says, and is returned without the matching below.
			if ( blank.Pages.Count == 0 )
			{
				ICustomBlank ib = BuildEnvelopeBlank( 2 );
				blank.Pages.Add( ( ib as CustomBlankTemplate ).Pages[ 0 ] );
				return;
			}

			// Any type other than Letter is paired with the notify template.
			ICustomBlank template = blank.TypeBlank == ETypeBlank.Letter
									? BuildEnvelopeBlank( 2 )
									: BuildNotifyBlank();

			// i pairs the n-th stored page with the n-th template page. The list is reused for
			// every page and cleared at the end of each pass.
			int i = 0;
			IPageSpecification page_custom, page_ideal;
			ArrayList list = new ArrayList();
			foreach ( IPageSpecification item in blank.Pages )
			{
				page_custom = item;
				// The template page is read by position, so a stored blank with a third page would
				// index past the template's two pages.
				page_ideal = (IPageSpecification)template.Pages[ i ];

				// Walks the template's fields, so the rebuilt page follows template order, not
				// stored order.
				foreach ( IFieldSpecification ifs in page_ideal.Fields )
				{
					IFieldSpecification field = FindByName( page_custom, ifs.Name );
					if ( field == null )
					{
						// No stored field has this name, so the template's own field is added
						// switched off, and the page ends up holding every template field.
						ifs.Enabled = false;
						list.Add( ifs );
					}
					else
					{
						field.Color = ifs.Color;
						Clone( field.NormalLocation.Lines, ifs.NormalLocation.Lines );
						Clone( field.ExtraLocation.Lines, ifs.ExtraLocation.Lines );
						list.Add( field );
					}
				}

				// Cloned fields are gathered before the clear below, because after it
				// page_custom.Fields is empty and neither FindByName nor GetClonedFields would
				// find anything.
				IList<IFieldSpecification> IFS_list = GetClonedFields( page_custom );
				foreach ( IFieldSpecification cloned_field in IFS_list )
				{
					list.Add( cloned_field );
				}

				// Replaces the page's fields with the collected list: the template-ordered fields
				// first, then the cloned ones.
				page_custom.Fields.Clear();
				foreach ( IFieldSpecification fs in list )
				{
					page_custom.Fields.Add( fs );
				}
				// Emptied so the next page starts with no fields carried over.
				list.Clear();

				++ i;
			}
		}
	}
}
