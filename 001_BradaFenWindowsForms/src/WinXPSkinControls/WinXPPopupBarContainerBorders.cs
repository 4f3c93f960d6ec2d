/*
 * Builds the four thin border strips around a popup bar container. Each strip repositions itself
 * from its parent's client rectangle whenever the parent resizes, and paints itself with border
 * and background brushes. The gap variant then paints a one-pixel segment in the left-part colour
 * along the stretch of its edge that faces the item which opened the popup, but only on edges that
 * cross the item's bar direction. The four leaf classes fix the dock side.
 */
using System.Drawing;
using System.Windows.Forms;

namespace BradaFen.Windows.Forms.WinXPSkinControls
{
	internal class WinXPPopupBarContainerBorder : WinXPBarContainerControlBase
	{
		protected DockStyle dockStyle;

		public WinXPPopupBarContainerBorder(DockStyle dockStyle)
		{
			this.dockStyle = dockStyle;
		}

		protected override void OnParentSizeChanged()
		{
			base.OnParentSizeChanged ();
			// For a 100x50 parent: Top gives (1,0,98,2), Bottom (1,48,98,2), Left (0,0,1,50),
			// Right (99,0,1,50).
			Rectangle r = Parent.ClientRectangle;
			if(dockStyle == DockStyle.Top)
			{
				r.Offset(1, 0);
				r.Height = 2;
				r.Width -= 2;
			}
			else if(dockStyle == DockStyle.Bottom)
			{
				r.Offset(1, r.Height - 2);
				r.Height = 2;
				r.Width -= 2;
			}
			else if(dockStyle == DockStyle.Left)
			{
				r.Width = 1;
			}
			else if(dockStyle == DockStyle.Right)
			{
				r.Offset(r.Width - 1, 0);
				r.Width = 1;
			}
			Bounds = r;
		}

		/// <summary>
		/// Top strips fill row 1 with the control background and row 0 with the border; Bottom does
		/// the reverse; Left and Right fill their single column with the border brush.
		/// </summary>
		protected override void OnPaint(PaintEventArgs e)
		{
			base.OnPaint (e);
			Rectangle r = ClientRectangle;
			if(dockStyle == DockStyle.Top)
			{
				r.Height = 1;
				r.Offset(0, 1);
				e.Graphics.FillRectangle(WinXPSkin.Brushes.PopupBarControlBack, r);
				r.Offset(0, -1);
			}
			else if(dockStyle == DockStyle.Bottom)
			{
				r.Height = 1;
				e.Graphics.FillRectangle(WinXPSkin.Brushes.PopupBarControlBack, r);
				r.Offset(0, 1);
			}
			e.Graphics.FillRectangle(WinXPSkin.Brushes.PopupBarContainerBorder, r);
		}
	}

	internal class WinXPPopupBarContainerGapBorder : WinXPPopupBarContainerBorder
	{
		public WinXPPopupBarContainerGapBorder(DockStyle dock):base(dock)
		{
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			base.OnPaint (e);
			IBarContainer container = Parent as IBarContainer;
			if(container != null && container.Parent != null)
			{
				BarItemControl control = container.Parent as BarItemControl;
				if(control == null)
					return;

				// An item that is not on a bar is treated as lying in a horizontal layout.
				BarItemsLayout layout = control.BarControl == null ? BarItemsLayout.Horizontal : control.BarControl.BarItemsLayout;

				// A horizontal bar opens popups above or below, so only the Top and Bottom strips
				// are painted; a vertical bar uses only Left and Right.
				if(layout == BarItemsLayout.Horizontal)
				{
					if(dockStyle == DockStyle.Left || dockStyle == DockStyle.Right)
						return;
				}
				else
				{
					if(dockStyle == DockStyle.Top || dockStyle == DockStyle.Bottom)
						return;
				}
				Rectangle r = ClientRectangle;
				// Maps the owning item's screen rectangle into this strip's coordinates, then
				// trims one pixel from each end so the painted segment stays inside the item's
				// frame.
				Rectangle ir = RectangleToClient(control.RectangleToScreen(control.ClientRectangle));
				if(layout == BarItemsLayout.Horizontal)
				{
					ir.X++;
					ir.Width -= 2;
					r.Intersect(ir);
					if(r.Height > 0)
					{
						r.Height = 1;
						e.Graphics.FillRectangle(WinXPSkin.Brushes.PopupBarLeftPart, r);
					}
				}
				else
				{
					ir.Y++;
					ir.Height -= 2;
					r.Intersect(ir);
					if(r.Width > 0)
					{
						r.Width = 1;
						e.Graphics.FillRectangle(WinXPSkin.Brushes.PopupBarLeftPart, r);
					}
				}
			}
		}
	}
	
	internal class WinXPPopupBarContainerTopBorder : WinXPPopupBarContainerGapBorder 
	{
		public WinXPPopupBarContainerTopBorder() : base(DockStyle.Top)
		{
		}
	}

	internal class WinXPPopupBarContainerBottomBorder : WinXPPopupBarContainerGapBorder 
	{
		public WinXPPopupBarContainerBottomBorder() : base(DockStyle.Bottom)
		{
		}
	}

	internal class WinXPPopupBarContainerLeftBorder : WinXPPopupBarContainerGapBorder 
	{
		public WinXPPopupBarContainerLeftBorder() : base(DockStyle.Left)
		{
		}
	}

	internal class WinXPPopupBarContainerRightBorder : WinXPPopupBarContainerGapBorder 
	{
		public WinXPPopupBarContainerRightBorder() : base(DockStyle.Right)
		{
		}
	}
}
