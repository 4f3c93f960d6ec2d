/*
 * Draws the grip strip at the edge of a bar and keeps its size in step with the parent control.
 * The parent's SizeChanged event resizes it along the bar's layout axis. OnParentChanged detaches
 * the handler from the old parent before attaching it to the new one, and Dispose detaches it too.
 * So at most one parent holds the handler at a time.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace BradaFen.Windows.Forms.WinXPSkinControls
{
	internal class WinXPBarDragControl : BradaFen.Windows.Forms.BarDragControl
	{
		/// <summary>
		/// Built once in the constructor, and this one instance is used for every subscribe and
		/// unsubscribe.
		/// </summary>
		private EventHandler ParentSizeChanged;
		public WinXPBarDragControl()
		{
			ParentSizeChanged = new EventHandler(OnParentSizeChanged);
			BackColor = WinXPSkin.Colors.BarControlBack;

			SetStyle(ControlStyles.Selectable, false);
			TabStop=false;
			Size = new Size(5, 5);
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && prevParent != null) 
			{
				prevParent.SizeChanged -= ParentSizeChanged;
				prevParent = null;
			}
			base.Dispose (disposing);
		}

		protected override void OnPaint(System.Windows.Forms.PaintEventArgs e)
		{
			base.OnPaint (e);
			Rectangle rect = ClientRectangle;
			// A rectangle narrower than it is tall gets the horizontal-layout brush. For example,
			// a 5x30 control is filled as 3x26 at (1,2).
			if(rect.Width < rect.Height)
			{
				rect.Offset(1, 2);
				rect.Size = rect.Size - new Size(2, 4);
				e.Graphics.FillRectangle(WinXPSkin.Brushes.BarDragControlHorisontal, rect);
			}
			else
			{
				rect.Offset(2, 1);
				rect.Size = rect.Size - new Size(4, 2);
				e.Graphics.FillRectangle(WinXPSkin.Brushes.BarDragControlVertical, rect);
			}
		}

		Control prevParent = null;
		protected override void OnParentChanged(System.EventArgs e)
		{
			base.OnParentChanged (e);
			if(prevParent != null)
				prevParent.SizeChanged -= ParentSizeChanged;
			prevParent = Parent;
			if(prevParent != null)
				prevParent.SizeChanged += ParentSizeChanged;
		}

		private void OnParentSizeChanged(object sender, EventArgs e)
		{
			// A horizontal bar gets a 5-wide grip that is 4 pixels shorter than the parent; for
			// example, a 24-high parent gives 5x20. A vertical bar gets the same size rotated.
			if(BarControl.BarItemsLayout == BarItemsLayout.Horizontal)
				Size = new Size(5, Parent.Size.Height - 4);
			else
				Size = new Size(Parent.Size.Width - 4, 5);
		}

		public override void OnGotInputFocus()
		{
			base.OnGotInputFocus ();
		}

		public override void OnLostFocus()
		{
			base.OnLostFocus ();
		}
	}
}
