/*
 * Implements the four thin resize edges of a floating bar container. Each edge keeps the DockStyle
 * it was built with and lays itself out against the parent's client rectangle whenever the parent
 * resizes. It paints a strip in the border brush, and on mouse down it brings the parent forward
 * and starts sizing from that side. The four subclasses only fix the side and the matching cursor.
 */
using System.Drawing;
using System.Windows.Forms;

namespace BradaFen.Windows.Forms.WinXPSkinControls
{
	internal class WinXPFloatingBarContainerBorder : WinXPBarContainerControlBase
	{
		private DockStyle dockStyle;
		public WinXPFloatingBarContainerBorder(DockStyle dockStyle, Cursor cursor)
		{
			this.dockStyle = dockStyle;
			Cursor = cursor;
		}

		protected override void OnMouseDown(System.Windows.Forms.MouseEventArgs e)
		{
			// Parent is cast to FloatingBarContainerControl without a check, so these edges must
			// sit in such a container. The z-order update runs before sizing starts.
			base.OnMouseDown (e);
			((FloatingBarContainerControl)Parent).UpdateZOrder();
			((FloatingBarContainerControl)Parent).StartSizing(dockStyle);
		}

		protected override void OnParentSizeChanged()
		{
			base.OnParentSizeChanged();
			Rectangle bounds = Parent.ClientRectangle;
			// Top and bottom edges span the full width at 2 pixels high. Side edges are 3 wide and
			// stop 2 pixels short at the top and bottom. For example, a 100x60 parent puts the
			// right edge at (97,2) with size 3x56.
			if(dockStyle == DockStyle.Top)
			{
				bounds.Height = 2;
			} 
			else if(dockStyle == DockStyle.Bottom)
			{
				bounds.Offset(0, bounds.Height - 2);
				bounds.Height = 2;
			} 
			else if(dockStyle == DockStyle.Left)
			{
				bounds.Offset(0, 2);
				bounds.Width = 3;
				bounds.Height -= 4;
			} 
			else if(dockStyle == DockStyle.Right)
			{
				bounds.Offset(bounds.Width-3, 2);
				bounds.Width = 3;
				bounds.Height -= 4;
			} 
			Bounds = bounds;
			Invalidate();
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			base.OnPaint (e);
			Rectangle rect = ClientRectangle;
			// Side edges shift the main fill one pixel outward. This leaves the inner column empty
			// except for one-pixel dots at its top and bottom.
			if(dockStyle == DockStyle.Left)
			{
				rect.Offset(-1, 0);
				e.Graphics.FillRectangle(
					WinXPSkin.Brushes.FloatingBarContainerBorder, 
					new Rectangle(new Point(Width - 1, 0), new Size(1, 1)));
				e.Graphics.FillRectangle(
					WinXPSkin.Brushes.FloatingBarContainerBorder, 
					new Rectangle(new Point(Width - 1, Height - 1), new Size(1, 1)));
			}
			else if(dockStyle == DockStyle.Right)
			{
				rect.Offset(1, 0);
				e.Graphics.FillRectangle(
					WinXPSkin.Brushes.FloatingBarContainerBorder, 
					new Rectangle(new Point(0, 0), new Size(1, 1)));
				e.Graphics.FillRectangle(
					WinXPSkin.Brushes.FloatingBarContainerBorder, 
					new Rectangle(new Point(0, Height - 1), new Size(1, 1)));
			}

			e.Graphics.FillRectangle(
				WinXPSkin.Brushes.FloatingBarContainerBorder, 
				rect);
		}
	}

	internal class WinXPFloatingBarContainerTopBorder : WinXPFloatingBarContainerBorder
	{
		public WinXPFloatingBarContainerTopBorder() : base(DockStyle.Top, Cursors.SizeNS)
		{
		}
	}

	internal class WinXPFloatingBarContainerBottomBorder : WinXPFloatingBarContainerBorder
	{
		public WinXPFloatingBarContainerBottomBorder() : base(DockStyle.Bottom, Cursors.SizeNS)
		{
		}
	}

	internal class WinXPFloatingBarContainerLeftBorder : WinXPFloatingBarContainerBorder
	{
		public WinXPFloatingBarContainerLeftBorder() : base(DockStyle.Left, Cursors.SizeWE)
		{
		}
	}

	internal class WinXPFloatingBarContainerRightBorder : WinXPFloatingBarContainerBorder
	{
		public WinXPFloatingBarContainerRightBorder() : base(DockStyle.Right, Cursors.SizeWE)
		{
		}
	}
}
