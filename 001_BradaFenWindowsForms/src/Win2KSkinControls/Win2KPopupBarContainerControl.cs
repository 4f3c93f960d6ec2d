/*
 * Computes screen positions for skinned popup menus, measured against the primary monitor.
 */
using System.Drawing;
using System.Windows.Forms;

namespace BradaFen.Windows.Forms.Win2KSkinControls
{
	internal class Win2KFloatingBarContainerControl : FloatingBarContainerControl
	{
		public Win2KFloatingBarContainerControl() { }
	}

	internal class Win2KPopupBarContainerControl : PopupBarContainerControl 
	{
		public Win2KPopupBarContainerControl()
			: base() { }

		/// <summary>
		/// Opens below the parent, or above it when it would run past the bottom and the parent
		/// sits in the lower half. For a 768-pixel-high screen, a parent 20 high at Y 700 and a
		/// popup 200 high: 374 &lt; 700 and 920 ≥ 768, so Y becomes 500. X is then clamped to the
		/// screen.
		/// </summary>
		protected override Point CalcFLHLocation(Control parent) {
			Point pt = parent.PointToScreen(Point.Empty);

			bool bShowAbove = (SystemInformation.PrimaryMonitorSize.Height - parent.Height) / 2 < pt.Y;

			if (pt.Y + parent.Height + this.Height >= SystemInformation.PrimaryMonitorSize.Height  && bShowAbove != false)
				pt.Y -= Height;
			else
				pt.Y += parent.Height;

			if (this.ReverseLocation)
				pt.X += parent.Width - Width;

			if (pt.X + Width > SystemInformation.PrimaryMonitorSize.Width)
				pt.X -= (pt.X + Width - SystemInformation.PrimaryMonitorSize.Width);
			else if (pt.X < 0)
				pt.X = 0;

			return pt;
		}

		/// <summary>
		/// Opens to the right of the parent. ReverseLocation aligns its bottom edge with the
		/// parent's, and Y is then clamped to the screen.
		/// </summary>
		protected override Point CalcFLVLocation(Control parent) {
			Point pt = parent.PointToScreen(Point.Empty);

			pt.X += parent.Width;

			// Flips to the left only when the parent's right edge is past mid-screen and the flyout
			// overflows the right side.
			bool bNeedCorrect = SystemInformation.PrimaryMonitorSize.Width / 2 < pt.X;

			if (pt.X + Width >= SystemInformation.PrimaryMonitorSize.Width) {
				if (bNeedCorrect) pt.X -= Width + parent.Width;
			}

			if (this.ReverseLocation)
				pt.Y += parent.Height - Height;

			if (pt.Y + Height > SystemInformation.PrimaryMonitorSize.Height)
				pt.Y -= (pt.Y + Height - SystemInformation.PrimaryMonitorSize.Height);
			else if (pt.Y < 0)
				pt.Y = 0;

			return pt;
		}
	}
}
