/*
 * Provides the popup menu row, split into a left part for the check box and image, a middle part
 * for caption and shortcut, and a right part that holds the sub-menu arrow. The core caches the
 * left and middle widths and the shortcut string, and clears the widths on any item property
 * change. The control exposes both widths for reading and setting. Drawing takes column widths
 * from the parent WinXPPopupBarControl, so every row in one popup uses the same columns.
 */
using System;
using System.Drawing;
using System.Reflection;

namespace BradaFen.Windows.Forms.WinXPSkinControls
{
	internal class WinXPPopupBarItemControl : WinXPBarItemControl
	{
		public WinXPPopupBarItemControl(IBarItem item) : base(item)
		{
		}

		protected override WinXPBarItemControlCore CreateCore()
		{
			return new WinXPPopupBarItemControlCore(this);
		}

		public int LeftPartWidth
		{
			get
			{
				return ((WinXPPopupBarItemControlCore)Core).LeftPartWidth;
			}
			set
			{
				((WinXPPopupBarItemControlCore)Core).LeftPartWidth = value;
			}
		}

		public int MiddlePartWidth
		{
			get
			{
				return ((WinXPPopupBarItemControlCore)Core).MiddlePartWidth;
			}
			set
			{
				((WinXPPopupBarItemControlCore)Core).MiddlePartWidth = value;
			}
		}

		public override void OnMouseEnter()
		{
			// On a disabled item, input focus moves to the bar's UIParent if it has one, otherwise
			// to the bar, and the base handler is skipped. Move, down and up follow the same rule.
			if(BarItem.Disabled)
			{
				BarManager.InputFocus = 
					BarControl.UIParent != null ? BarControl.UIParent : 
					BarControl;
			}
			else
				base.OnMouseEnter();
		}

		public override void OnMouseMove(System.Drawing.Point p)
		{
			if(BarItem.Disabled)
			{
				BarManager.InputFocus =
					BarControl.UIParent != null ? BarControl.UIParent : 
					BarControl;
			}
			else
				base.OnMouseMove (p);
		}

		public override void OnMouseDown(System.Drawing.Point p)
		{
			if(BarItem.Disabled)
			{
				BarManager.InputFocus =
					BarControl.UIParent != null ? BarControl.UIParent : 
					BarControl;
			}
			else
				base.OnMouseDown (p);
		}

		public override void OnMouseUp(System.Drawing.Point p)
		{
			if(BarItem.Disabled)
			{
				BarManager.InputFocus =
					BarControl.UIParent != null ? BarControl.UIParent : 
					BarControl;
			}
			else
				base.OnMouseUp (p);
		}

		internal class WinXPPopupBarItemControlCore : WinXPBarItemControlCore
		{
			/// <summary>
			/// Cached formatted shortcut; null means it is not built yet.
			/// </summary>
			private string shortcutText = null;
			/// <summary>
			/// A value of -1 means the width is not computed yet. The next read recomputes it.
			/// </summary>
			private int leftPartWidth = -1;
			private int middlePartWidth = -1;

			public WinXPPopupBarItemControlCore(BarItemControl impl) : base(impl) {}

			public override void OnItemPropertyChanged(object sender, PropertyInfo prop)
			{
				// Only a Shortcut change clears the cached shortcut text. Every property change
				// resets both widths, since they depend on the text, image and check state.
				if(prop.Name == "Shortcut")
					shortcutText = null;
				leftPartWidth = middlePartWidth = -1;
				base.OnItemPropertyChanged(sender, prop);
			}

			/// <summary>
			/// Hides the base Parent with a cast, so this core must sit in a WinXPPopupBarControl.
			/// </summary>
			public new WinXPPopupBarControl Parent
			{
				get
				{
					return (WinXPPopupBarControl)base.Parent;
				}
			}

			public string ShortcutText
			{
				get
				{
					// An explicit ShortcutText on the item is returned as is and never cached.
					if(BarItem.ShortcutText != null)
						return BarItem.ShortcutText;

					if(shortcutText == null)
					{
						shortcutText = BarItemControl.ShortcutToString(BarItem.Shortcut);
					}
					return shortcutText;
				}
			}

			public int LeftPartWidth
			{
				get
				{
					if(leftPartWidth == -1)
					{
						// Starts from the image-list size if the manager has one, otherwise from
						// the item's image size, and adds a 4 by 6 margin. A check item gets 20
						// more width when it has an image; otherwise its width is at least 20, and
						// in both cases its height is at least 20. For example, a 16x16 list on a
						// plain item gives 20, plus 4, for 24.
						Size imageSize = Size.Empty;
						if(BarItem.BarManager.Images == null)
							imageSize = BarItem.ActualImageSize;
						else
							imageSize = BarItem.BarManager.Images.ImageSize;

						imageSize += new Size(4, 6);
						if(BarItem is IBarCheckItem)
						{
							if(BarItem.Image != null)
								imageSize.Width += 20;
							else
								imageSize.Width = Math.Max(imageSize.Width, 20);

							imageSize.Height = Math.Max(imageSize.Height, 20);
						}
						// With no images and no check item only the 4 by 6 margin is there; this
						// sets 20 wide, plus 4, giving 24.
						if(imageSize == new Size(4, 6))
							imageSize = new Size(20, 22);
						imageSize.Width += 4;
						leftPartWidth = imageSize.Width;
					}
					return leftPartWidth;
				}
				set
				{
					leftPartWidth = value;
				}
			}

			public int MiddlePartWidth
			{
				get
				{
					if(middlePartWidth == -1)
					{
						// Caption and shortcut are each measured, rounded up, and added with 2
						// pixels before each. For example, 50.3 and 30 give 2+51+2+30 = 85. Only
						// the width is cached.
						Graphics g = CreateGraphics();

						Size size = Size.Empty;

						// calculates minimum size for text
						SizeF s = g.MeasureString (Text, Font, int.MaxValue, 
							WinXPSkin.StringFormats.ToolbarTextHorizontal);
						size = new Size(size.Width + 2 + (int)Math.Ceiling(s.Width), 
							Math.Max(size.Height, (int)Math.Ceiling(s.Height) + 4));

						s = g.MeasureString (ShortcutText, Font, int.MaxValue, 
							WinXPSkin.StringFormats.ToolbarTextHorizontal);
						size = new Size(size.Width + 2 + (int)Math.Ceiling(s.Width), 
							Math.Max(size.Height, (int)Math.Ceiling(s.Height) + 4));
						g.Dispose();
						middlePartWidth = size.Width;

					}
					return middlePartWidth;
				}
				set
				{
					middlePartWidth = value;
				}
			}

			public override System.Drawing.Size MinimumSize 
			{
				get
				{
					Size imageSize = Size.Empty;
					if(BarItem.BarManager.Images == null)
						imageSize = BarItem.ActualImageSize;
					else
						imageSize = BarItem.BarManager.Images.ImageSize;

					imageSize += new Size(4, 6);
					if(BarItem is IBarCheckItem)
					{
						if(BarItem.Image != null)
							imageSize.Width += 20;
						else
							imageSize.Width = Math.Max(imageSize.Width, 20);

						imageSize.Height = Math.Max(imageSize.Height, 20);
					}
					if(imageSize == new Size(4, 6))
						imageSize = new Size(22, 22);

					// The width worked out above is replaced by LeftPartWidth, so only the height
					// carries forward. The empty-image fallback here is 22 high.
					imageSize.Width = LeftPartWidth;

					Graphics g = CreateGraphics();

					SizeF s = g.MeasureString (Text, Font, int.MaxValue, 
						WinXPSkin.StringFormats.ToolbarTextHorizontal);
					imageSize = new Size(imageSize.Width + 2 + (int)Math.Ceiling(s.Width), 
						Math.Max(imageSize.Height, (int)Math.Ceiling(s.Height) + 4));

					s = g.MeasureString (ShortcutText, Font, int.MaxValue, 
						WinXPSkin.StringFormats.ToolbarTextHorizontal);
					imageSize = new Size(imageSize.Width + 2 + (int)Math.Ceiling(s.Width), 
						Math.Max(imageSize.Height, (int)Math.Ceiling(s.Height) + 4));
					g.Dispose();

					// Width is the left part, plus 2 and the caption, plus 2 and the shortcut,
					// plus 18. For example, 24, 51 and 30 give 127. Height is the largest of the
					// image height and each text height plus 4.
					imageSize.Width += 18;

					return imageSize;
				}
			}

			public override void DrawFocusRect(Graphics graphics)
			{
				// In customize mode on a customizable bar, an item with input focus gets two
				// nested black frames; otherwise a highlight frame and fill are drawn. Both leave
				// column 0 and the last column free; for example, a 100-wide row is framed from x
				// 1 to 98.
				if(Impl.BarControl.Bar.Customizable && InCustomizeModeRendering && Impl.InputFocused)
				{
					Rectangle rect = Impl.ClientRectangle;
					rect.X++;
					rect.Width -= 3;
					rect.Height -= 1;
					graphics.DrawRectangle(System.Drawing.Pens.Black, rect);
					rect.Width -= 2;
					rect.Height -= 2;
					rect.X++;
					rect.Y++;
					graphics.DrawRectangle(System.Drawing.Pens.Black, rect);
				}
				else
				{
					Rectangle rect = ClientRectangle;
					rect.Width -= 3;
					rect.X++;
					rect.Height -= 1;
					graphics.DrawRectangle(WinXPSkin.Pens.BarItemFocusCoverBorder, rect);
					rect.Width--;
					rect.Height--;
					rect.X++;
					rect.Y++;
					graphics.FillRectangle(BarItem.Disabled ? WinXPSkin.Brushes.DisabledBarItemFocusCover : 
						WinXPSkin.Brushes.BarItemFocusCover, rect);
				}
			}

			public override void DrawContent (Graphics graphics)
			{
				int leftWidth = Parent.LeftPartWidth;

				graphics.FillRectangle(
					WinXPSkin.Brushes.PopupBarLeftPart, 
					new Rectangle(Point.Empty, new Size(IsHighlighted ? 1 : leftWidth, Size.Height)));

				leftWidth-=2;
				Rectangle rect;
				if(BarItem is IBarCheckItem && ((IBarCheckItem)BarItem).Checked)
				{
					// A checked item gets a 20-pixel box at x 2, centered vertically. Its inside
					// is filled unless the item is disabled, and the check image is centered in
					// it, drawn as a shadow when disabled.
					rect = new Rectangle(2, (Size.Height - 20)/2, 19, 19);
					graphics.DrawRectangle(BarItem.Disabled ? WinXPSkin.Pens.BarItemDisabledFocusCoverBorder : 
						WinXPSkin.Pens.BarItemFocusCoverBorder, rect);
					if(!BarItem.Disabled)
					{
						rect.Offset(1,1);
						rect.Width--;
						rect.Height--;
						graphics.FillRectangle(
							IsHighlighted ? WinXPSkin.Brushes.PopupCheckItemHighlightedBackground : 
							WinXPSkin.Brushes.PopupCheckItemBackground, rect);
						rect.Offset(-1,-1);
					}

					rect.Offset((20 - WinXPSkin.Images.PopupCheckItem.Width)/2, 
						(20 - WinXPSkin.Images.PopupCheckItem.Height)/2);
					rect.Width = WinXPSkin.Images.PopupCheckItem.Width;
					rect.Height = WinXPSkin.Images.PopupCheckItem.Height;

					if(BarItem.Disabled)
					{
						((ICoolBarsUIItem)BarItem).DrawImageShadow (WinXPSkin.Images.PopupCheckItem, graphics, rect, WinXPSkin.Colors.BarControlBack);
					}
					else
					{
						graphics.DrawImage(WinXPSkin.Images.PopupCheckItem, rect);
					}
				}

				if(BarItem.Image != null)
				{
					// The image is right-aligned in the left part. For example, a 24-wide part and
					// a 16-wide image give 24-2-20 = 2, plus the 2-pixel offset, so x is 4.
					leftWidth -= BarItem.ActualImageSize.Width + 4;
					rect = new Rectangle(new Point(leftWidth, 0), BarItem.ActualImageSize);
					if(BarItem.Disabled)
					{
						// draw disabled image with shadow
						rect.Offset(2, (Size.Height - rect.Height)/2);
						((ICoolBarsUIItem)BarItem).DrawImageShadow (graphics, rect, WinXPSkin.Colors.BarControlBack);
					}
					else if(!IsHighlighted)
					{
						rect.Offset(2, (Size.Height - rect.Height)/2);
						BarItem.DrawImage(graphics, rect);
					}
					else
					{
						// When highlighted, a shadow is drawn 2 pixels right of and 1 pixel below
						// the normal spot. The image then goes 2 pixels up and left of the shadow,
						// one pixel above its normal spot.
						rect.Offset(4, (Size.Height - rect.Height)/2 + 1);
						((ICoolBarsUIItem)BarItem).DrawImageShadow (graphics, rect, WinXPSkin.Colors.BarControlBack);
						rect.Offset(-2, -2);
						BarItem.DrawImage(graphics, rect);
					}
				}

				SizeF textSize = graphics.MeasureString (Text, Font, int.MaxValue, 
					WinXPSkin.StringFormats.MenuTextHorizontal);
				// Caption and shortcut share the space between the parent's left and right parts.
				// The caption box is narrowed by the shortcut's width.
				Rectangle r = new Rectangle(
					Parent.LeftPartWidth + 2, (Size.Height - (int)Math.Ceiling(textSize.Height))/2, 
					Parent.Width - Parent.LeftPartWidth - Parent.RightPartWidth - 4, 
					(int)Math.Ceiling(textSize.Height));
				textSize = graphics.MeasureString (ShortcutText, Font, int.MaxValue, 
					WinXPSkin.StringFormats.ToolbarTextHorizontal);
				Rectangle sr = new Rectangle(Parent.LeftPartWidth, 
					(Size.Height - (int)Math.Ceiling(textSize.Height))/2, 
					Parent.Width - 2 - Parent.LeftPartWidth - Parent.RightPartWidth, 
					(int)Math.Ceiling(textSize.Height));
				r.Width -= (int)textSize.Width;
				graphics.DrawString(Text, Font, 
					BarItem.Disabled ? WinXPSkin.Brushes.DisabledPopupMenuText : WinXPSkin.Brushes.MenuText, 
					r, WinXPSkin.StringFormats.PopupMenuText);
				graphics.DrawString(ShortcutText, Font, 
					BarItem.Disabled ? WinXPSkin.Brushes.DisabledPopupMenuText : WinXPSkin.Brushes.MenuText, 
					sr, WinXPSkin.StringFormats.ShortcutText);

				// draw sub menu arrow
				if(Impl is SubBarControl)
				{
					Image image = WinXPSkin.Images.SubMenuControlArrow;
					if(image != null)
					{
						// The arrow is centered in the right part: the box moves to the end of the
						// shortcut box, then right by half the space left over. For example, a
						// 16-wide part and a 4-wide arrow shift it by 6.
						sr.Offset(sr.Width, 0);
						sr.Height = image.Height;
						sr.Width = image.Width;
						sr.Y = (Size.Height - image.Height)/2;
						sr.X += (Parent.RightPartWidth - image.Width)/2;
						graphics.DrawImage(image, sr);
					}
				}
			}

			public override void OnParentSizeChanged()
			{
				// Rows are widened to the parent's client width but never narrowed here.
				if(Width < Parent.ClientSize.Width)
					Width = Parent.ClientSize.Width;
			}
		}
	}
}
