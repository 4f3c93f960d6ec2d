/*
 * Toolbar button that computes its size and paints an image, text or both, in a horizontal or
 * vertical layout. MinimumSize and DrawContent follow the same layout rules, so a change to the
 * spacing in one usually needs the same change in the other. Input is captured when the item gets
 * input focus and released on mouse up. When the item is disabled it reports the DISABLED view
 * state, draws no focus frame, and paints a shadow image and disabled text.
 */
using System;


using System.Drawing;
using System.Windows.Forms;

namespace BradaFen.Windows.Forms.Win2KSkinControls
{
	internal class Win2KToolBarItemControl : Win2KBarItemControl
	{
		public Win2KToolBarItemControl(IBarItem item) : base(item)
		{
		}
		protected override Win2KBarItemControlCore CreateCore()
		{
			return new Win2KToolBarItemControlCore(this);
		}

		public override void OnGotInputFocus()
		{
			// Captures input when focus arrives; OnMouseUp releases it before running the base
			// handler.
			InputCapture = true;
			base.OnGotInputFocus ();
		}

		public override void OnMouseUp(Point p)
		{
			InputCapture = false;
			base.OnMouseUp (p);
		}

		#region Win2KToolBarItemControlCore
		internal class Win2KToolBarItemControlCore : Win2KBarItemControlCore
		{
			public Win2KToolBarItemControlCore(BarItemControl impl) : base(impl){}

			public override Size MinimumSize
			{
				get
				{
					//first add the image
					Size s = Size.Empty;
					// Horizontal example: a 16x16 image gives 20x20; adding text measured as
					// 30.2x13.1 makes it 20+2+31 = 53 wide and max(20, 14+4) = 20 high.
					if(this.BarItemsLayout == BarItemsLayout.Horizontal)
					{
						if (this.BarItem.Image != null)
						{
							s = Impl.BarItem.ActualImageSize;
							s += new Size(4, 4);
						}
						//if the image is absent or we should show both image and text, or the text
						if(this.BarItem.Image == null || (this.BarItem.AlwaysShowText && Text.Length > 0))
						{
							// Text is measured only when there is no image, or when AlwaysShowText
							// is set and the text is not empty; the Graphics is disposed right
							// after measuring.
							Graphics g = CreateGraphics();
							SizeF ssz = g.MeasureString(Text, Font, int.MaxValue, Win2KSkin.StringFormats.ToolbarTextHorizontal);
							g.Dispose();
							//this is a special case, since we have to remove the initial space, add 2 pixels between the image and string
							//and ensure there are 4 pixels at bottom
							if(s != Size.Empty) //there is an image
								s = new Size(s.Width + 2 + (int)Math.Ceiling(ssz.Width),
								Math.Max(s.Height, (int)Math.Ceiling(ssz.Height) + 4));
							else
								s = ssz.ToSize() + new Size(4, 4);
						}
					}
					else //vertical item
					{
						if (this.BarItem.Image != null)
						{
							// Vertical example: a 16x16 image with 30.2x13.1 text gives max(20,
							// 31+4) = 35 wide and 20+2+14 = 36 high.
							s = Impl.BarItem.ActualImageSize;
							s += new Size(4, 4);
						}
						//if the image is absent or we should show both image and text
						if(this.BarItem.Image == null || (this.BarItem.AlwaysShowText && Text.Length > 0))
						{
							Graphics g = CreateGraphics();
							SizeF ssz = g.MeasureString(Text, Font, int.MaxValue, Win2KSkin.StringFormats.ToolbarTextVertical);
							g.Dispose();
							//this is a special case, since we have to remove the initial space, add 2 pixels between the image and string
							//and ensure there are 4 extra pixels in width
							if(s != Size.Empty) //there is an image
								s = new Size(Math.Max(s.Width, (int)Math.Ceiling(ssz.Width) + 4), 
									s.Height + 2 + (int)Math.Ceiling(ssz.Height));
							else
								s = ssz.ToSize() + new Size(4, 4);
						}
					}
					return s;
				}
			}

			public override void DrawFocusRect(Graphics graphics)
			{
				// Disabled items show no focus frame.
				if(!this.BarItem.Disabled)
					base.DrawFocusRect (graphics);
			}


			public override void DrawContent(Graphics graphics)
			{
				IBarCheckItem checkItem = this.BarItem as IBarCheckItem;
				bool isChecked = false;
				// A checked item that is not highlighted gets the base frame drawn, so it stays
				// marked while the cursor is elsewhere.
				if(checkItem != null)
				{
					isChecked = checkItem.Checked;
					if(isChecked && !IsHighlighted)
						base.DrawFocusRect (graphics);
				}

				Rectangle imageRectangle = Rectangle.Empty;
				if(this.BarItemsLayout == BarItemsLayout.Horizontal)
				{
					if(this.BarItem.Image != null)
					{
						// The image sits 2 pixels from the left edge and is centred vertically;
						// pressed-under-cursor or checked moves it to x 3 and one pixel down.
						imageRectangle = new Rectangle(Point.Empty, this.BarItem.ActualImageSize);
						if(this.BarItem.Disabled==true)
						{
							imageRectangle.Offset(2, (Size.Height-imageRectangle.Height)/2);
							((ICoolBarsUIItem)this.BarItem).DrawImageShadow (graphics, imageRectangle, Win2KSkin.Colors.BarControlBack);
						}
						else
						{
							if ((IsPressed && IsMouseOver) || isChecked)
							{
								imageRectangle.Offset(3,(Size.Height-imageRectangle.Height)/2+1);
								this.BarItem.DrawImage(graphics, imageRectangle);
							}
							else
							{
								imageRectangle.Offset(2,(Size.Height-imageRectangle.Height)/2);
								this.BarItem.DrawImage(graphics, imageRectangle);
								// After drawing, the rectangle is moved one pixel so the text
								// placed after it starts one pixel further right. For a 16-wide
								// image the text starts at x 21 in the normal state, 22 when
								// pressed or checked (the extra shift comes from the text offset),
								// and 20 when disabled.
								imageRectangle.Offset(1, 1);
							}
						}
					}

					//text
					if(imageRectangle == Rectangle.Empty || this.BarItem.AlwaysShowText)
					{
						//strings are placed right of the image if there's one
						SizeF sz = graphics.MeasureString(Text, Font, int.MaxValue, Win2KSkin.StringFormats.ToolbarTextHorizontal);
						Point p = new Point(imageRectangle.Right + 2, (Size.Height - (int)sz.Height)/2);
						if((IsPressed && IsMouseOver) || isChecked)
							p.Offset (1, 1);
						if(this.BarItem.Disabled==true)
						{

							// Disabled text is drawn into a rectangle that starts at the text
							// point and is as large as the whole item.
							ControlPaint.DrawStringDisabled(graphics, Text, Font, SystemColors.Window, new Rectangle(p, new Size(Impl.Width, Impl.Height)), Win2KSkin.StringFormats.ToolbarTextHorizontal);
						}
						else
							graphics.DrawString(Text, Font, Win2KSkin.Brushes.MenuText, p, Win2KSkin.StringFormats.ToolbarTextHorizontal);
					}
				}
				else //vertical layout
				{
					if(this.BarItem.Image != null)
					{
						imageRectangle = new Rectangle(Point.Empty, this.BarItem.ActualImageSize);
						if(this.BarItem.Disabled==true)
						{
							// Vertical layout centres the image horizontally 2 pixels from the
							// top; the pressed or checked state shifts it by one pixel right and
							// down.
							imageRectangle.Offset((Size.Width-imageRectangle.Width)/2, 2);
							((ICoolBarsUIItem)this.BarItem).DrawImageShadow (graphics, imageRectangle, Win2KSkin.Colors.BarControlBack);
						}
						else
						{
							if ((IsPressed && IsMouseOver) || isChecked)
							{
								imageRectangle.Offset((Size.Width-imageRectangle.Width)/2+1, 3);
								this.BarItem.DrawImage(graphics, imageRectangle);
							}
							else
							{
								imageRectangle.Offset((Size.Width-imageRectangle.Width)/2, 2);
								this.BarItem.DrawImage(graphics, imageRectangle);
								imageRectangle.Offset(1, 1);
							}
						}
					}

					//text
					if(imageRectangle == Rectangle.Empty || this.BarItem.AlwaysShowText)
					{
						SizeF sz = graphics.MeasureString(Text, Font, int.MaxValue, Win2KSkin.StringFormats.ToolbarTextVertical);
						// Vertical text is centred horizontally and placed 2 pixels below the
						// image bottom, or at y 2 when there is no image.
						Point p = new Point((Size.Width - (int)sz.Width)/2, imageRectangle.Bottom+2);
						if((IsPressed && IsMouseOver) || isChecked)
							p.Offset (1, 1);
						if(this.BarItem.Disabled==true)
						{
							ControlPaint.DrawStringDisabled(graphics, Text, Font, SystemColors.Window, new Rectangle(p, new Size(Impl.Width, Impl.Height)), Win2KSkin.StringFormats.ToolbarTextVertical);
						}
						else
							graphics.DrawString(Text, Font, Win2KSkin.Brushes.MenuText, p, Win2KSkin.StringFormats.ToolbarTextVertical);
					}
				}
			}
		}

		#endregion

		protected override ViewState CurrentViewState
		{
			get
			{
				// Disabled takes precedence over any state the base would report.
				if (this.BarItem.Disabled==true)
				{
					return ViewState.DISABLED;
				}
				return base.CurrentViewState;
			}
		}
	}
}
