/*
 * Provides the plain line separator for bars. Its private core reports a 7x7 minimum, draws one
 * skin-colored line across the layout direction, and draws a focus frame only during
 * customize-mode rendering.
 */
using System.Drawing;

namespace BradaFen.Windows.Forms.WinXPSkinControls
{
	internal class WinXPBarItemSeparator :  WinXPBarItemControl
	{
		public WinXPBarItemSeparator(IBarItem item) : base(item)
		{
		}

        public override bool CanControlUIChain {
            get {
                return false;
            }
        }

		protected override WinXPBarItemControlCore CreateCore()
		{
			return new WinXPBarItemSeparatorCore(this);
		}

		private class WinXPBarItemSeparatorCore : WinXPBarItemControlCore
		{
			public WinXPBarItemSeparatorCore(BarItemControl impl) : base(impl) {}

			public override System.Drawing.Size MinimumSize 
			{
				get
				{
					return new Size(7, 7);
				}
			}

			public override void DrawContent (Graphics graphics)
			{
				// The line sits 3 pixels in, at the middle of the 7-pixel minimum. It is vertical
				// on horizontal bars and horizontal otherwise.
				if(Impl.BarControl.BarItemsLayout == BarItemsLayout.Horizontal)
					graphics.DrawLine(WinXPSkin.Pens.Separator, 3, 0, 3, Height);
				else
					graphics.DrawLine(WinXPSkin.Pens.Separator, 0, 3, Width, 3);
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
