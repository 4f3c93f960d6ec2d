/*
 * Handles a toolbar button that opens a sub-bar and, when Combined, also acts as a split button
 * for the bar's default item. A press in the right-hand arrow zone opens the popup through the
 * base class; a press elsewhere on the button focuses and presses it, and a release over the
 * button without an open popup fires the default item. The core sizes and draws the default item's
 * image with a dropdown arrow at the right edge, and paints separate focus areas for the two
 * halves. When not Combined, sizing, drawing and mouse handling fall back to the ordinary toolbar
 * behaviour.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.Windows.Forms;

namespace BradaFen.Windows.Forms.WinXPSkinControls
{
	internal class WinXPToolSubBarControl : WinXPSubBarControl
	{
		public override void OnMouseUp(Point p)
		{
			// Read before the base call, because the base call may end the popup loop.
			bool wasInPopupLoop = IsInPopupLoop;
			base.OnMouseUp(p);
			// Once no popup is open, focus is released; replaying a move for a pointer still over
			// the button refreshes its hover look.
			if(!IsInPopupLoop && InputFocused)
			{
				BarManager.InputFocus = null;
				if(ClientRectangle.Contains(p))
					OnMouseMove(p);

				// A release that closes an open popup, or that is off the button, must not also fire
				// the default item.
				if(!wasInPopupLoop && BarItem != null && ClientRectangle.Contains(p))
				{
					IBarItem defItem = ((IBar)BarItem).DefaultItem;
					if(defItem != null && !defItem.Disabled)
					{
						defItem.FireClick();
					}
				}
			}
		}
 
		public bool Combined
		{
			get
			{
				return BarItem != null &&( (IBar)BarItem).Combined;
			}
		}

		public override void OnMouseDown(Point p)
		{
			IBarItem defItem = ((IBar)BarItem).DefaultItem;
			// Split-button handling applies only when Combined, outside customize mode and popup
			// loops, and with an enabled default item; otherwise the plain sub-bar behaviour runs.
			if(InCustomizeMode || IsInPopupLoop || defItem == null || defItem.Disabled || !Combined)
			{
				base.OnMouseDown(p);
				return;
			}

			if(ClientRectangle.Contains(p))
			{
				// The arrow zone is the rightmost 5 pixels plus the arrow image width: a 40-wide
				// button with a 5-wide arrow gets the zone x = 30 to 39.
				Rectangle rect = ClientRectangle;
				rect.Offset(rect.Width - 5 - WinXPSkin.Images.CustomizeBarHorizontal.Width, 0);
				rect.Width = 5 + WinXPSkin.Images.CustomizeBarHorizontal.Width;
				if(rect.Contains(p))
				{
					//display popup bar
					base.OnMouseDown(p);
					return;
				}
				else
				{
					// A press on the main part takes input focus and shows the button pressed; the
					// default item fires on release in OnMouseUp.
					FocusInput();
					SetPressed(true);
				}
			}
			else
			{
				// A press outside the button while it holds focus gets the default click handling.
				if(InputFocused)
					DefaultMouseClickBehavior(p);
			}

		}

		public WinXPToolSubBarControl(IBar item) : base(item)
		{
		}

		protected override WinXPBarItemControl.WinXPBarItemControlCore CreateCore()
		{
			return new WinXPToolSubBarControlCore(this);
		}

		internal class WinXPToolSubBarControlCore : WinXPToolBarItemControl.WinXPToolBarItemControlCore
		{
			public WinXPToolSubBarControlCore(BarItemControl impl) : base(impl)
			{
			}

			public IBar Bar
			{
				get
				{
					return (IBar)BarItem;
				}
			}

			public override Size MinimumSize
			{
				get
				{
					// The combined size always reserves the image area plus 6 even without text,
					// then adds the arrow image width plus 7 and keeps the height at least the
					// arrow height plus 6. With a 16x16 image and a 5x3 arrow this gives 22 + 12 =
					// 34 by 22.
					if(!Impl.Combined)
						return base.MinimumSize;

					Size s;

					if(BarItemsLayout == BarItemsLayout.Horizontal)
					{
						s = Impl.BarItem.ActualImageSize;
						s += new Size(6, 6);
						if(BarItem.AlwaysShowText && Text.Length > 0)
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
						s = Impl.BarItem.ActualImageSize;
						s += new Size(6, 6);
						if(BarItem.AlwaysShowText && Text.Length > 0)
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
					s.Width += WinXPSkin.Images.CustomizeBarHorizontal.Width + 7;
					s.Height = Math.Max(s.Height, WinXPSkin.Images.CustomizeBarHorizontal.Height + 6);
					return s;
				}
			}

			/// <summary>
			/// The image shown comes from the default item when there is one, otherwise from the
			/// bar itself.
			/// </summary>
			private IBarItem CurrentItem
			{
				get
				{
					if(Bar.DefaultItem == null)
						return BarItem;
					else
						return Bar.DefaultItem;
				}
			}

			public new WinXPToolSubBarControl Impl
			{
				get
				{
					return (WinXPToolSubBarControl)base.Impl;
				}
			}

			public override void DrawContent(Graphics graphics)
			{
				if(Impl.Combined)
				{
					Rectangle dr = Rectangle.Empty;

					if(BarItemsLayout == BarItemsLayout.Horizontal)
					{
						if(CurrentItem.Image != null)
						{
							// The rectangle is sized from the bar's image size even though
							// CurrentItem's image is drawn into it.
							dr = new Rectangle(Point.Empty, BarItem.ActualImageSize);
							if(CurrentItem.Disabled)
							{
								dr.Offset(3,  (Size.Height -  dr.Height) / 2);
								((ICoolBarsUIItem)CurrentItem).DrawImageShadow(graphics, dr,  WinXPSkin.Colors.BarControlBack);
							}
							else if((!IsHighlighted || IsPressed && IsMouseOver) && !Impl.IsInPopupLoop)
							{
								dr.Offset(3,  (Size.Height -  dr.Height) / 2);
								CurrentItem.DrawImage(graphics, dr);
							}
							else
							{
								dr.Offset(4,  (Size.Height -  dr.Height) / 2 + 1);
								if(!Impl.IsInPopupLoop)
									((ICoolBarsUIItem)CurrentItem).DrawImageShadow(graphics, dr,  WinXPSkin.Colors.BarControlBack);
								dr.Offset(-2,-2);
								CurrentItem.DrawImage(graphics, dr);
								dr.Offset(1, 1);
							}
						}

						if(BarItem.AlwaysShowText)
						{
							SizeF stringSize = graphics.MeasureString(Text, Font, int.MaxValue, WinXPSkin.StringFormats.ToolbarTextHorizontal);
							graphics.DrawString(Text, Font, 
								CurrentItem.Disabled ?
								WinXPSkin.Brushes.DisabledMenuText :
								(!Impl.IsInPopupLoop) && IsPressed && IsMouseOver ?
								WinXPSkin.Brushes.InvertedMenuText :
								WinXPSkin.Brushes.MenuText,
								new Point(dr.Right + 2, (Size.Height - (int)stringSize.Height) / 2), WinXPSkin.StringFormats.ToolbarTextHorizontal);
						}
					}
					else
					{
						if(CurrentItem.Image != null)
						{
							dr = new Rectangle(Point.Empty, BarItem.ActualImageSize);
							if(CurrentItem.Disabled)
							{
								// Vertical centring subtracts the arrow zone (arrow width plus 5)
								// so the image is centred over the main part only.
								dr.Offset((Size.Width - dr.Width - WinXPSkin.Images.CustomizeBarHorizontal.Width - 5) / 2, 3);
								((ICoolBarsUIItem)CurrentItem).DrawImageShadow(graphics, dr,  WinXPSkin.Colors.BarControlBack);
							}
							else if((!IsHighlighted || IsPressed && IsMouseOver) && !Impl.IsInPopupLoop)
							{
								dr.Offset((Size.Width - dr.Width - WinXPSkin.Images.CustomizeBarHorizontal.Width - 5) / 2, 3);
								CurrentItem.DrawImage(graphics, dr);
							}
							else
							{
								dr.Offset((Size.Width - dr.Width - WinXPSkin.Images.CustomizeBarHorizontal.Width - 5) / 2 + 1, 4);
								if(!Impl.IsInPopupLoop)
									((ICoolBarsUIItem)CurrentItem).DrawImageShadow(graphics, dr,  WinXPSkin.Colors.BarControlBack);
								dr.Offset(-2,-2);
								CurrentItem.DrawImage(graphics, dr);
								dr.Offset(1, 1);
							}
						}

						if(BarItem.AlwaysShowText)
						{
							SizeF stringSize = graphics.MeasureString(Text, Font, int.MaxValue, WinXPSkin.StringFormats.ToolbarTextVertical);
							graphics.DrawString(Text, Font, CurrentItem.Disabled ? WinXPSkin.Brushes.DisabledMenuText : (!Impl.IsInPopupLoop) && IsPressed && IsMouseOver ? WinXPSkin.Brushes.InvertedMenuText : WinXPSkin.Brushes.MenuText, new Point((Size.Width - (int)stringSize.Width - WinXPSkin.Images.CustomizeBarHorizontal.Width - 5) / 2, dr.Bottom + 2), WinXPSkin.StringFormats.ToolbarTextVertical);
						}
					}

					// The arrow sits 3 pixels from the right edge and is centred vertically; a
					// disabled bar draws only its shadow.
					dr = new Rectangle(
						new Point(ClientRectangle.Right - 3 - WinXPSkin.Images.CustomizeBarHorizontal.Width, 
						(ClientRectangle.Height - WinXPSkin.Images.CustomizeBarHorizontal.Height)/2), 
						WinXPSkin.Images.CustomizeBarHorizontal.Size);

					if(BarItem.Disabled)
						((ICoolBarsUIItem)BarItem).DrawImageShadow(WinXPSkin.Images.CustomizeBarHorizontal, graphics, dr, WinXPSkin.Colors.BarControlBack);
					else
						graphics.DrawImage(WinXPSkin.Images.CustomizeBarHorizontal, dr);

					return;
				}
				// Non-combined buttons use the plain toolbar drawing.
				base.DrawContent(graphics);
			}

			public override void DrawFocusRect(Graphics graphics)
			{
				// With the popup open the button is framed and filled with the parent's
				// background; in customize mode with focus, two nested black frames are added
				// inside the border.
				if(Impl.IsInPopupLoop)
				{
					if(InCustomizeModeRendering && Impl.InputFocused)
					{
						Rectangle r = ClientRectangle;
						r.Width -= 1;
						r.Height -= 1;

						graphics.DrawRectangle(WinXPSkin.Pens.FloatingBarContainerBorder, r);
						r.Width -= 2;
						r.Height -= 2;
						r.X += 1;
						r.Y += 1;
						graphics.DrawRectangle(Pens.Black, r);
						r.Width -= 2;
						r.Height -= 2;
						r.X += 1;
						r.Y += 1;
						graphics.DrawRectangle(Pens.Black, r);
						r.Width -= 2;
						r.Height -= 2;
						r.X += 1;
						r.Y += 1;

						Brush brush = new SolidBrush(Parent.BackColor);
						graphics.FillRectangle(brush, r);
						brush.Dispose();
						return;
					}
					else
					{
						Rectangle r = ClientRectangle;
						r.Width -= 1;
						r.Height -= 1;
						graphics.DrawRectangle(WinXPSkin.Pens.FloatingBarContainerBorder, r);
						r.Width -= 1;
						r.Height -= 1;
						r.X += 1;
						r.Y += 1;

						Brush brush = new SolidBrush(Parent.BackColor);
						graphics.FillRectangle(brush, r);
						brush.Dispose();
						return;
					}
				}
				else if(Impl.Combined)
				{
					if(InCustomizeModeRendering)
					{
						// Customize mode marks a combined button with two nested black frames
						// instead of the split focus look.
						Rectangle r = Impl.ClientRectangle;
						r.Width -= 1;
						r.Height -= 1;
						graphics.DrawRectangle(Pens.Black, r);
						r.Width -= 2;
						r.Height -= 2;
						r.X += 1;
						r.Y += 1;
						graphics.DrawRectangle(Pens.Black, r);
					}
					else
					{
						// For a 40-wide button and a 5-wide arrow the frame is 39 wide and the
						// divider sits at x = 29. The main fill then covers x = 1 to 28 and the
						// arrow fill x = 30 to 38, either side of the divider.
						Rectangle r = Impl.ClientRectangle;
						r.Width -= 1;
						r.Height -= 1;

						graphics.DrawRectangle(WinXPSkin.Pens.BarItemFocusCoverBorder, r);
						graphics.DrawLine(WinXPSkin.Pens.BarItemFocusCoverBorder,
							new Point(r.Right - WinXPSkin.Images.CustomizeBarHorizontal.Width - 5, r.Top),
							new Point(r.Right - WinXPSkin.Images.CustomizeBarHorizontal.Width - 5, r.Bottom));

						r.Width -= WinXPSkin.Images.CustomizeBarHorizontal.Width + 6;
						r.Height -= 1;
						r.X += 1;
						r.Y += 1;

						graphics.FillRectangle(FocusRectBrush, r);

						r.Offset(r.Width + 1, 0);
						r.Width = WinXPSkin.Images.CustomizeBarHorizontal.Width + 4;

						graphics.FillRectangle(WinXPSkin.Brushes.BarItemFocusCover, r);
					}
				}
				else
					base.DrawFocusRect(graphics);
			}
		}
	}
}
