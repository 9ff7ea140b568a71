using System;
using System.Drawing.Printing;

namespace GALRIRIX.PrintEnvelope
{
	/// <summary>
	/// Структура метрики
	/// </summary>
	public class EnvelopeMetrics : ICloneable
	{
//
//       ----------H-------
//       |        |      |
//       h1       |      |
//       |        |      |
//      h2---      |      |
//      h_2  |     |      |
//       |  h3    |      |
//       |  |     |      |
//      h4--|--    |      |
//       |  |  |   |      |
//       |  y  k   h      H_
//       |  |  |   |      |
//      h5--|--    |      |
//      h_5 |     |      | h5
//       |  h     |      | 
//       |  |     |      |
//       |  |     |      |
//       |  |     |      |
//       ---------|------H
//      
//     |---l1|
//     |-L1--|---l2--|---l3---|
//     |-------L--------------|
//     
//     |------l4------|
//     |-l6--|--l5--|-l7--|-l8--|
//     |-----delta_l----|
//    
//

		/// <summary>
		/// Размеры конвертов
		/// </summary>
		public float H;
		public float h1;
		public float h2;
		public float h_2;
		public float h3;
		public float h4;
		public float n;
		public float h5;
		public float h_5;
		public float delta_h;

		/// <summary>
		/// Ширина
		/// </summary>
		public float L;
		public float l1;
		public float l2;
		public float l3;
		public float l4;
		public float l5;
		public float l6;
		public float l7;
		public float l8;
		public float delta_l;

		/// <summary>
		/// Позиции на полосе
		/// </summary>
		public float PositionsFont0;
		public float PositionsFont1;
		public float PositionsFont2;

		public float SizeFontGALRIRIXText;

		public PaperSize PaperSize;
		public PaperSize PaperSizeA;

		/// <summary>
		/// Конверт текущий
		/// </summary>
		public EnvelopeSize envelope = EnvelopeSize.EnvelopeC6; // произвольное значение

		/// <summary>
		/// delta_g is never stored, so delta_h keeps its old value (0 in a new instance).
		/// </summary>
		public void InitH(float H, float h1, float h2, float h_2, float h3, float h4, float n,
			float h5, float h_5, float delta_g)
		{
			this.H = H;
			this.h1 = h1;
			this.h2 = h2;
			this.h_2 = h_2;
			this.h3 = h3;
			this.h4 = h4;
			this.n = n;
			this.h5 = h5;
			this.h_5 = h_5;
		}

		public void InitL(float L, float l1, float l2, float l3, float l4, float l5, float l6,
			float l7, float l8, float delta_l)
		{
			this.L = L;
			this.l1 = l1;
			this.l2 = l2;
			this.l3 = l3;
			this.l4 = l4;
			this.l5 = l5;
			this.l6 = l6;
			this.l7 = l7;
			this.l8= l8;
			this.delta_l = delta_l;
		}

		public void InitPositionFonts(float f1, float f2, float f3)
		{
			PositionsFont0 = f1;
			PositionsFont1 = f2;
			PositionsFont2 = f3;
		}
		/// <summary>
		/// Зона для логотипа на принтере X
		/// </summary>
		public float LogoAreaX
		{
			get
			{
				// Negative: the logo area starts l2 to the left of the origin.
				return 0 - l2;
			}
		}
		/// <summary>
		/// Зона для логотипа на принтере Y
		/// </summary>
		public float LogoAreaY
		{
			get
			{
				// For h4 = 20 and h2 = 50 this gives -29. LogoAreaHeight for the same values is
				// 25.
				return (h4 - h2) + 1.0f;
			}
		}
		/// <summary>
		/// Зона для логотипа - ширина
		/// </summary>
		public float LogoAreaWidth
		{
			get
			{
				return l2 + l3 - l6;
			}
		}
		/// <summary>
		/// Зона для логотипа - высота
		/// </summary>
		public float LogoAreaHeight
		{
			get
			{
				return h2 - h4 - 5.0f;
			}
		}

		/// <summary>
		/// Бланк украинской формы 119 поштовий
		/// </summary>
		/// <returns></returns>
		public bool IsForm119()
		{
			return IsForm119(envelope);
		}

		/// <summary>
		/// Определяет письмо
		/// </summary>
		/// <returns>true - письмо, false - конверт</returns>
		public bool IsLetter()
		{
			// Standard envelope sizes count as letters only when no custom blank is selected
			// (CurrentIndex < 0). Otherwise the custom blank's own flag decides.
			return
				( ( envelope == EnvelopeSize.EnvelopeB4 ||
				  envelope == EnvelopeSize.EnvelopeC4 ||
				  envelope == EnvelopeSize.EnvelopeC5 ||
				  envelope == EnvelopeSize.EnvelopeC6 ||
				  envelope == EnvelopeSize.EnvelopeE65 ||
				  envelope == EnvelopeSize.EnvelopeNone )
				  &&
				  CustomBlank.Manager.Instance.CurrentIndex < 0 ) ||
				( CustomBlank.Manager.Instance.CurrentIndex >= 0 && CustomBlank.Manager.Instance.CurrentIsLetter );
		}

		public static bool IsForm119(EnvelopeSize envelope)
		{
			return envelope == EnvelopeSize.Form119 ||
				envelope == EnvelopeSize.Form119_new ||
				envelope == EnvelopeSize.Form119_ua ||
                envelope == EnvelopeSize.Form119_Kamch ||
                envelope == EnvelopeSize.Form119_Irkutsk;
		}

		public string EnvelopeName
		{
			get
			{
				// E65 is reported as "DL". Sizes not listed, forms included, return an empty
				// string.
				switch( envelope )
				{
				case EnvelopeSize.EnvelopeC6:
					return "C6";
				case EnvelopeSize.EnvelopeE65:
					return "DL";
				case EnvelopeSize.EnvelopeC5:
					return "C5";
				case EnvelopeSize.EnvelopeC4:
					return "C4";
				case EnvelopeSize.EnvelopeB4:
					return "B4";
				}
				return "";
			}
		}

		/// <summary>
		/// Проверяет, имеет ли данный конверт/бланк вторую страницу с адресами
		/// </summary>
		/// <param name="envelope"></param>
		/// <returns></returns>
		public static bool HasSecondPage(EnvelopeSize envelope)
		{
			// Форма 119 имеет две страницы
			if ( IsForm119( envelope ) )
				return true;

			// Пользовательские бланки могут иметь две страницы
			if (
				( CustomBlank.Manager.Instance.CurrentIndex >= 0 ) &&
				( CustomBlank.Manager.Instance.CurrentBlank.Pages.Count == 2 ) )
				return true;

			return false;
		}

		#region ICloneable Members

		public object Clone()
		{
			EnvelopeMetrics metrics = new EnvelopeMetrics();
			// Passes delta_h into the delta_g slot, which InitH drops, so the clone's delta_h is
			// 0. PaperSize objects are shared by reference.
			metrics.InitH(this.H,this.h1,this.h2,this.h_2,this.h3,this.h4,this.n,this.h5,this.h_5,this.delta_h);
			metrics.InitL(this.L,this.l1,this.l2,this.l3,this.l4,this.l5,this.l6,this.l7,this.l8,this.delta_l);
			metrics.InitPositionFonts(this.PositionsFont0,this.PositionsFont1,this.PositionsFont2);
			metrics.SizeFontGALRIRIXText = this.SizeFontGALRIRIXText;
			metrics.PaperSize = this.PaperSize;
			metrics.PaperSizeA = this.PaperSizeA;
			metrics.envelope = this.envelope;
			return metrics;
		}

		#endregion
	}
}
