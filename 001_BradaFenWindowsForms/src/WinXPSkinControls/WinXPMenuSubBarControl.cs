/*
 * Gives the sub bar control the menu look. While its popup loop runs, the item reports itself
 * pressed, highlighted and moused-over. Its core reuses the menu item's text sizing and drawing
 * and changes only the focus frame drawn while pressed.
 */
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace BradaFen.Windows.Forms.WinXPSkinControls
{
	internal class WinXPMenuSubBarControl : WinXPSubBarControl
	{
		public WinXPMenuSubBarControl(IBar item)
			: base(item)
		{
		}

		protected override WinXPBarItemControl.WinXPBarItemControlCore CreateCore()
		{
			return new WinXPMenuSubBarControlCore(this);
		}

		public override bool IsPressed 
		{
			get
			{
				return base.IsPressed || IsInPopupLoop;
			}
		}

		public override bool IsHighlighted
		{
			get
			{
				return base.IsHighlighted || IsInPopupLoop;
			}
		}

		public override bool IsMouseOver
		{
			get
			{
				return base.IsMouseOver || IsInPopupLoop;
			}
		}

		internal class WinXPMenuSubBarControlCore : WinXPMenuBarItemControl.WinXPMenuBarItemControlCore
		{
			public WinXPMenuSubBarControlCore(BarItemControl impl) : base (impl) {}

			public override void DrawFocusRect(Graphics graphics)
			{
				// When pressed, each nested frame moves one pixel inward on every side. In
				// customize mode with input focus, it draws a border ring and two black rings,
				// then fills what is left with the parent's back color.
				if(IsPressed)
				{
					if(InCustomizeModeRendering && Impl.InputFocused)
					{
						Rectangle rect = ClientRectangle;
						rect.Width--;
						rect.Height--;
						graphics.DrawRectangle(WinXPSkin.Pens.FloatingBarContainerBorder, rect);
						rect.Width -= 2;
						rect.Height -= 2;
						rect.X++;
						rect.Y++;
						graphics.DrawRectangle(System.Drawing.Pens.Black, rect);
						rect.Width -= 2;
						rect.Height -= 2;
						rect.X++;
						rect.Y++;
						graphics.DrawRectangle(System.Drawing.Pens.Black, rect);
						rect.Width -= 2;
						rect.Height -= 2;
						rect.X++;
						rect.Y++;
						Brush brush = new SolidBrush(Parent.BackColor);
						graphics.FillRectangle(brush,rect);
						brush.Dispose();
					}
					else
					{
						// Otherwise it draws one border ring and fills the inside with the
						// overridable BackColor.
						Rectangle rect = ClientRectangle;
						rect.Width--;
						rect.Height--;
						graphics.DrawRectangle(WinXPSkin.Pens.FloatingBarContainerBorder, rect);
						rect.Width--;
						rect.Height--;
						rect.X++;
						rect.Y++;
						Brush brush = new SolidBrush(BackColor);
						graphics.FillRectangle(brush,rect);
						brush.Dispose();
					}
				}
				else
					base.DrawFocusRect (graphics);
			}

			protected virtual Color BackColor
			{
				get
				{
					return Parent.BackColor;
				}
			}
		}
	}
}
