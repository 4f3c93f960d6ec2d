/*
 * Sizes and draws toolbar buttons in horizontal or vertical bar layouts. The control captures
 * input once it gains input focus and releases it on mouse up, and it reports a disabled view
 * state whenever its item is disabled. The core measures image plus optional text for MinimumSize,
 * draws the image with a raised shadow while hovered, and picks text brushes from disabled,
 * pressed and sub-bar state. Checked items are shown by drawing the focus rectangle as a
 * background, using checked brushes.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.Windows.Forms;

namespace BradaFen.Windows.Forms.WinXPSkinControls
{
	internal class WinXPToolBarItemControl : WinXPBarItemControl
	{
		public WinXPToolBarItemControl(IBarItem item) : base(item)
		{
		}

		protected override WinXPBarItemControl.WinXPBarItemControlCore CreateCore()
		{
			return new WinXPToolBarItemControlCore(this);
		}

		public override void OnGotInputFocus()
		{
			InputCapture = true;
			base.OnGotInputFocus();
		}

		public override void OnMouseUp(Point p)
		{
			InputCapture = false;
			base.OnMouseUp(p);
		}

		/// <summary>
		/// A disabled item reports DISABLED regardless of hover or press state.
		/// </summary>
		protected override BarItemControl.ViewState CurrentViewState
		{
			get
			{
				if(BarItem.Disabled)
					return BarItemControl.ViewState.DISABLED;
				return base.CurrentViewState;
			}
		}

		internal class WinXPToolBarItemControlCore : WinXPBarItemControl.WinXPBarItemControlCore
		{
			public WinXPToolBarItemControlCore(BarItemControl impl) : base(impl)
			{
			}

			/// <summary>
			/// Checked items get the checked-item background, a lighter or darker variant depending
			/// on highlight; other items keep the base brush.
			/// </summary>
			protected override Brush FocusRectBrush
			{
				get
				{
					if(BarItem is IBarCheckItem && ((IBarCheckItem)BarItem).Checked)
					{
						if(IsHighlighted)
							return WinXPSkin.Brushes.PopupCheckItemHighlightedBackground;
						else
							return WinXPSkin.Brushes.PopupCheckItemBackground;
					}
					else
						return base.FocusRectBrush;
				}
			}

			public override Size MinimumSize
			{
				get
				{
					// An image adds 3 pixels on each side; text is measured with a throwaway
					// Graphics and added beside the image (horizontal) or under it (vertical).
					Size s = Size.Empty;

					if(BarItemsLayout == BarItemsLayout.Horizontal)
					{
						if(BarItem.Image != null)
						{
							s = Impl.BarItem.ActualImageSize;
							s += new Size(6, 6);
						}
						// && binds tighter than ||, so text is measured when there is no image, or
						// when AlwaysShowText is set and the text is not empty. With a 16x16 image
						// and text measuring 40x13: 22 + 2 + 40 = 64 wide and max(22, 13 + 4) = 22
						// high.
						if(BarItem.Image==null || BarItem.AlwaysShowText && Text.Length > 0)
						{
							Graphics graphics = CreateGraphics();
							SizeF textSize = graphics.MeasureString(Text, Font, int.MaxValue, WinXPSkin.StringFormats.ToolbarTextHorizontal);
							graphics.Dispose();
							if(s != Size.Empty)
								s = new Size(s.Width + 2 + (int)Math.Ceiling(textSize.Width), Math.Max(s.Height, (int)Math.Ceiling(textSize.Height) + 4));
							else
								s = textSize.ToSize() + new Size(4, 4);
						}
					}
					else
					{
						// Vertical layout stacks text under the image: width is the larger of the
						// two, height is the sum plus 2.
						if(BarItem.Image != null)
						{
							s = Impl.BarItem.ActualImageSize;
							s += new Size(6, 6);
						}
						if(BarItem.Image==null || BarItem.AlwaysShowText && Text.Length > 0)
						{
							Graphics graphics = CreateGraphics();
							SizeF textSize = graphics.MeasureString(Text, Font, int.MaxValue, WinXPSkin.StringFormats.ToolbarTextVertical);
							graphics.Dispose();
							if(s != Size.Empty)
								s = new Size(Math.Max(s.Width, (int)Math.Ceiling(textSize.Width) + 4), s.Height + 2 + (int)Math.Ceiling(textSize.Height));
							else
								s =  textSize.ToSize() + new Size(4, 4);
						}
					}

					return s;
				}
			}

			public override void DrawFocusRect(Graphics graphics)
			{
				// A disabled item shows no focus fill; only a checked one gets a one-pixel
				// separator-coloured outline, shrunk by 1 so the pen stays inside the client area.
				if(BarItem.Disabled)
				{
					if(BarItem is IBarCheckItem && ((IBarCheckItem)BarItem).Checked)
					{
						Rectangle r = Impl.ClientRectangle;
						r.Width -= 1;
						r.Height -= 1;
						graphics.DrawRectangle(WinXPSkin.Pens.Separator, r);
					}
					return;
				}
				base.DrawFocusRect(graphics);
			}

			public override void DrawContent(Graphics graphics)
			{
				IBarCheckItem checkItem = BarItem as IBarCheckItem;

				bool isChecked = false;
				if(checkItem != null)
				{
					isChecked = checkItem.Checked;
					// A checked item that is not highlighted still needs its checked background,
					// so the focus rectangle is painted here as that background.
					if(isChecked && !IsHighlighted)
						DrawFocusRect(graphics);
				}
				Rectangle dr = Rectangle.Empty;

				if(BarItemsLayout == BarItemsLayout.Horizontal)
				{
					if(BarItem.Image != null)
					{
						dr = new Rectangle(Point.Empty, BarItem.ActualImageSize);
						// Disabled items draw only the image shadow, at a 3-pixel margin and
						// centred across the bar.
						if(BarItem.Disabled)
						{
							dr.Offset(3,  (Size.Height -  dr.Height) / 2);
							((ICoolBarsUIItem)BarItem).DrawImageShadow(graphics, dr, WinXPSkin.Colors.BarControlBack);
						}
						else if(!IsHighlighted || (IsPressed && IsMouseOver) || isChecked)
						{
							dr.Offset(3,  (Size.Height -  dr.Height) / 2);
							BarItem.DrawImage(graphics, dr);
						}
						else
						{
							// Hovered, not pressed and not checked: the shadow is drawn 1 pixel
							// right and down, and the image 2 pixels up-left of it, so it looks
							// raised. The final offset returns dr to x = 4 - 2 + 1 = 3, the same
							// position as the flat case, so text placement does not move.
							dr.Offset(4,  (Size.Height -  dr.Height) / 2 + 1);
							((ICoolBarsUIItem)BarItem).DrawImageShadow(graphics, dr,  WinXPSkin.Colors.BarControlBack);
							dr.Offset(-2,-2);
							BarItem.DrawImage(graphics, dr);
							dr.Offset(1, 1);
						}
					}
					// With no image dr stays empty, so text starts at x = 2; otherwise it follows
					// 2 pixels after the image.
					if(dr == Rectangle.Empty || BarItem.AlwaysShowText)
					{
						SizeF stringSize = graphics.MeasureString(Text, Font, int.MaxValue, WinXPSkin.StringFormats.ToolbarTextHorizontal);
                        graphics.DrawString(Text, Font,
                            BarItem.Disabled ?
							WinXPSkin.Brushes.DisabledMenuText :
							(!(Impl is SubBarControl) && IsPressed && IsMouseOver) ?
							WinXPSkin.Brushes.InvertedMenuText :
							WinXPSkin.Brushes.MenuText,
                            new Point(dr.Right + 2, (Size.Height - (int)stringSize.Height) / 2), WinXPSkin.StringFormats.ToolbarTextHorizontal);
					}
				}
				else
				{
					if(BarItem.Image != null)
					{
						dr = new Rectangle(Point.Empty, BarItem.ActualImageSize);
						if(BarItem.Disabled)
						{
							dr.Offset((Size.Width - dr.Width) / 2, 3);
							((ICoolBarsUIItem)BarItem).DrawImageShadow(graphics, dr,  WinXPSkin.Colors.BarControlBack);
						}
						else if(!IsHighlighted || (IsPressed && IsMouseOver) || isChecked)
						{
							dr.Offset((Size.Width - dr.Width) / 2, 3);
							BarItem.DrawImage(graphics, dr);
						}
						else
						{
							dr.Offset((Size.Width - dr.Width) / 2 + 1, 4);
							((ICoolBarsUIItem)BarItem).DrawImageShadow(graphics, dr,  WinXPSkin.Colors.BarControlBack);
							dr.Offset(-2,-2);
							BarItem.DrawImage(graphics, dr);
							dr.Offset(1, 1);
						}
					}
					if(dr == Rectangle.Empty || BarItem.AlwaysShowText)
					{
						SizeF stringSize = graphics.MeasureString(Text, Font, int.MaxValue, WinXPSkin.StringFormats.ToolbarTextVertical);
						graphics.DrawString(Text, Font,
							BarItem.Disabled ?
							WinXPSkin.Brushes.DisabledMenuText :
							(!(Impl is SubBarControl) && IsPressed && IsMouseOver) ?
							WinXPSkin.Brushes.InvertedMenuText :
							WinXPSkin.Brushes.MenuText,
							new Point((Size.Width - (int)stringSize.Width) / 2, dr.Bottom + 2), WinXPSkin.StringFormats.ToolbarTextVertical);
					}
				}
			}
		}
	}
}
