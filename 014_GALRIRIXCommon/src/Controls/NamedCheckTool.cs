/*
 * Extends a toolbar check tool with a caption that is painted along the bottom of the item, after
 * the base painting. Setting BottomText clears the normal Text, so the base draws no caption of
 * its own. Multiline captions are drawn bottom-centred in the item bounds. Single-line captions
 * are measured and squeezed horizontally when too wide. TextIndent, TextLift and TextHinting shift
 * the caption and choose its rendering hint.
 */
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Design;
using System.Drawing.Text;
using Xceed.SmartUI;
using Xceed.SmartUI.Controls.ButtonItem;
using Xceed.SmartUI.Controls.ToolBar;
using Xceed.SmartUI.Controls.Navigation;
using Xceed.SmartUI.Controls.Expando;
using Xceed.SmartUI.Controls.OutlookBar;

namespace GALRIRIX.Common.Controls
{
	public class NamedCheckTool : Xceed.SmartUI.Controls.ToolBar.CheckTool
	{
		public NamedCheckTool()
		{
		}

		#region BottomText
		[Browsable(true)]
		[Category("ExtendedField")]
		[Localizable(true)]
		[MergableProperty(false)]
		[Description("Gets or sets the Image\'s text.")]
		public string BottomText
		{
			get
			{
				return m_BottomText;
			}
			set
			{
				m_BottomText = value;
				Text = string.Empty;
			}
		}
		
		#endregion

		#region TextIndent
		[Browsable(true)]
		[Category("ExtendedField")]
		[Localizable(true)]
		[MergableProperty(false)]
		[Description("Gets or sets the Text\'s indent.")]
		public int TextIndent
		{
			get
			{
				return m_TextIndent;
			}
			set
			{
				m_TextIndent = value;
			}
		}
		#endregion

		#region TextHinting
		[Browsable(true)]
		[Category("ExtendedField")]
		[Localizable(true)]
		[MergableProperty(false)]
		[Description("Gets or sets the Text\'s rendering hinting.")]
		public TextRenderingHint TextHinting
		{
			get
			{
				return m_TextHinting;
			}
			set
			{
				m_TextHinting = value;
			}
		}
		#endregion

		#region TextLift
		[Browsable(true)]
		[Category("ExtendedField")]
		[Localizable(true)]
		[MergableProperty(false)]
		[Description("Gets or sets the Text\'s lift.")]
		public int TextLift
		{
			get
			{
				return m_TextLift;
			}
			set
			{
				m_TextLift = value;
			}
		}
		#endregion

		#region Multiline
		[Browsable(true)]
		[Category("ExtendedField")]
		[Localizable(true)]
		[MergableProperty(false)]
		[Description("Control whether the text can span more than one line.")]
		public bool Multiline
		{
			get
			{
				return m_Multiline;
			}
			set
			{
				m_Multiline = value;
			}
		}
		#endregion
		
		protected override void PaintForeground (SmartItemPaintEventArgs e)
		{
			base.PaintForeground(e);

			int X = m_TextIndent;
			int Y = 0;
			// The caption area starts TextIndent pixels in and loses that much width.
			Rectangle myBounds = new Rectangle(X, Y, e.Bounds.Width - m_TextIndent, e.Bounds.Height);
			string myString = this.BottomText;
			if (myString.Length > 0)
			{
				// With an image, the item's own bounds size replaces the paint bounds size.
				if (this.HasImage == true)
				{
					myBounds.Width = e.Item.Bounds.Width - m_TextIndent;
					myBounds.Height = e.Item.Bounds.Height;
				}

				e.Graphics.TextRenderingHint = this.m_TextHinting;
				if (m_Multiline == true)
				{
					e.SmartPaint.DrawString(myString, myBounds, ContentAlignment.BottomCenter);
				}
				else
				{
					// The width is measured with the item font to decide whether the caption needs
					// squeezing.
					SizeF mySize = e.Graphics.MeasureString(myString, e.Item.Font);
					if (myBounds.Width < mySize.Width)
					{
						// Example: a 60-pixel caption in a 40-pixel area gives scaleX 40/60 =
						// 0.667, which shrinks everything drawn afterwards, coordinates included.
						float scaleX = myBounds.Width / mySize.Width;
						float scaleY = 1;
						e.Graphics.ScaleTransform(scaleX, scaleY);
					}
					StringFormat format = new StringFormat();
					format.Alignment = StringAlignment.Center;
					// X is half the wider of the two widths. In the example 60/2 = 30 is scaled to
					// 20, the centre of the 40-pixel area; when the caption fits, X is half the
					// area width. Y = area height - text height + TextLift, so with 48, 14 and 2
					// the text starts at 36.
					e.Graphics.DrawString(myString, e.Item.Font, new SolidBrush(e.Item.ForeColor), (myBounds.Width < mySize.Width ? mySize.Width : myBounds.Width) / 2, myBounds.Height - mySize.Height + this.m_TextLift, format);
				}
			}
		}
		private int m_TextIndent;
		private int m_TextLift;
		private bool m_Multiline;
		/// <summary>
		/// Empty by default, so no extra caption is drawn until one is set.
		/// </summary>
		private string m_BottomText = string.Empty;
	
		private TextRenderingHint m_TextHinting = TextRenderingHint.AntiAlias;
	}
}
