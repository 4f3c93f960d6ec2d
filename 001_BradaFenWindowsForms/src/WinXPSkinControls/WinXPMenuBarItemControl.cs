/*
 * Provides the top-level menu item, which shows text only. Its core sizes itself from the measured
 * caption plus padding and draws the caption 6 pixels from its leading edge, centered across the
 * bar. Mouse enter and move reach the base handling only for enabled items, and ReflectPressed is
 * always false.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace BradaFen.Windows.Forms.WinXPSkinControls
{
	internal class WinXPMenuBarItemControl : WinXPBarItemControl
	{
		public WinXPMenuBarItemControl(IBarItem item) : base(item)
		{
		}

		protected override WinXPBarItemControlCore CreateCore()
		{
			return new WinXPMenuBarItemControlCore(this);
		}

		public override void OnMouseEnter()
		{
			// A disabled item skips the base handling entirely.
			if(!BarItem.Disabled)
				base.OnMouseEnter ();
		}

		public override void OnMouseMove (System.Drawing.Point p)
		{
			if(!BarItem.Disabled)
				base.OnMouseMove (p);
		}

		internal class WinXPMenuBarItemControlCore : WinXPBarItemControlCore
		{
			public WinXPMenuBarItemControlCore(BarItemControl impl) : base(impl) {}

			public override bool ReflectPressed
			{
				get
				{
					return false;
				}
			}

			public override Size MinimumSize 
			{
				get
				{
					Graphics g = CreateGraphics();
					// Horizontal layout pads the width by 10 and the height by 4, and vertical
					// layout does the reverse. For example, text measuring 30.2x13 gives 41x17 in
					// horizontal layout.
					if(BarItemsLayout == BarItemsLayout.Horizontal)
					{
						SizeF size = g.MeasureString (Text, Font, int.MaxValue, WinXPSkin.StringFormats.MenuTextHorizontal);
						g.Dispose();
						return new Size((int)Math.Ceiling(size.Width) + 10, (int)Math.Ceiling(size.Height) + 4);
					}
					else
					{
						SizeF size = g.MeasureString (Text, Font, int.MaxValue, WinXPSkin.StringFormats.MenuTextVertical);
						g.Dispose();
						return new Size((int)Math.Ceiling(size.Width) + 4, (int)Math.Ceiling(size.Height) + 10);
					}
				}
			}

			public override void DrawContent (Graphics graphics)
			{
				if(BarItemsLayout == BarItemsLayout.Horizontal)
				{
					SizeF size = graphics.MeasureString (Text, Font, int.MaxValue, WinXPSkin.StringFormats.MenuTextHorizontal);
					// The text is centered using its rounded-up height; for example, a 17-high
					// item with 13-high text starts at y 2.
					graphics.DrawString(Text, Font, 
						BarItem.Disabled ? WinXPSkin.Brushes.DisabledMenuText : WinXPSkin.Brushes.MenuText, 
						new Point(6, (Size.Height - (int)Math.Ceiling(size.Height))/2), WinXPSkin.StringFormats.MenuTextHorizontal);
				}
				else
				{
					SizeF size = graphics.MeasureString (Text, Font, int.MaxValue, WinXPSkin.StringFormats.MenuTextVertical);
					graphics.DrawString(Text, Font, 
						BarItem.Disabled ? WinXPSkin.Brushes.DisabledMenuText : WinXPSkin.Brushes.MenuText, 
						new Point((Size.Width-(int)Math.Ceiling(size.Width))/2, 6), WinXPSkin.StringFormats.MenuTextVertical);
				}
			}
		}
	}
}
