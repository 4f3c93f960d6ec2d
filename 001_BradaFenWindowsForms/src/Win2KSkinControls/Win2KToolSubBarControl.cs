/*
 * A toolbar button that opens a sub-bar. It has a split mode when the bar is Combined with an
 * enabled default item. In that mode a strip at the right edge holds the customize-bar arrow and
 * opens the popup as usual, while the rest of the button presses and, on release, clicks the
 * default item. OnMouseDown picks the part that was hit and OnMouseUp fires the default item. The
 * core sizes and paints the two parts and shows the default item's image in the main part. It
 * treats an open popup as pressed and hovered, so the button stays pushed while its popup is
 * shown.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Drawing.Text;
using System.Drawing.Imaging;

namespace BradaFen.Windows.Forms.Win2KSkinControls
{
  internal class Win2KToolSubBarControl : Win2KSubBarControl
  {
    public override void OnMouseUp(Point p)
    {
      // Read before the base call, since a release that ends the popup loop must not also click
      // the default item.
      bool wasInPopupLoop = IsInPopupLoop;
      base.OnMouseUp (p);
      if(!IsInPopupLoop && InputFocused)
      {
        // After focus is cleared, a release still inside the button replays mouse-move handling
        // for that point.
        BarManager.InputFocus = null;
        if(ClientRectangle.Contains(p))
        {
          OnMouseMove(p);
        }
        // The default item fires only when the release, on the button, ends a press that did not
        // start a popup and it is enabled.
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
        return BarItem != null && ((IBar)BarItem).Combined;
      }
    }

    public override void OnMouseDown(Point p)
    {
      IBarItem defItem = ((IBar)BarItem).DefaultItem;
      // Customize mode, an open popup, no default item, a disabled default item or a non-combined
      // bar all fall back to the plain sub-bar behaviour.
      if(InCustomizeMode || IsInPopupLoop || defItem == null || defItem.Disabled || !Combined)
      {
        base.OnMouseDown(p);
        return;
      }
      
      Rectangle r;
      if(ClientRectangle.Contains(p))
      {
        r = ClientRectangle;
        // The arrow strip is the rightmost 5 + arrow-width pixels. For a 40-wide button and a
        // 7-wide arrow it starts at x = 40 - 5 - 7 = 28.
        r.Offset(r.Width-5-Win2KSkin.Images.CustomizeBarHorizontal.Width, 0);
        r.Width = 5+Win2KSkin.Images.CustomizeBarHorizontal.Width;
        if(r.Contains(p))
        {
          base.OnMouseDown(p);
        }
        else
        {
          // A press on the main part only takes focus and shows pressed, with no popup; the
          // matching release in OnMouseUp clicks the default item.
          FocusInput();
          SetPressed(true);
        }
      }
      else if(InputFocused)
      {
        // A press outside the button while it holds input focus goes to DefaultMouseClickBehavior.
        DefaultMouseClickBehavior(p);
      }
    }

    public Win2KToolSubBarControl(IBar item) : base(item)
    {
      
    }

    protected override Win2KBarItemControl.Win2KBarItemControlCore CreateCore()
    {
      return new Win2KToolSubBarControlCore(this);
    }

    internal class Win2KToolSubBarControlCore : Win2KToolBarItemControl.Win2KToolBarItemControlCore
    {
      public Win2KToolSubBarControlCore(BarItemControl impl) : base(impl)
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
          // Split mode sizes the main part like a toolbar button, from the bar's image plus
          // padding and optional text. It then appends the arrow strip: width grows by arrow width
          // + 7 and height is at least arrow height + 6. A 16x16 image without text gives 22x20,
          // then width 29 + arrow width.
          if(!Impl.Combined)
            return base.MinimumSize;
          else
          {
            Size s;
            if(BarItemsLayout == BarItemsLayout.Horizontal)
            {
              s = Impl.BarItem.ActualImageSize;
              s += new Size(6, 4);
              if(BarItem.AlwaysShowText)
              {
                if(Text.Length > 0)
                {
                  Graphics g = CreateGraphics();
                  SizeF sz = g.MeasureString(Text, Font, int.MaxValue, Win2KSkin.StringFormats.ToolbarTextHorizontal);
                  g.Dispose();
                  if(s != Size.Empty)
                  {
                    s = new Size(s.Width + 2 + (int)Math.Ceiling(sz.Width), Math.Max(s.Height, (int)Math.Ceiling(sz.Height) + 4));
                  }
                  else
                  {
                    s = sz.ToSize() + new Size(4, 4);
                  }
                }
              }
              
            }
            else
            {
              // Vertical layout pads 4 by 6 and stacks text below the image, but the strip is
              // still added to the width.
              s = Impl.BarItem.ActualImageSize;
              s += new Size(4, 6);
              if(BarItem.AlwaysShowText)
              {
                if(Text.Length > 0)
                {
                  Graphics g = CreateGraphics();
                  SizeF sz = g.MeasureString(Text, Font, int.MaxValue, Win2KSkin.StringFormats.ToolbarTextVertical);
                  g.Dispose();
                  if(s != Size.Empty)
                  {
                    s = new Size(Math.Max(s.Width, (int)Math.Ceiling(sz.Width) + 4), s.Height + 2 + (int)Math.Ceiling(sz.Height));
                  }
                  else
                  {
                    s = sz.ToSize() + new Size(4, 4);
                  }
                }
              }
            }
            s.Width += Win2KSkin.Images.CustomizeBarHorizontal.Width+7;
            s.Height = Math.Max(s.Height, Win2KSkin.Images.CustomizeBarHorizontal.Height+6);
            return s;
          }
        }
      }

      /// <summary>
      /// The default item when the bar has one, otherwise the bar itself; the main part takes its
      /// image and disabled state from it, while the text stays the bar's own.
      /// </summary>
      private IBarItem CurrentItem
      {
        get
        {
          if(Bar.DefaultItem == null)
            return BarItem;
          return Bar.DefaultItem;
        }
      }

      public new Win2KToolSubBarControl Impl
      {
        get
        {
          return (Win2KToolSubBarControl)base.Impl;
        }
      }

      public override bool IsPressed
      {
        get
        {
          // An open popup counts as pressed and, in IsMouseOver below, as hovered, so the button
          // is drawn pushed for the whole popup loop.
          return base.IsPressed || Impl.IsInPopupLoop;
        }
      }

      public override bool IsMouseOver
      {
        get
        {
          return base.IsMouseOver || Impl.IsInPopupLoop;
        }
      }

      public override void DrawContent(Graphics graphics)
      {
        if(!Impl.Combined)
        {
          base.DrawContent(graphics);
          return;
        }

        Rectangle imageRectangle = Rectangle.Empty;
        SizeF size;
        Point location;

        if(BarItemsLayout == BarItemsLayout.Horizontal)
        {
          if(CurrentItem.Image != null)
          {
            // The rectangle uses the bar's image size while the image drawn comes from
            // CurrentItem.
            imageRectangle = new Rectangle(Point.Empty, BarItem.ActualImageSize);
            if(CurrentItem.Disabled)
            {
              imageRectangle.Offset(2, (Size.Height-imageRectangle.Height)/2);
              ((ICoolBarsUIItem)CurrentItem).DrawImageShadow(graphics, imageRectangle, Win2KSkin.Colors.BarControlBack);
            }
            else if(IsPressed && IsMouseOver)
            {
              // Pressed with the pointer over it shifts the image 1 pixel right and down to look
              // pushed in.
              imageRectangle.Offset(3, (Size.Height-imageRectangle.Height)/2+1);
              CurrentItem.DrawImage(graphics, imageRectangle);
            }
            else
            {
              imageRectangle.Offset(2, (Size.Height-imageRectangle.Height)/2);
              CurrentItem.DrawImage(graphics, imageRectangle);
              // Shifting after drawing moves only the text anchor taken from Right/Bottom. With
              // image width w, normal text lands at x = 5 + w, the same as the pressed image's
              // right edge + 2, before the pressed text adds its own 1-pixel shift.
              imageRectangle.Offset(1, 1);
            }
          }

          if(imageRectangle == Rectangle.Empty || BarItem.AlwaysShowText)
          {
            size = graphics.MeasureString(
              Text, Font, int.MaxValue,
              Win2KSkin.StringFormats.ToolbarTextHorizontal);
            location = new Point(
              imageRectangle.Right + 2,
              (Size.Height - (int)size.Height) / 2);
            if(IsPressed && IsMouseOver)
              location.Offset(1, 1);
            if(CurrentItem.Disabled)
            {
              ControlPaint.DrawStringDisabled(
                graphics, Text, Font, SystemColors.Window,
                new Rectangle(location, new Size(Impl.Width, Impl.Height)),
                Win2KSkin.StringFormats.ToolbarTextHorizontal);
            }
            else
            {
              graphics.DrawString(Text, Font, Win2KSkin.Brushes.MenuText, location,
                Win2KSkin.StringFormats.ToolbarTextHorizontal);
            }
          }
        }
        else
        {
          if(CurrentItem.Image != null)
          {
            imageRectangle = new Rectangle(Point.Empty, BarItem.ActualImageSize);
            if(CurrentItem.Disabled)
            {
              // Vertical centring subtracts the arrow strip (arrow width + 5) so the image is
              // centred over the main part only.
              imageRectangle.Offset((Size.Width-imageRectangle.Width-Win2KSkin.Images.CustomizeBarHorizontal.Width-5)/2, 2);
              ((ICoolBarsUIItem)CurrentItem).DrawImageShadow(graphics, imageRectangle, Win2KSkin.Colors.BarControlBack);
            }
            else if(IsPressed && IsMouseOver)
            {
              imageRectangle.Offset((Size.Width-imageRectangle.Width-Win2KSkin.Images.CustomizeBarHorizontal.Width-5)/2+1, 3);
              CurrentItem.DrawImage(graphics, imageRectangle);
            }
            else
            {
              imageRectangle.Offset((Size.Width-imageRectangle.Width-Win2KSkin.Images.CustomizeBarHorizontal.Width-5)/2, 2);
              CurrentItem.DrawImage(graphics, imageRectangle);
              imageRectangle.Offset(1, 1);
            }
          }

          if(imageRectangle == Rectangle.Empty || BarItem.AlwaysShowText)
          {
            size = graphics.MeasureString(
              Text, Font, int.MaxValue,
              Win2KSkin.StringFormats.ToolbarTextVertical);
            location = new Point(
              (Size.Width-(int)size.Width-Win2KSkin.Images.CustomizeBarHorizontal.Width-5)/2,
              imageRectangle.Bottom+2);
            if(IsPressed && IsMouseOver)
              location.Offset(1, 1);
            if(CurrentItem.Disabled)
            {
              ControlPaint.DrawStringDisabled(
                graphics, Text, Font, SystemColors.Window,
                new Rectangle(location, new Size(Impl.Width, Impl.Height)),
                Win2KSkin.StringFormats.ToolbarTextVertical);
            }
            else
            {
              graphics.DrawString(Text, Font, Win2KSkin.Brushes.MenuText, location,
                Win2KSkin.StringFormats.ToolbarTextVertical);
            }
          }
        }
        
        // The arrow sits 3 pixels from the right edge, vertically centred. It is shadowed when the
        // bar itself is disabled, regardless of the default item.
        imageRectangle = new Rectangle(new Point(ClientRectangle.Right - 3 - Win2KSkin.Images.CustomizeBarHorizontal.Width, (ClientRectangle.Height-Win2KSkin.Images.CustomizeBarHorizontal.Height)/2), Win2KSkin.Images.CustomizeBarHorizontal.Size);
        if(IsPressed && IsMouseOver)
          imageRectangle.Offset(1, 1);
        if(BarItem.Disabled)
        {
          ((ICoolBarsUIItem)BarItem).DrawImageShadow(Win2KSkin.Images.CustomizeBarHorizontal, graphics, imageRectangle, Win2KSkin.Colors.BarControlBack);
        }
        else
        {
          graphics.DrawImage(Win2KSkin.Images.CustomizeBarHorizontal, imageRectangle);
        }
      }

      public override void DrawFocusRect(Graphics graphics)
      {
        if(InCustomizeModeRendering)
        {
          base.DrawFocusRect(graphics);
          return;
        }

        // Customize mode, a non-split button, an open popup, or a press with the pointer moved off
        // all use the base single frame.
        if(!Impl.Combined || Impl.IsInPopupLoop || (IsPressed && !IsMouseOver))
        {
          base.DrawFocusRect(graphics);
          return;
        }

        Rectangle r = Impl.ClientRectangle;
        r.Width -= 1;
        r.Height -= 1;
        // r - rect around everything
        Rectangle bounds = new Rectangle(new Point(r.Right - Win2KSkin.Images.CustomizeBarHorizontal.Width - 5, r.Top), new Size(5 + Win2KSkin.Images.CustomizeBarHorizontal.Width, r.Height));
        // bounds - around customize button
        r.Width -= bounds.Width+1;
        // r - rect around main button
        if(IsPressed)
        {
          // Pressed draws both frames sunken by swapping the pens; otherwise both are raised.
          Win2KSkin.DrawRect3DRect(graphics, r, SystemPens.ControlDark, SystemPens.ControlLightLight);
          Win2KSkin.DrawRect3DRect(graphics, bounds, SystemPens.ControlDark, SystemPens.ControlLightLight);
        }
        else
        {
          Win2KSkin.DrawRect3DRect(graphics, r, SystemPens.ControlLightLight, SystemPens.ControlDark);
          Win2KSkin.DrawRect3DRect(graphics, bounds, SystemPens.ControlLightLight, SystemPens.ControlDark);
        }
      }
    }
  }
}
