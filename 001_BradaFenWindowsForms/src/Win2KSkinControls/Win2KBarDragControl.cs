/*
 * A drag handle for a bar control that paints itself as a raised 3D rectangle inset 2 pixels from
 * its edges and keeps its size matched to its parent. It subscribes to the current parent's
 * SizeChanged event and moves that subscription on every parent change. On each resize it becomes
 * a 6-pixel strip spanning the parent minus 4 pixels. The bar's item layout decides whether that
 * strip is upright or lying flat. Dispose drops the subscription.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace BradaFen.Windows.Forms.Win2KSkinControls
{

  internal class Win2KBarDragControl : BarDragControl
  {
    private EventHandler ParentSizeChanged;
    private Control prevParent = null;

    public Win2KBarDragControl() : base()
    {
      // The delegate is kept in a field so that the very same instance can later be removed with
      // -=.
      ParentSizeChanged = new EventHandler(OnParentSizeChanged);
      BackColor = Win2KSkin.Colors.BarControlBack;
      SetStyle(ControlStyles.Selectable, false);
      TabStop = false;
      Size = new Size(6, 6);
    }

    protected override void Dispose( bool disposing )
    {
      if(disposing)
      {
        if(prevParent != null)
        {
          // Detaching here stops the old parent from keeping this disposed control reachable
          // through its event list.
          prevParent.SizeChanged -= ParentSizeChanged;
          prevParent = null;
        }
      }
      base.Dispose(disposing);
    }

    protected override void OnPaint(PaintEventArgs e)
    {
      base.OnPaint(e);

      Rectangle r = ClientRectangle;
      // A 6x6 client area becomes a 2x2 square at (2,2), so the light top/left and dark
      // bottom/right lines sit inside the border.
      r.Size -= new Size(4, 4);
      r.Offset(2, 2);

      e.Graphics.DrawLine(SystemPens.ControlLightLight, r.Left, r.Bottom, r.Left, r.Top);
      e.Graphics.DrawLine(SystemPens.ControlLightLight, r.Left, r.Top, r.Right, r.Top);
      e.Graphics.DrawLine(SystemPens.ControlDark, r.Right, r.Top, r.Right, r.Bottom);
      e.Graphics.DrawLine(SystemPens.ControlDark, r.Right, r.Bottom, r.Left, r.Bottom);
    }

    protected override void OnParentChanged(EventArgs e)
    {
      base.OnParentChanged(e);
      // Detach from the previous parent first, otherwise that parent's resizes would keep resizing
      // this control.
      if(prevParent != null)
      {
        prevParent.SizeChanged -= ParentSizeChanged;
      }
      prevParent = Parent;
      if(prevParent != null)
      {
        prevParent.SizeChanged += ParentSizeChanged;
      }
    }

    private void OnParentSizeChanged(object sender, EventArgs e)
    {
      if(BarControl.BarItemsLayout == BarItemsLayout.Horizontal)
      {
        // Horizontal item layout gives an upright strip, 6 wide and parent height minus 4.
        Size = new Size(6, Parent.Size.Height-4);
      }
      else
      {
        Size = new Size(Parent.Size.Width-4, 6);
      }
    }

    public override void OnGotInputFocus()
    {
      base.OnGotInputFocus ();
    }

    public override void OnLostFocus()
    {
      base.OnLostFocus();
    }
  }
}
