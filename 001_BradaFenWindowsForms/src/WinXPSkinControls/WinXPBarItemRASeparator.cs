/*
 * Provides a separator item drawn as a zig-zag hatched stripe. A private core, made through
 * CreateCore, holds its sizing and drawing. The stripe runs across the bar's layout direction, and
 * the focus frame is drawn only during customize-mode rendering.
 */
using System.Drawing;

namespace BradaFen.Windows.Forms.WinXPSkinControls
{
	internal class  WinXPBarItemRASeparator : WinXPBarItemControl
	{
		public WinXPBarItemRASeparator(IBarItem item) : base(item)
		{
		}

        public override bool CanControlUIChain {
            get {
                return false;
            }
        }

		protected override WinXPBarItemControlCore CreateCore()
		{
			return new WinXPBarItemRASeparatorCore(this);
		}

		private class WinXPBarItemRASeparatorCore : WinXPBarItemControlCore
		{
			public WinXPBarItemRASeparatorCore(BarItemControl impl) : base(impl) {}

			public override System.Drawing.Size MinimumSize 
			{
				get
				{
					return new Size(7, 7);
				}
			}

			public override void DrawContent (Graphics graphics)
			{
				System.Drawing.Drawing2D.HatchBrush brush = new System.Drawing.Drawing2D.HatchBrush(
					System.Drawing.Drawing2D.HatchStyle.ZigZag, 
					SystemColors.MenuText, Parent.BackColor);
	
				// A horizontal bar gets a 3-wide stripe inset 2 pixels from each edge, and a
				// vertical bar gets a 3-high one.
				if(Impl.BarControl.BarItemsLayout == BarItemsLayout.Horizontal)
					graphics.FillRectangle(brush, 2, 2, 3, Height - 4);
				else
					graphics.FillRectangle(brush, 2, 2, Width - 4, 3);
				
				brush.Dispose();
			}

			public override void DrawFocusRect (Graphics graphics)
			{
				if(InCustomizeModeRendering)
				{
					base.DrawFocusRect (graphics);
				}
			}
		}
	}
}
