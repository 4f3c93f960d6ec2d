/*
 * Works as the drag handle of a bar: it sits inside a BarControl, which sits inside a bar
 * container. Mouse down starts a drag by taking input focus from BarManager and remembering the
 * grab point. Each mouse move then chooses what happens to the bar, checked in a fixed order: dock
 * it, float it, move it while floating, or shift its DockPoint within its current container.
 * Docking or floating can leave this control to go away with its bar. To keep the drag going, the
 * control first detaches itself into the static detachedControl, then hands the drag to the bar's
 * new drag control through ContinueDrag, passing the same grab point. EndDrag disposes the
 * detached control.
 */
using System;
using System.Windows.Forms;
using System.Drawing;

namespace BradaFen.Windows.Forms
{
  internal class BarDragControl : Control, IInputHandler, IUIInfrastructureSupport
  {
    protected override void OnDoubleClick(EventArgs e)
    {
      base.OnDoubleClick(e);

      IBar bar = Bar;

      // Double-clicking a floating bar docks it only if it is Dockable, and double-clicking a
      // docked bar floats it only if it is Floatable.
      if (bar.Floating)
      {
        if (bar.Dockable)
        {
          bar.Floating = false;
        }
      }
      else if (bar.Floatable)
      {
        bar.Floating = true;
      }
    }

    #region IUIInfrastructureSupport Members

    public virtual ICoolBarsUIItem CoolBarsItem
    {
      get { return BarControl.Bar; }
    }

    public virtual bool CanControlUIChain
    {
      get { return false; }
    }

    public virtual object DesignTimeComponent
    {
      get { return CoolBarsCore.GetItemCodeBinding(CoolBarsItem); }
    }

    #endregion

    public IBarManager BarManager
    {
      // Every drag control uses the single CoolBarsCore.DefaultManager rather than a manager of
      // its own bar.
      get { return CoolBarsCore.DefaultManager; }
    }

    public virtual BarControl BarControl
    {
      // Bar and the members built on it need the control to sit in a BarControl. A null Parent
      // makes this null.
      get { return (BarControl)Parent; }
    }

    public IBar Bar
    {
      get { return BarControl.Bar; }
    }

    public virtual void OnMouseEnter() { }
    public virtual void OnMouseLeave() { }

    public bool OutsideTheContainer(Point p)
    {
      // Without a container (the parent's parent), the point counts as outside.
      if (Parent == null || Parent.Parent == null)
      {
        return true;
      }

      // The container's client rectangle is enlarged by 16 on every side. For example, 200x30
      // becomes 232x62 starting at (-16,-16), so the point must go more than 16 past an edge to
      // count as outside.
      Rectangle r = Parent.Parent.ClientRectangle;

      r.Offset(-16, -16);
      r.Width += 2 * 16;
      r.Height += 2 * 16;
      return ! r.Contains(Parent.Parent.PointToClient(this.PointToScreen(p)));
    }

    /// <summary>
    /// A drop target. dockOn means joining that container. Otherwise dockStyle together with
    /// dockBefore or dockAfter places a new container next to the given control. skip marks a drop
    /// in the place the bar already has.
    /// </summary>
    internal class DockingArea
    {
      public DockStyle dockStyle = DockStyle.None;
      public Control dockBefore, dockAfter, dockOn = null;
      public bool skip = false;
    }
    
    public DockingArea NearNeighbourContainerBorder(Point p)
    {
      p = PointToScreen(p);

      Control container = Parent.Parent;

      // With fewer than two bars in the container, no neighbour area is offered.
      if (((IBarContainer)container).BarControls.Count < 2)
      {
        return null;
      }

      DockingArea da = new DockingArea();

      da.dockStyle = container.Dock;

      Rectangle r = container.RectangleToScreen(container.ClientRectangle);
        
      if (container.Dock == DockStyle.Top || container.Dock == DockStyle.Bottom)
      {
        // The band is shrunk by 2 at the top and bottom. A container at Y=0 with height 30 gives
        // the band 2..28. A point strictly between those rows counts as inside and returns null,
        // whatever its X.
        r.Offset(0, 2);
        r.Height -= 2 * 2;

        if (r.Contains(p) || r.Y < p.Y && r.Bottom > p.Y)
        {
          return null;
        }

        // Above the band means before a top-docked container but after a bottom-docked one,
        // because the order is mirrored for the two edges.
        if (r.Y >= p.Y)
        {
          if (container.Dock == DockStyle.Top)
          {
            da.dockBefore = container;
          }
          else
          {
            da.dockAfter = container;
          }
        }
        else
        {
          if (container.Dock == DockStyle.Top)
          {
            da.dockAfter = container;
          }
          else
          {
            da.dockBefore = container;
          }
        }
      }
      else
      {
        r.Offset(2, 0);
        r.Width -= 2 * 2;

        // For left and right containers, points exactly on the shrunken edges also count as
        // inside, because of <= and >=.
        if (r.Contains(p) || r.X <= p.X && r.Right >= p.X)
        {
          return null;
        }

        if (r.X > p.X)
        {
          if (container.Dock == DockStyle.Left)
          {
            da.dockBefore = container;
          }
          else
          {
            da.dockAfter = container;
          }
        }
        else
        {
          if (container.Dock == DockStyle.Left)
          {
            da.dockAfter = container;
          }
          else
          {
            da.dockBefore = container;
          }
        }
      }
 
      return da;
    }

    public DockingArea WithinTheOtherContainer(Point p)
    {
      Point winPoint = BarManager.MainForm.PointToClient(this.PointToScreen(p));
      // The hit child of the main form is walked up through its parents to the first
      // IBarContainer, if there is one.
      Control child = BarManager.MainForm.GetChildAtPoint(winPoint);

      while( child != null && ! (child is IBarContainer))
      {
        child = child.Parent;
      }

      IBarContainer thisBarContainer = child as IBarContainer;

      if(thisBarContainer != null)
      {
        // Empty containers, containers whose first bar floats or is fixed, and the bar's own
        // container are rejected.
        if(thisBarContainer.BarControls.Count == 0 ||
           ((BarControl)thisBarContainer.BarControls[0]).Bar.Floating ||
           ((BarControl)thisBarContainer.BarControls[0]).Bar.Fixed ||
           child == Parent.Parent)
        {
          return null;
        }

        Rectangle r = child.RectangleToScreen(child.ClientRectangle);

        p = PointToScreen(p);

        // The target must be hit at least 4 inside each edge.
        r.Offset(4, 4);
        r.Width -= 2*4;
        r.Height -= 2*4;

        if(!r.Contains(p))
        {
          return null;
        }

        DockingArea da = new DockingArea();

        // A fixed bar gets a new container next to the hit one. Any other bar joins the hit
        // container.
        if (Bar.Fixed)
        {
          //link to another container
          da.dockStyle = thisBarContainer.Control.Dock;

          if(thisBarContainer.Control.Dock==DockStyle.Top) // container is docked on top
          {
            // Example: r.Top=100, Height=40 and p.Y=125 give 25 > 20, so the pointer is in the
            // lower half and the bar docks after the container.
            if(Bar.Floating || p.Y-r.Top > r.Height/2)
            {
              da.dockAfter = thisBarContainer.Control; //cursor is in the lower half - so we'l link after it.
            }
            else
            {
              da.dockBefore = thisBarContainer.Control; //cursor is in the upper half - so we'l link it before.
            }
          }
          else if(thisBarContainer.Control.Dock==DockStyle.Bottom)
          {
            // Bottom and Left containers reverse the halves, so the lower or right half docks
            // before.
            if(p.Y-r.Top > r.Height/2)
            {
              da.dockBefore = thisBarContainer.Control; //cursor is in the lower half - so we'l link it before.
            }
            else
            {
              da.dockAfter = thisBarContainer.Control; // cursor is in the upper half - so we'l link after it.
            }
          }
          else if(thisBarContainer.Control.Dock==DockStyle.Left)
          {
            if(p.X-r.Left > r.Width/2)
            {
              da.dockBefore = thisBarContainer.Control; //cursor is in the righter half - so we'l link it before.
            }
            else
            {
              da.dockAfter = thisBarContainer.Control; //cursor is in the lefter half - so we'l link it after.
            }
          }
          else if(thisBarContainer.Control.Dock==DockStyle.Right)
          {
            if(p.X-r.Left > r.Width/2)
            {
              da.dockAfter = thisBarContainer.Control; //cursor is in the righter half - so we'l link it after.
            }
            else
            {
              da.dockBefore = thisBarContainer.Control; //cursor is in the lefter half - so we'l link it before.
            }
          }
          else
          {
            return null;
          }
          
          // Dropping next to the neighbour the bar already has sets skip, and StartDocking then
          // does nothing.
          if(da.dockBefore != null && Bar.DockBefore == da.dockBefore || da.dockAfter != null && Bar.DockAfter == da.dockAfter)
          {
            //we're drop in the same place. - we don't need to relink anything!
            da.skip = true;
          }
        }
        else
        {
          //link on another container
          da.dockOn = thisBarContainer.Control;
        }

        return da;
      }

      return null;
    }

    public DockingArea WithinDockingArea(Point p)
    {
      DockingArea da = new DockingArea();

      Point winPoint = BarManager.MainForm.PointToClient(this.PointToScreen(p));
      Control child = BarManager.MainForm.GetChildAtPoint(winPoint);

      while( child != null && ! (child is IBarContainer))
      {
        child = child.Parent;
      }

      IBarContainer bc = child as IBarContainer;

      if(bc!=null)
      {
        // A container whose first bar floats or is not Moveable takes no drops.
        if(bc.BarControls.Count == 0 ||
           ((BarControl)bc.BarControls[0]).Bar.Floating ||
           ! ((BarControl)bc.BarControls[0]).Bar.Moveable) 
        {
          return null;
        }

        // If either side is fixed, a new container is placed before the hit one with its dock
        // style. Otherwise the bar joins the hit container.
        if(((BarControl)bc.BarControls[0]).Bar.Fixed || Bar.Fixed)
        {
          da.dockStyle = bc.Control.Dock;
          da.dockBefore = bc.Control;
          return da;
        }
        else
        {
          da.dockOn = bc.Control;
          return da;
        }
      }
      else
      {
        // no dockingAreas under the cursor
        // so find the area belonging to the form

        if (BarManager.MainForm.ClientRectangle.Contains(winPoint))
        {
          // With no container under the pointer, the free client area is worked out from the
          // docked IBarContainer children. edges keeps the first container met on each side, in
          // Controls order.
          Rectangle dockingArea = BarManager.MainForm.ClientRectangle;

          Control[] edges = new Control[4]; //top, right, bottom, left

          foreach (Control c in BarManager.MainForm.Controls)
          {
            if (c.Dock != DockStyle.None)
            {
              //container is the same class (IBarContainter) mostly for safety.
              bc = c as IBarContainer;
              if (bc != null)
              {
                switch (c.Dock)
                {
                  case DockStyle.Top:
                    dockingArea.Offset(0, c.Height);
                    if (edges[0] == null)
                    {
                      edges[0] = c;
                    }
                    break;
                  case DockStyle.Bottom:
                    dockingArea.Height -= c.Height;
                    if (edges[2] == null)
                    {
                      edges[2] = c;
                    }
                    break;
                  case DockStyle.Left:
                    dockingArea.Offset(c.Width, 0);
                    if (edges[3] == null)
                    {
                      edges[3] = c;
                    }
                    break;
                  case DockStyle.Right:
                    dockingArea.Width -= c.Width;
                    if (edges[1] == null)
                    {
                      edges[1] = c;
                    }
                    break;
                }
              }
            }
          }
          // A free area narrower or lower than 32 offers no docking.
          if (dockingArea.Width < 2 * 16 || dockingArea.Height < 2 * 16)
          {
            return null;
          }

          // Sides are tested left, top, right, bottom, so a corner goes to the first match.
          // Example: dockingArea.X=50 and winPoint.X=60 give 10 < 16, so the bar docks Left after
          // edges[3].
          if (winPoint.X - dockingArea.X < 16)
          {
            da.dockStyle = DockStyle.Left;
            da.dockAfter = edges[3];
            return da;
          }

          if (winPoint.Y - dockingArea.Y < 16)
          {
            da.dockStyle = DockStyle.Top;
            da.dockAfter = edges[0];
            return da;
          }

          // The right-side distance is measured from dockingArea.Width, and it must be 0..15.
          int i = dockingArea.Width - winPoint.X;
          if (i >= 0 && i < 16)
          {
            da.dockStyle = DockStyle.Right;
            da.dockAfter = edges[1];
            return da;
          }

          i = dockingArea.Height - winPoint.Y;
          if (i >= 0 && i < 16)
          {
            da.dockStyle = DockStyle.Bottom;
            da.dockAfter = edges[2];
            return da;
          }
        }
      }

      return null;
    }

    public virtual void OnMouseMove(Point p)
    {
      // Moves are ignored unless this control holds input focus, which BeginDrag requests.
      if (! InputFocused)
      {
        return;
      }

      DockingArea da;

      // A floating bar docks only if it is Dockable and over a docking area. Otherwise it just
      // moves.
      if (Bar.Floating)
      {		
        if(Bar.Dockable)
        {
          if ((da= WithinDockingArea(p)) != null)
          {
            StartDocking(da, p);
            return;
          }
        }

        MoveFloatingBar(p);
        return;
      }
      
      // A docked bar tries, in order: another container, a neighbour border, floating, and finally
      // a new DockPoint in its container's coordinates.
      if ((da = WithinTheOtherContainer(p)) != null)
      {
        StartDocking(da, p); 
        return;
      }

      if ((da = NearNeighbourContainerBorder(p)) != null)
      {
        StartDocking(da, p);
        return;
      }

      if(Bar.Floatable && OutsideTheContainer(p))
      {
        StartFloating(p);
        return;
      }

      Bar.DockPoint = ((IBarInternal)Bar).BarContainer.Control.PointToClient(PointToScreen(p));
    }

    /// <summary>
    /// Reports capture if this control or any direct child holds it. Setting it affects only this
    /// control.
    /// </summary>
    public new bool Capture
    {
      get
      {
        if (base.Capture)
        {
          return true;
        }

        foreach (Control c in base.Controls)
        {
          if (c.Capture)
          {
            return true;
          }
        }
        return false;
      }
      set
      {
        base.Capture = value;
      }
    }

    protected virtual void DetachToKeepCapture()
    {
      if (detachedControl != null)
      {
        // already detached.
        return;
      }

      // if we were running without input capture the drag control would
      // disappear with the bar. Control would be lost (as well as our handling)
      // making  our capture exclusivity useless.
      // In result this is not allowing CoolBars controls to keep their exclusive capture.
      if (Capture)
      {
        // Moved into a 1x1 rectangle at (-1,-1) with no parent, and remembered for EndDrag to
        // dispose.
        Parent = null; //so we won't recieve events from our container.
        Bounds = new Rectangle(-1, -1, 1, 1); //so we won't receive any mouse events that distract us from our task.
        detachedControl = this; //so the drag control can be released when ready
      }
    }

    /// <summary>
    /// Shared by all instances, so only one detached control is tracked at a time.
    /// </summary>
    protected static Control detachedControl = null;

    protected virtual void StartDocking(DockingArea dockingArea, Point p)
    {
      if (dockingArea.skip)
      {
        return;
      }

      // The bar is read once here, because later steps work on the same bar even if this control
      // loses it.
      IBar bar = Bar; //saving Bar for later use as BarControl may be disposed during the operation.

      DetachToKeepCapture();
      BarManager.InputFocus = null;

      bar.Visible = false;
      
      bar.Floating = false;
      if (dockingArea.dockOn != null)
      {
        bar.DockStyle = dockingArea.dockOn.Dock;
        bar.DockOn = dockingArea.dockOn;
      }
      else
      {
        bar.DockStyle = dockingArea.dockStyle;
        bar.DockAfter = dockingArea.dockAfter;
        bar.DockBefore = dockingArea.dockBefore;
      }

      bar.Visible = true;

      // The bar may have a different drag control after re-docking. The drag continues there with
      // the same grab point, or ends if the bar has none.
      BarDragControl dragger = (BarDragControl)bar.DragControl;

      if (dragger != null)
      {
        dragger.ContinueDrag(beginDragPoint);
      }
      else
      {
        EndDrag();
      }
    }

    protected virtual void StartFloating(Point p)
    {
      IBar bar = Bar;

      Point barScreenPoint = PointToScreen(p);

      DetachToKeepCapture();
      BarManager.InputFocus = null;

      // The floating bounds keep their size, and their top-left corner goes to the pointer's
      // screen position.
      bar.FloatingBounds = new Rectangle(barScreenPoint, bar.FloatingBounds.Size);
      bar.Floating = true;

      BarDragControl dragger = (BarDragControl)bar.DragControl;

      if (dragger != null)
      {
        dragger.ContinueDrag(beginDragPoint);
      }
      else
      {
        EndDrag();
      }
    }

    private Point beginDragPoint = Point.Empty;

    protected virtual void MoveFloatingBar(Point p)
    {
      // Example: a grab point of (5,5) and p=(15,8) move the parent by (10,3). Converting the
      // target point back after the move gives (5,5) again, so the grab offset is kept.
      Point from = this.PointToScreen(beginDragPoint);
      Point to = this.PointToScreen(p);

      Point l = Parent.Location;
      l.Offset(to.X - from.X, to.Y - from.Y);
      Parent.Location = l;
      beginDragPoint = this.PointToClient(to);
    }

    internal void ContinueDrag(Point p)
    {
      BarControl bc = Parent as BarControl;
      // A bar in a DockedBarContainerControl on a form gets its form laid out before the drag
      // starts.
      if (bc != null && bc.Parent is DockedBarContainerControl)
      {
        // since some controls like Docked Containers are using MDI allignment technique
        // we need to ensure the control will be turned properly on BeginDrag
        Form f = bc.Parent.Parent as Form;
        if (f != null)
        {
          f.PerformLayout();
        }
      }

      BeginDrag(p);
    }

    public Point BeginDragPoint
    {
      get { return beginDragPoint; }
    }

    protected virtual void BeginDrag(Point p)
    {
      FocusInput();
      beginDragPoint = p;

      WINAPI.SetCursor(Cursors.SizeAll.Handle);
    }

    public virtual void OnMouseDown(Point p)
    {
      // Pressing on a floating bar first updates its floating container's z-order.
      if (Bar != null && Bar.Floating && Bar.BarControl != null)
      {
        FloatingBarContainerControl container = Bar.BarControl.Parent as FloatingBarContainerControl;
        if (container != null)
        {
          container.UpdateZOrder();
        }
      }

      BeginDrag(p);
    }

    public virtual void OnMouseUp(Point p)
    {
      // The detached control is released before input focus is given up, and focus is cleared only
      // if this control holds it.
      EndDrag();

      if (InputFocused)
      {
        BarManager.InputFocus = null;
      }
    }

    protected virtual void EndDrag()
    {
      if (detachedControl != null)
      {
        detachedControl.Dispose();
        detachedControl = null;
      }
    }

    #region Unhandled mouse buttons

    public virtual void OnRMouseDown(Point p) { }
    public virtual void OnRMouseUp(Point p) { }
    public virtual void OnMMouseDown(Point p) { }
    public virtual void OnMMouseUp(Point p) { }

    #endregion
   
    #region IInputHandler Members

    private bool inputCapture = false;

    public virtual void OnGotInputFocus()
    {
      InputCapture = true;
    }

    public virtual void OnLostFocus()
    {
      InputCapture = false;
    }

    public virtual void OnKeystroke(IntPtr vkCode)
    {
      // Escape drops the focus only while input capture is on.
      if (vkCode == (IntPtr)(int)Keys.Escape && InputCapture)
      {
        BarManager.InputFocus = null;
      }
    }

    public virtual void FocusInput()
    {
      BarManager.InputFocus = this;
    }

    public virtual bool InputCapture
    {
      get { return inputCapture; }
      set { 
        // Turning capture on requests focus and records whether the focus was actually obtained.
        if (value)
        {
          FocusInput();
          inputCapture = InputFocused;
        }
        else
        {
          inputCapture = false;
        }
      }
    }

    public virtual bool InputFocused
    {
      get { return BarManager.InputFocus == this; }
    }

    public virtual Control Control
    {
      get { return this; }
    }
    #endregion
  }
}
