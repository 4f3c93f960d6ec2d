/*
 * Paints and measures one row of a popup menu. The outer control forwards its column widths to its
 * core. It also blocks mouse input on disabled items by moving input focus to the bar control's
 * UIParent, or to the bar control itself when there is none. The nested core lays the row out in a
 * left gutter for the check box and image, then the text and shortcut text, then for sub-bar rows
 * an arrow in the popup's right part. Column positions come from the parent Win2KPopupBarControl's
 * LeftPartWidth and RightPartWidth. The core caches its own widths and shortcut text and clears
 * those caches when an item property changes.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Drawing.Text;
using System.Drawing.Imaging;
using System.Reflection;

namespace BradaFen.Windows.Forms.Win2KSkinControls
{
    internal class Win2KPopupBarItemControl : Win2KBarItemControl
  {
    public Win2KPopupBarItemControl(IBarItem item) : base(item)
    {
    }

    protected override Win2KBarItemControlCore CreateCore()
    {
      return new Win2KPopupBarItemControlCore(this);
    }

    public int LeftPartWidth
    {
      get
      {
        // The cast holds because CreateCore above returns a Win2KPopupBarItemControlCore.
        return ((Win2KPopupBarItemControlCore)Core).LeftPartWidth;
      }
      set
      {
        ((Win2KPopupBarItemControlCore)Core).LeftPartWidth = value;
      }
    }

    public int MiddlePartWidth
    {
      get
      {
        return ((Win2KPopupBarItemControlCore)Core).MiddlePartWidth;
      }
      set
      {
        ((Win2KPopupBarItemControlCore)Core).MiddlePartWidth = value;
      }
    }

    public override void OnMouseEnter()
    {
      if(BarItem.Disabled)
      {
        // A disabled row hands focus back to the owning bar and skips the base handling, so
        // hovering it does not make it the focused item.
        BarManager.InputFocus = BarControl.UIParent != null ? BarControl.UIParent : BarControl;
        return;
      }
      base.OnMouseEnter();
    }

    public override void OnMouseMove(Point p)
    {
      if(BarItem.Disabled)
      {
        BarManager.InputFocus = BarControl.UIParent != null ? BarControl.UIParent : BarControl;
        return;
      }
      base.OnMouseMove(p);
    }

    /// <summary>
    /// Disabled items swallow the press and hand focus to the owning popup (its UIParent when set),
    /// so clicking one neither fires nor closes anything through the base handler.
    /// </summary>
    public override void OnMouseDown(Point p)
    {
      if(BarItem.Disabled)
      {
        BarManager.InputFocus = BarControl.UIParent != null ? BarControl.UIParent : BarControl;
        return;
      }
      base.OnMouseDown(p);
    }

    public override void OnMouseUp(Point p)
    {
      if(BarItem.Disabled)
      {
        BarManager.InputFocus = BarControl.UIParent != null ? BarControl.UIParent : BarControl;
        return;
      }
      base.OnMouseUp(p);
    }

    internal class Win2KPopupBarItemControlCore : Win2KBarItemControlCore
    {

      /// <summary>
      /// Cached formatted shortcut; null means it must be rebuilt from BarItem.Shortcut on the next
      /// read.
      /// </summary>
      private string shortcutText = null;

      /// <summary>
      /// -1 marks a width as not yet computed; the getters below measure and store it on first
      /// read.
      /// </summary>
      private int leftPartWidth = -1;
      private int middlePartWidth = -1;

      public Win2KPopupBarItemControlCore(BarItemControl impl) : base(impl)
      {
      }

      public override void OnItemPropertyChanged(object sender, PropertyInfo prop)
      {
        if(prop.Name == "Shortcut")
        {
          // Only a Shortcut change invalidates the formatted shortcut text.
          shortcutText = null;
        }
        // Any property change can alter image, text or font metrics, so both cached widths are
        // recomputed.
        leftPartWidth = middlePartWidth = -1;
        base.OnItemPropertyChanged (sender, prop);
      }

      public new Win2KPopupBarControl Parent
      {
        get
        {
          return (Win2KPopupBarControl)base.Parent;
        }
      }

      public string ShortcutText
      {
        get
        {
          // An explicit ShortcutText on the item wins over the formatted shortcut and is returned
          // uncached.
          if(BarItem.ShortcutText != null)
            return BarItem.ShortcutText;
          if(shortcutText == null)
            shortcutText = ShortcutToString(BarItem.Shortcut);
          return shortcutText;
        }
      }

      public int LeftPartWidth
      {
        get
        {
          if(leftPartWidth == -1)
          {
            Size imageSize = Size.Empty;

            // Without an image list the item's own image size is used; with one, the list's
            // ImageSize, which is the same for every item of that manager.
            if(BarItem.BarManager.Images == null)
            {
              imageSize = BarItem.ActualImageSize;
            }
            else
            {
              imageSize = BarItem.BarManager.Images.ImageSize;
            }

            // Padding of 3 by 5; for a 16x16 list this gives 19x21.
            imageSize += new Size(3, 5);

            // Check items reserve room for the 18-pixel check box: with an image the width grows
            // by 20 (19 becomes 39, 43 after the final +4). Without an image the width is at least
            // 21 (25 after +4).
            if(BarItem is IBarCheckItem)
            {
              if(BarItem.Image != null)
              {
                imageSize.Width += 20;
              }
              else
              {
                imageSize.Width = Math.Max(imageSize.Width, 21);
              }
              imageSize.Height = Math.Max(imageSize.Height, 21);
            }

            // No image size leaves only the padding; the fallback keeps a minimum gutter of
            // 9+4 = 13.
            if(imageSize == new Size(3, 5))
            {

              imageSize = new Size(9, 21);
            }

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
            // Measures text and shortcut with the toolbar format. The result is 2 + ceil(text
            // width) + 2 + ceil(shortcut width), e.g. 40.3 and 30 give 2+41+2+30 = 75. The heights
            // computed alongside are not kept.
            Graphics g = CreateGraphics();
            Size s = Size.Empty;
            
            SizeF sz = g.MeasureString(Text, Font, int.MaxValue, Win2KSkin.StringFormats.ToolbarTextHorizontal);
            s = new Size(s.Width + 2 + (int)Math.Ceiling(sz.Width), Math.Max(s.Height, (int)Math.Ceiling(sz.Height) + 4));
            sz = g.MeasureString(ShortcutText, Font, int.MaxValue, Win2KSkin.StringFormats.ToolbarTextHorizontal);
            g.Dispose();
            s = new Size(s.Width + 2 + (int)Math.Ceiling(sz.Width), Math.Max(s.Height, (int)Math.Ceiling(sz.Height) + 4));
            middlePartWidth = s.Width;
          }
          return middlePartWidth;
        }
        set
        {
          middlePartWidth = value;
        }
      }

      public override Size MinimumSize
      {
        get
        {
          // Repeats the gutter sizing of LeftPartWidth, but not cached and with an 18x21 fallback.
          // Only its height survives, because the width is replaced by LeftPartWidth below.
          Size s = Size.Empty;

          if(BarItem.BarManager.Images == null)
          {
            s = BarItem.ActualImageSize;
          }
          else
          {
            s = BarItem.BarManager.Images.ImageSize;
          }

          s += new Size(3, 5);

          if(BarItem is IBarCheckItem)
          {
            if(BarItem.Image != null)
            {
              s.Width += 20;
            }
            else
            {
              s.Width = Math.Max(s.Width, 21);
            }
            s.Height = Math.Max(s.Height, 21);
          }

          if(s == new Size(3, 5))
          {

            s = new Size(18, 21);
          }

          // From here the width is gutter + 2 + text + 2 + shortcut + 18. For example 43 + 2 + 41
          // + 2 + 30 + 18 = 136. The height is the largest of image height, text height + 4 and
          // shortcut height + 4.
          s.Width = LeftPartWidth;

          Graphics g = CreateGraphics();
          SizeF sz = g.MeasureString(Text, Font, int.MaxValue, Win2KSkin.StringFormats.ToolbarTextHorizontal);
          s = new Size(s.Width + 2 + (int)Math.Ceiling(sz.Width), Math.Max(s.Height, (int)Math.Ceiling(sz.Height) + 4));
          sz = g.MeasureString(ShortcutText, Font, int.MaxValue, Win2KSkin.StringFormats.ToolbarTextHorizontal);
          g.Dispose();
          s = new Size(s.Width + 2 + (int)Math.Ceiling(sz.Width), Math.Max(s.Height, (int)Math.Ceiling(sz.Height) + 4));
          s.Width += 18;
          return s;
        }
      }

      public override void DrawFocusRect(Graphics graphics)
      {
        // The first and last rows lose a pixel of height, and the first also moves down one. This
        // keeps the highlight off the top and bottom frame lines that DrawBorders draws on those
        // rows.
        Rectangle r = Impl.ClientRectangle;

        if(Parent.Controls[Parent.Controls.Count-1] == Impl)
          r.Height -= 1;
        if(Parent.Controls[0] == Impl)
        {
          r.Height -= 1;
          r.Offset(0, 1);
        }

        // In customize mode the focused item gets two nested black rectangles; otherwise the row
        // is filled with the ActiveCaption color, inset 2 pixels at each side.
        if(Impl.BarControl.Bar.Customizable && InCustomizeModeRendering && Impl.InputFocused)
        {
          r.Offset(1, 1);
          r.Size -= new Size(3, 2);
          graphics.DrawRectangle(Pens.Black, r);
          r.Offset(1, 1);
          r.Size -= new Size(2, 2);
          graphics.DrawRectangle(Pens.Black, r);
        }
        else
        {
          r.Offset(2, 1);
          r.Size -= new Size(4, 2);
          graphics.FillRectangle(SystemBrushes.ActiveCaption, r);
        }
      }

      /// <summary>
      /// Each row draws only its own share of the popup frame: light left and dark right edges on
      /// every row, a light top edge on the first row and a dark bottom edge on the last. Stacked
      /// rows thus form one raised box, and a lone row draws all four edges.
      /// </summary>
      protected void DrawBorders(Graphics graphics)
      {
        int i = Parent.Controls.GetChildIndex(Impl);
        int cnt = Parent.Controls.Count-1;
        int h = Height-1;
        int w = Width-1;

        if(i == 0)
        {
          if(i == cnt)
          {
            graphics.DrawLine(SystemPens.ControlLightLight, 0, 0, 0, h);
            graphics.DrawLine(SystemPens.ControlLightLight, 0, 0, w, 0);
            graphics.DrawLine(SystemPens.ControlDark, w, 0, w, h);
            graphics.DrawLine(SystemPens.ControlDark, w, h, 0, h);
          }
          else
          {
            graphics.DrawLine(SystemPens.ControlLightLight, 0, 0, 0, h);
            graphics.DrawLine(SystemPens.ControlLightLight, 0, 0, w, 0);
            graphics.DrawLine(SystemPens.ControlDark, w, 0, w, h);
          }
        }
        else if(i == cnt)
        {
          graphics.DrawLine(SystemPens.ControlLightLight, 0, 0, 0, h);
          graphics.DrawLine(SystemPens.ControlDark, w, 0, w, h);
          graphics.DrawLine(SystemPens.ControlDark, w, h, 0, h);
        }
        else
        {
          graphics.DrawLine(SystemPens.ControlLightLight, 0, 0, 0, h);
          graphics.DrawLine(SystemPens.ControlDark, w, 0, w, h);
        }
      }

      public override void DrawContent(Graphics graphics)
      {

        DrawBorders(graphics);

        Rectangle clientBounds = Impl.ClientRectangle;

        if(Parent.Controls[Parent.Controls.Count-1] == Impl)
          clientBounds.Height -= 1;
        if(Parent.Controls[0] == Impl)
        {
          clientBounds.Height -= 1;
          clientBounds.Offset(0, 1);
        }

        // Starting 2 pixels inside the gutter's right edge, the image is placed right-aligned in
        // the gutter below.
        int left = Parent.LeftPartWidth - 2;

        if(BarItem is IBarCheckItem && ((IBarCheckItem)BarItem).Checked)
        {
          // An 18x18 sunken box at x=2, vertically centred. It is drawn with dark top/left and
          // light bottom/right lines, an inner Control-coloured ring, the checked fill, and then
          // the check image centred in what remains.
          Rectangle back = new Rectangle(2, (Size.Height-19)/2+clientBounds.Top, 18, 18);
          graphics.DrawLine(SystemPens.ControlDark, back.Left, back.Bottom, back.Left, back.Top);
          graphics.DrawLine(SystemPens.ControlDark, back.Left, back.Top, back.Right, back.Top);
          graphics.DrawLine(SystemPens.ControlLightLight, back.Left, back.Bottom, back.Right, back.Bottom);
          graphics.DrawLine(SystemPens.ControlLightLight, back.Right, back.Bottom, back.Right, back.Top);
          back.Offset(1, 1);
          back.Size -= new Size(2, 2);
          graphics.DrawRectangle(SystemPens.Control, back);
          back.Offset(1, 1);
          back.Size -= new Size(1, 1);
          graphics.FillRectangle(Win2KSkin.Brushes.CheckedItem, back);
          back.Offset((back.Width-Win2KSkin.Images.PopupCheckItem.Width)/2, (back.Height-Win2KSkin.Images.PopupCheckItem.Height)/2);
          back.Width = Win2KSkin.Images.PopupCheckItem.Width;
          back.Height = Win2KSkin.Images.PopupCheckItem.Height;
          if(BarItem.Disabled)
          {
            ((ICoolBarsUIItem)BarItem).DrawImageShadow(Win2KSkin.Images.PopupCheckItem, graphics, back, Win2KSkin.Colors.BarControlBack);
          }
          else
          {
            graphics.DrawImage(Win2KSkin.Images.PopupCheckItem, back);
          }
        }
        if(BarItem.Image != null)
        {
          // Example: LeftPartWidth 43 and a 16-pixel image give left = 41 - 18 = 23. After the +2
          // offset the image spans x 25 to 41.
          left -= BarItem.ActualImageSize.Width+2;

          Rectangle imageRectangle = new Rectangle(new Point(left, 0), BarItem.ActualImageSize);
          imageRectangle.Offset(2, (clientBounds.Height-imageRectangle.Height)/2+clientBounds.Top);
          if(BarItem.Disabled)
          {
            ((ICoolBarsUIItem)BarItem).DrawImageShadow(graphics, imageRectangle, SystemColors.ControlLight);
          }
          else
          {
            BarItem.DrawImage(graphics, imageRectangle);
          }
        }

        // The text box starts 2 pixels past the gutter and ends before the right part. It is
        // narrowed by the shortcut's measured width so long text does not run into the shortcut.
        SizeF s = graphics.MeasureString(Text, Font, int.MaxValue, Win2KSkin.StringFormats.MenuTextHorizontal);
        Rectangle textRectangle = new Rectangle(
          Parent.LeftPartWidth + 2,
          (clientBounds.Height-(int)Math.Ceiling(s.Height))/2+clientBounds.Top,
          Parent.Width - Parent.LeftPartWidth - Parent.RightPartWidth - 4,
          (int)Math.Ceiling(s.Height));

        s = graphics.MeasureString(ShortcutText, Font, int.MaxValue, Win2KSkin.StringFormats.ToolbarTextHorizontal);
        // The shortcut box spans from the gutter to 2 pixels before the right part; its string
        // format decides where in that span the shortcut lands.
        Rectangle shortcutTextRectangle = new Rectangle(
          Parent.LeftPartWidth,
          (clientBounds.Height-(int)Math.Ceiling(s.Height))/2+clientBounds.Top,
          Parent.Width - 2 - Parent.LeftPartWidth - Parent.RightPartWidth,
          (int)Math.Ceiling(s.Height));
        textRectangle.Width -= (int)s.Width;

        Brush b;
        // In customize mode a disabled item still uses normal text colours; outside it a disabled
        // item is drawn in ControlDark only while highlighted.
        if(InCustomizeModeRendering)
        {
          if(IsHighlighted)
            b = SystemBrushes.ActiveCaptionText;
          else
            b = SystemBrushes.ControlText;
        }
        else
        if(BarItem.Disabled)
        {
          b = SystemBrushes.ControlDark;
        }
        else if(IsHighlighted)
        {
          b = SystemBrushes.ActiveCaptionText;
        }
        else
        {
          b = SystemBrushes.ControlText;
        }
        // Disabled rows that are not highlighted get the engraved disabled look from ControlPaint
        // instead of a brush.
        if(BarItem.Disabled && !IsHighlighted)
        {
          ControlPaint.DrawStringDisabled(graphics, Text, Font, SystemColors.Window, textRectangle, Win2KSkin.StringFormats.PopupMenuText);
          ControlPaint.DrawStringDisabled(graphics, ShortcutText, Font, SystemColors.Window, shortcutTextRectangle, Win2KSkin.StringFormats.ShortcutText);
        }
        else
        {
          graphics.DrawString(
            Text, Font,
            b, textRectangle, Win2KSkin.StringFormats.PopupMenuText);
          graphics.DrawString(
            ShortcutText, Font,
            b, shortcutTextRectangle, Win2KSkin.StringFormats.ShortcutText);
        }

        if(Impl is SubBarControl)
        {
          Image arrow = Win2KSkin.Images.SubMenuControlArrow;
          if(arrow != null)
          {
            // Moving by the shortcut box's width puts X at the start of the right part (parent
            // width - 2 - RightPartWidth). The arrow is then centred horizontally within
            // RightPartWidth and vertically in the row.
            shortcutTextRectangle.Offset(shortcutTextRectangle.Width, 0);
            shortcutTextRectangle.Height = arrow.Height;
            shortcutTextRectangle.Width = arrow.Width;
            shortcutTextRectangle.Y = (clientBounds.Height - arrow.Height)/2 + clientBounds.Top;
            shortcutTextRectangle.X += (Parent.RightPartWidth - arrow.Width) / 2;
            if(IsHighlighted)
            {
              // On a highlighted row black arrow pixels are remapped to white.
              ImageAttributes imageAttributes = new ImageAttributes();
              ColorMap map = new ColorMap();
              map.OldColor = Color.Black;
              map.NewColor = Color.White;
              imageAttributes.SetRemapTable(new ColorMap[] { map });
              graphics.DrawImage(arrow, shortcutTextRectangle, 0, 0, shortcutTextRectangle.Width, shortcutTextRectangle.Height, GraphicsUnit.Pixel, imageAttributes);
              imageAttributes.Dispose();
            }
            else
              graphics.DrawImage(arrow, shortcutTextRectangle);
          }
        }
      }

      public override void OnParentSizeChanged()
      {
        // Rows only widen to the popup's client width and never shrink here, so a row wider than
        // the client area keeps its width.
        if(Width < Parent.ClientSize.Width)
        {
          Width = Parent.ClientSize.Width;
        }
      }
    }
  }
}
