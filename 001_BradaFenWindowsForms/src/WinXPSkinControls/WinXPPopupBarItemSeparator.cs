/*
 * Provides the popup menu separator. It reuses the popup item core so it can read the parent's
 * shared LeftPartWidth. It draws the left strip and a line from 4 pixels past it to the right
 * edge. In customize-mode rendering the focus frame is a solid black fill, and a highlighted
 * separator draws nothing.
 */
using System.Drawing;

namespace BradaFen.Windows.Forms.WinXPSkinControls
{
	internal class WinXPPopupBarItemSeparator : WinXPBarItemSeparator
	{
		public WinXPPopupBarItemSeparator(IBarItem item) : base(item)
		{
		}

		protected override WinXPBarItemControlCore CreateCore()
		{
			return new WinXPPopupBarItemSeparatorCore(this);
		}

		private class WinXPPopupBarItemSeparatorCore : WinXPPopupBarItemControl.WinXPPopupBarItemControlCore
		{
			public WinXPPopupBarItemSeparatorCore(BarItemControl impl) : base(impl) {}

			public override System.Drawing.Size MinimumSize 
			{
				get
				{
					return new Size(3, 3);
				}
			}

			public override void DrawContent (Graphics graphics)
			{
				if(Impl.IsHighlighted && InCustomizeModeRendering)
					return;

				graphics.FillRectangle(
					WinXPSkin.Brushes.PopupBarLeftPart, 
					new Rectangle(Point.Empty, new Size(Parent.LeftPartWidth, Size.Height)));
				graphics.DrawLine(
					WinXPSkin.Pens.Separator, 
					Parent.LeftPartWidth + 4, 1, Width, 1);
			}

			public override void DrawFocusRect (Graphics graphics)
			{
				if(InCustomizeModeRendering)
				{
					graphics.FillRectangle(System.Drawing.Brushes.Black, ClientRectangle);
				}
			}
		}
	}
}
