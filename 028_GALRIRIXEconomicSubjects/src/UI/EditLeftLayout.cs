/*
 * Lines up the edit column of several label-and-editor layouts by moving their left edges to a
 * shared x position. Each EditLeftLayout reads its position from ctrlMain. When EditLeft is set,
 * it shifts or shrinks its listed controls by the distance from ctrlMain.Left to the new value.
 * Align sets every layout to the largest current position.
 */
using System.Collections.Generic;
using System.Windows.Forms;

namespace GALRIRIX.Economic.Subjects.UI
{
	public class EditLeftLayout : IEditLeftLayoutable
	{
		public Control ctrlMain;
		public IEnumerable<Control> ctrlsToResize;
		public IEnumerable<Control> ctrlsToMove;
		public IEnumerable<Control> ctrlsToMoveAndResize;

		/// <summary>
		/// Moves the left edge but keeps the right edge fixed: Left 100 and Width 200 moved to 120
		/// give Width 180, still ending at 300.
		/// </summary>
		public static void MoveSize(Control ctrl, int Left)
		{
			ctrl.Width = ctrl.Width - (Left - ctrl.Left); // уменьшить размер
			ctrl.Left = Left;
		}

		public static void MovePosAfter(Control ctrl, Control ctrl1, int Left)
		{
			ctrl1.Left = ctrl1.Left + Left - ctrl.Left; // сместить позицию
		}

		public static void MovePosSizeAfter(Control ctrl, Control ctrl1, int Left)
		{
			int del = Left - ctrl.Left; // коррект
			ctrl1.Left = ctrl1.Left + del; // сместить позицию
			ctrl1.Width = ctrl1.Width - del; // уменьшить размер
		}

		public static void SetEditLeft(int el, params IEditLeftLayoutable[] l)
		{
			foreach (IEditLeftLayoutable x in l)
			{
				x.EditLeft = el;
			}
		}

		public static int GetMaxEditLeft(params IEditLeftLayoutable[] l)
		{
			int max = 0;
			foreach (IEditLeftLayoutable x in l) if (max < x.EditLeft) max = x.EditLeft;
			return max;
		}

		/// <summary>
		/// For layouts at 90 and 120, both become 120, so editors only ever move right.
		/// </summary>
		public static void Align(params IEditLeftLayoutable[] l)
		{
			int max = GetMaxEditLeft(l);
			SetEditLeft(max, l);
		}

		public int EditLeft
		{
			get { return ctrlMain.Left; }
			set
			{
				// A value of -1 leaves the layout unchanged.
				if (-1 != value)
				{
					// меняем размеры
					if (ctrlsToResize != null)
						foreach (Control ctrl in ctrlsToResize)
							MoveSize(ctrl, value);
					// меняем положение
					if (ctrlsToMove != null)
						foreach (Control ctrl in ctrlsToMove)
							MovePosAfter(ctrlMain, ctrl, value);
					// меняем положение и размеры
					if (ctrlsToMoveAndResize != null)
						foreach (Control ctrl in ctrlsToMoveAndResize)
							MovePosSizeAfter(ctrlMain, ctrl, value);
				}
			}
		}
	}
}
