/*
 * Hosts the child controls of one bar in Windows Forms: it builds a control for each of the bar's
 * items through the bar's behavior, sizes and places them, and lets the user reorder items by drag
 * and drop. Setting Bar subscribes to the item collection and lays the bar out. Later collection
 * changes call DestroyBarItemControls, which clears controlsCreated, then LayoutItems, which
 * rebuilds the children before placing them. Layout either wraps items onto rows (Multiline) or
 * keeps one row and hides what does not fit, horizontally or vertically. During a drag,
 * ProcessDragEvent moves a marker control between items, and OnDragDrop removes the item from its
 * source bar and inserts it here.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using BradaFen.Collections;
using System.Reflection;

namespace BradaFen.Windows.Forms
{
	/// <summary>
	/// Subclasses supply the skin that gives margins, minimum bounds and painting, and the control
	/// used as the drop marker.
	/// </summary>
	internal abstract class BarControl : CoolBarsControlBase, IBarItemContainer, IInputHandler
	{
		/// <summary>
		/// Kept so that Dispose can remove the same delegate from the bar's PropertyChanged event.
		/// </summary>
		private PropertyChangedEventHandler ItemPropertyChangedHandler	= null;
		/// <summary>
		/// The two manager handlers are stored for the same reason: Dispose unsubscribes them from
		/// the bar manager.
		/// </summary>
		private PropertyChangedEventHandler BarManagerPropertyChagedHandler;
		private EventHandler UIModeChagedHandler;
		private bool preventFocusCapture				= false;
		private bool preventChildPopups					= false;
		/// <summary>
		/// Created on first access through DropTargetControl. It is reset to null when its handle
		/// is destroyed or it is disposed, so the next access makes a new marker.
		/// </summary>
		private Control dropTargetControl				= null;
		private ToolTip toolTip							= new ToolTip();
		/// <summary>
		/// Set while a child sub-bar shows its popup. It is cleared when that popup hides or when
		/// this control leaves the active UI chain.
		/// </summary>
		private bool expandChilds						= false;
		/// <summary>
		/// Empty until the first layout pass after children are created records Size. Wrapping
		/// layouts then update one dimension, and DestroyBarItemControls empties it again.
		/// </summary>
		private Size maxSize							= Size.Empty;
		/// <summary>
		/// True when the last single-row layout had to hide at least one child because it did not
		/// fit.
		/// </summary>
		private bool collapsed							= false;
		/// <summary>
		/// Explicit behavior and skin. Null means the control follows the bar's own.
		/// </summary>
		IBehavior behavior								= null;
		ISkin skin										= null;
		/// <summary>
		/// Stops LayoutItems from running inside itself: a nested call returns at once.
		/// </summary>
		private bool inLayoutLoop						= false;
		/// <summary>
		/// False after DestroyBarItemControls. The next LayoutItems then recreates the children and
		/// runs the sizing pass, and CreateBarItemControls sets it back to true.
		/// </summary>
		private bool controlsCreated					= false;
		/// <summary>
		/// Stored so that DestroyBarItemControls can remove the same delegates from each sub-bar.
		/// </summary>
		private EventHandler ShowChildPopupHandler		= null;
		private EventHandler HideChildPopupHandler		= null;
		/// <summary>
		/// Only a property reported as "Movable" rebuilds the children and relays out the bar;
		/// every other bar property is ignored here.
		/// </summary>
		protected virtual void OnItemPropertyChanged(object sender, PropertyInfo prop)
		{
			if (prop.Name == "Movable")
			{
				RefreshBar();
			}
		}
		private IBar bar;
		/// <summary>
		/// Stay at -1 until a wrapping layout pass sets them. In single-row mode the getters
		/// compute the value from Size instead.
		/// </summary>
		private int rowHeight = -1;
		private int rowWidth = -1;

		/// <summary>
		/// The collection handlers are created before Bar is assigned because the Bar setter calls
		/// OnBarReassigned, which subscribes them. Assigning Bar first would subscribe null
		/// delegates.
		/// </summary>
		public BarControl(IBar bar) : base()
		{
			Size = Size.Empty;
			ShowChildPopupHandler	= new EventHandler(OnShowChildPopup);
			HideChildPopupHandler	= new EventHandler(OnHideChildPopup);
			OnBarItemsAteredHandler = new CollectionAlteredEventHandler(OnBarItemsAtered);
			OnItemsCollectionChangedHandler = new ItemsCollectionChangedHandler(OnItemsCollectionChanged);
			InitializeComponent();
			Bar = bar;
			AllowDrop = true;
			// Floating bars and popup bars show tooltips even when the form is not active. Only
			// the toolbar behavior keeps tooltips active at all.
			if (Bar.Floating || this.Bar.Behavior == BarManager.DefaultPopupBarBehavior)
			{
				toolTip.ShowAlways = true;
			}
			if (this.Bar.Behavior != BarManager.DefaultToolBarBehavior)
			{
				toolTip.Active = false;
			}
			// Each handler is stored in its field as it is subscribed, so Dispose can remove
			// exactly that delegate.
			BarManager.UIModeChanged += UIModeChagedHandler = new EventHandler(OnUIModeChanged);
			BarManager.PropertyChanged += BarManagerPropertyChagedHandler = new PropertyChangedEventHandler(OnBarManagerPropertyChanged);
			if (bar != null)
			{
				bar.PropertyChanged += ItemPropertyChangedHandler = new PropertyChangedEventHandler(OnItemPropertyChanged);
			}
		}


        protected virtual void OnUIModeChanged(object sender, EventArgs e)
        {
            // Without a manager, or in design mode, a UI mode change leaves the children as they
            // are.
            if (BarManager == null || BarManager.InDesignMode)
                return;
            RefreshBar();
        }


		protected virtual void OnBarManagerPropertyChanged(object sender, PropertyInfo prop)
		{
			if (Bar.BarManager == null)
				return;
			// Only image-related manager properties rebuild the children, since they change item
			// sizes.
			if (prop.Name == "NormalImages" || prop.Name == "LargeImages" || prop.Name == "ShowLargeImages")
			{
				RefreshBar();
			}
		}
		/// <summary>
		/// Works out an anchor control to insert after and its index among the item controls.
		/// Unless copying, it removes the item from its source bar, adjusts the index when source
		/// and target are the same bar, and inserts into this bar.
		/// </summary>
		protected override void OnDragDrop(DragEventArgs e)
		{
			base.OnDragDrop(e);

			// Disposing the marker clears the field through CleanDropTargetControl, so the next
			// drag creates a fresh one.
			DropTargetControl.Dispose();
			if (e.Effect == DragDropEffects.None)
				return;
			BarItemControl dragCtrl = BarItemControl.dragDropItem;
			if (dragCtrl == null)
				return;
			Point p = PointToClient(new Point(e.X, e.Y));
			Control dest = FindDropTarget(p);
			if (dest == BarItemControl.dragDropItem)
				return;
			// A drop with no target is accepted only on an empty bar.
			if (dest == null && Bar.BarItems.Count > 0)
				return;
			Control destNext = null;
			if ((dest is BarItemControl))
			{
				// An infrastructure control counts as the anchor itself, and the item is inserted
				// after it.
				if (dest is IUIInfrastructureSupport)
				{
					destNext = dest;
				}
				else if (this.BarItemsLayout == BarItemsLayout.Horizontal)
				{
					// The anchor is chosen by the half of the target under the pointer. For a
					// target at Left 100 and Width 40, a drop at x 125 (25 > 20) inserts after the
					// target; a drop at x 110 inserts after the previous control in tab order.
					if (p.X - dest.Left > dest.Width / 2)
						destNext = dest;
					else
						destNext = GetNextControl(dest, false);
				}
				else
				{
					if (p.Y - dest.Top > dest.Height / 2)
						destNext = dest;
					else
						destNext = GetNextControl(dest, false);
				}
			}
			IBarItem barItem = dragCtrl.BarItem;
			IBar dragBar = dragCtrl.ParentBar;
			IBarItem destNextItem = null;
			// Counts the item controls that come before the anchor among the children. When
			// children map one to one to items, this is the anchor item's index in BarItems. The
			// insert step checks that and falls back to IndexOf.
			int barItemDestIndex = 0;
			if (destNext != null && (destNext is BarItemControl))
			{
				destNextItem = ((BarItemControl)destNext).BarItem;
				foreach (Control ctrl in Controls)
				{
					if (ctrl == destNext)
						break;
					if (ctrl is BarItemControl)
					{
						barItemDestIndex++;
					}
				}
			}
			if (e.Effect != DragDropEffects.Copy)
			{
				// Finds the dragged control's index among its parent's item controls. Removing by
				// that index takes the exact entry the user dragged.
				int ind = 0;
				foreach (Control ctrl in dragCtrl.Parent.Controls)
				{
					if (ctrl == dragCtrl)
						break;
					if (ctrl is BarItemControl)
						ind++;
				}
				if (ind < dragBar.BarItems.Count && dragBar.BarItems[ind] == barItem)
				{
					((IList)dragBar.BarItems).RemoveAt(ind); // faster than using the Remove(..) method
					// Removing an earlier entry of this same bar shifts the anchor down by one.
					// For example, with items A B C D, dragging A to after C gives index 2; after
					// removal B C D, the index becomes 1, which is C, so A is inserted at 2,
					// giving B C A D.
					if (dragBar == this.Bar && barItemDestIndex > ind)
						barItemDestIndex--;
				} 
				else 
					dragBar.BarItems.Remove(barItem);
			}
			// With no anchor item, the dropped item goes to the front of the bar.
			if (destNext == null || !(destNext is BarItemControl))
				this.Bar.BarItems.Insert(0, barItem);
			else
			{
				if (barItemDestIndex < this.Bar.BarItems.Count && this.Bar.BarItems[barItemDestIndex] == destNextItem)
					this.Bar.BarItems.Insert(barItemDestIndex + 1, barItem);
				else
					this.Bar.BarItems.Insert(this.Bar.BarItems.IndexOf(destNextItem) + 1, barItem);
			}
		}
		/// <summary>
		/// Returns the control that the drop marker should sit beside, or null when no drop is
		/// possible here. Besides finding the target, it opens a sub-bar's popup when the pointer
		/// is over one.
		/// </summary>
		Control FindDropTarget(Point pt)
		{
			Control result = base.GetChildAtPoint(pt);
			bool resultIsNotNull = result != null;
			// Returning the marker itself lets ProcessDragEvent see that nothing changed and leave
			// the marker where it is.
			if (result != null && result == DropTargetControl)
				return result;
			if (result is IUIInfrastructureSupport)
			{
				CoolBarsControlBase cbc = (result as CoolBarsControlBase);
				if (cbc == null) //fixes strange error when one menu popups while mouse is over others custimize control
					return null;
				// From an infrastructure control, the search runs forward in tab order for a
				// left-aligned control and backward for a right-aligned one, stopping at the first
				// ordinary item control.
				bool next = cbc.ControlAlign == ControlAlign.Left;

				result = GetNextControl(result, next);
				while (result != null)
				{
					if (!(result is IUIInfrastructureSupport) && result is BarItemControl)
						return result;
					result = GetNextControl(result, next);
				}				
			}
			// Hovering a sub-bar opens its popup, so the item can be dragged into it.
			if (result is SubBarControl)
			{
				SubBarControl sc = (SubBarControl)result;
				sc.FocusInput();
				sc.DoPopup();
			}
			else if (result == null)
			{
				// When the pointer is over empty space, the outer loop follows the bar's item
				// order and keeps overwriting, so the result is the visible control of the last
				// item that has one.
				foreach (IBarItem item in Bar.BarItems)
				{
					foreach (Control ctrl in Controls)
					{
						if (ctrl is IUIInfrastructureSupport) continue;
						if (!ctrl.Visible) continue;
						BarItemControl bic = ctrl as BarItemControl;
						if (bic != null && bic.BarItem == item)
						{
							result = bic;
						}
					}
				}
				// With no visible item control, it falls back to the first visible left-aligned
				// item control, or to the bar's drag control if there is none.
				if (result == null)
				{
					result = Bar.DragControl;

					foreach (Control ctrl in Controls)
					{
						BarItemControl ic = ctrl as BarItemControl;

						if (ic != null && ic.Visible && ic.ControlAlign == ControlAlign.Left)
						{
							result = ic;
							break;
						}
					}
				}
				// resultIsNotNull can only be true here when the infrastructure search found
				// nothing. Landing on the dragged control then means no drop.
				if (resultIsNotNull && result == BarItemControl.dragDropItem)
					return null;
			}
			// Apart from the marker shortcut above, a bar that is not customizable refuses every
			// drop target.
			if (!this.Bar.Customizable)
				return null;
			return result;
		}
		/// <summary>
		/// Called on drag enter and drag over. Only drags that started from a bar item control (the
		/// static dragDropItem) are handled, and anything else gets DragDropEffects.None. The
		/// method sets e.Effect and positions or hides the marker.
		/// </summary>
		protected virtual void ProcessDragEvent(DragEventArgs e)
		{
			BarItemControl dragCtrl = BarItemControl.dragDropItem;
			if (dragCtrl != null)
			{
				e.Effect = e.AllowedEffect;
				Point p = PointToClient(new Point(e.X, e.Y));
				Control innerCtrl = FindDropTarget(p);
				// Same target as the marker: the marker stays as it is, and the effect is already
				// the allowed one.
				if (innerCtrl == DropTargetControl)
					return;
				// Over the dragged control itself the marker is hidden, but the effect stays Move.
				if (innerCtrl != null && innerCtrl == dragCtrl)
				{
					DropTargetControl.Dispose();
					e.Effect = DragDropEffects.Move;
					return;
				}
				if (innerCtrl != null)
				{
					Control next = null;
					Point dropTargetLocation;
					if (this.BarItemsLayout == BarItemsLayout.Horizontal)
					{
						// The marker starts one pixel left of the target. For Left 100 and Width
						// 40, a pointer at x 130 (right half) gives x = 99 + 38 = 137, or 136 when
						// no control follows. A pointer at x 110 gives 99, or 100 when no control
						// precedes it.
						int x = innerCtrl.Left - 1;

						if (!(innerCtrl is BarItemControl) || 
							innerCtrl is IUIInfrastructureSupport ||
							(p.X - innerCtrl.Left > innerCtrl.Width / 2))
						{
							x += innerCtrl.Width - 2; // 2 - strink border size
							next = GetNextControl(innerCtrl, true);
							if (next == null)
								x--;
						} 
						else 
						{
							next = GetNextControl(innerCtrl, false);
							if (next == null)
								x++;
						}
						dropTargetLocation = new Point(x, DropTargetControl.Location.Y);
					}
					else
					{
						int y = innerCtrl.Top - 1;
						if (!(innerCtrl is BarItemControl) || p.Y - innerCtrl.Top > innerCtrl.Height / 2)
						{
							y += innerCtrl.Height - 2; // 2 - strink border size
							next = GetNextControl(innerCtrl, true);
							if (next == null)
								y--;
						} 
						else 
						{
							next = GetNextControl(innerCtrl, false);
							if (next == null)
								y++;
						}
						dropTargetLocation = new Point(DropTargetControl.Location.X, y);
					}
					// If the neighbour on the drop side is the dragged control, dropping would not
					// change the order, so the marker is hidden.
					if (next == dragCtrl)
					{
						DropTargetControl.Dispose();
						e.Effect = e.AllowedEffect;
						return;
					}
					// The marker takes the target's height in a horizontal layout and its width in
					// a vertical one, so it spans the row or column.
					if (this.BarItemsLayout == BarItemsLayout.Horizontal)
					{
						DropTargetControl.Bounds = new Rectangle(
							dropTargetLocation.X, innerCtrl != null ? innerCtrl.Top : DropTargetControl.Top, 
							DropTargetControl.Width, innerCtrl != null ? innerCtrl.Height : DropTargetControl.Height);
					} 
					else 
					{
						DropTargetControl.Bounds = new Rectangle(
							innerCtrl != null ? innerCtrl.Left : DropTargetControl.Left, dropTargetLocation.Y,
							innerCtrl != null ? innerCtrl.Width : DropTargetControl.Width, DropTargetControl.Height);
					}
					DropTargetControl.Visible = true;
					return;
				}
				// An empty bar shows the marker where it already is, so a first item can be
				// dropped.
				if (Bar.BarItems.Count == 0)
				{
					DropTargetControl.Visible = true;
					return;
				}
			}
			// Every other case hides the marker and refuses the drop.
			DropTargetControl.Dispose();
			e.Effect = DragDropEffects.None;
		}
		protected override void OnDragEnter(DragEventArgs e)
		{
			// The effect is set before the base method raises DragEnter, so subscribers see the
			// value chosen here.
			ProcessDragEvent(e);
			base.OnDragEnter (e);
		}
		protected override void OnDragOver(DragEventArgs e)
		{
			ProcessDragEvent(e);
			base.OnDragOver (e);
		}

		protected override void OnDragLeave(EventArgs e)
		{
			base.OnDragLeave (e);
			// Leaving the control removes the marker.
			DropTargetControl.Dispose();
		}

		public override IBarManager BarManager
		{
			get
			{
				if (Bar == null)
					return null;
				return Bar.BarManager;
			}
		}

		public abstract IBarSkin Skin
		{
			get;
		}

		/// <summary>
		/// Sums the widths of all children, hidden ones included, and adds the left and right
		/// margins. For example, widths 20, 30 and 50 give 100 plus margins. With no width at all
		/// it returns the minimum width without margins.
		/// </summary>
		public int MaxWidthNeeded
		{
			get
			{
				int result = 0;
				foreach(Control ctrl in this.Controls)
				{
					result += ctrl.Width;
				}
				if (result == 0)
					return MinimumBounds.Width;
				result += this.Skin.NonItemsLeftMargin(this) + this.Skin.NonItemsRightMargin(this);
				return result;
			}
		}
		/// <summary>
		/// The widest visible child plus margins: the width needed if each child sat on its own
		/// row.
		/// </summary>
		public int MinWidthNeeded
		{
			get
			{
				int result = 0;
				foreach(Control ctrl in this.Controls)
				{
					if (!ctrl.Visible)
						continue;
					result = Math.Max(ctrl.Width, result);
				}
				if (result == 0)
					return MinimumBounds.Width;
				result += this.Skin.NonItemsLeftMargin(this) + this.Skin.NonItemsRightMargin(this);
				return result;
			}
		}
		/// <summary>
		/// The right edge of the rightmost visible child plus the right margin. The left margin is
		/// already part of each child's position.
		/// </summary>
		public int WidthUsed
		{
			get
			{
				int result = 0;
				foreach(Control ctrl in this.Controls)
				{
					if (!ctrl.Visible)
						continue;
					result = Math.Max(ctrl.Right, result);
				}
				if (result == 0)
					return MinimumBounds.Width;
				result += this.Skin.NonItemsRightMargin(this);
				return result;
			}
		}

		/// <summary>
		/// Fixed, floating or non-moveable bars wrap items onto rows. All other bars stay on one
		/// row and hide items that do not fit.
		/// </summary>
		public virtual bool Multiline
		{
			get
			{
				return Bar != null && 
					(Bar.Fixed || Bar.Floating || !Bar.Moveable);
			}
		}

		public bool PreventFocusCapture
		{
			get { return preventFocusCapture; }
			set { preventFocusCapture = value; }
		}
		public bool PreventChildPopups
		{
			get { return preventChildPopups; }
			set { preventChildPopups = value; }
		}

		public override ICoolBarsUIItem CoolBarsItem
		{
			get
			{
				return Bar;
			}
		}

		#region IBarControl Members
        /// <summary>
        /// A full rebuild, the customize control included, followed by the parent container
        /// relaying out all its bars.
        /// </summary>
        public virtual void RefreshBar()
        {
            DestroyBarItemControls();
            LayoutItems();
            IBarContainer pc = Parent as IBarContainer;
            if (pc != null)
                pc.LayoutBars();
        }


		public virtual DragDropEffects AllowedItemDDEffects
		{
			get
			{
				return Bar.AllowedDDEffects;
			}
		}

		/// <summary>
		/// Creates the marker on demand and hooks both events that clear the field, so a disposed
		/// marker is never handed out again.
		/// </summary>
		protected virtual Control DropTargetControl
        {
            get
            {

                if (dropTargetControl == null)
                {
                    dropTargetControl = CreateDropTargetControl();
                    dropTargetControl.HandleDestroyed += CleanDropTargetControl;
                    dropTargetControl.Disposed += CleanDropTargetControl;
                }
                return dropTargetControl;
            }
        }

        private void CleanDropTargetControl(object sender, EventArgs e)
        {
            dropTargetControl = null;
        }

        protected abstract Control CreateDropTargetControl();

		public ToolTip ToolTip
		{
			get
			{
				return toolTip;
			}
		}
		#endregion
		#region IControlUIChain Members
		public bool ExpandChilds
		{
			get
			{
				// Inside a popup bar container, children are never expanded.
				if (Parent is PopupBarContainerControl)
					return false;
				return expandChilds;
			}
		}
		#endregion
		#region IBarLayout Members
		public virtual BarItemsLayout BarItemsLayout
		{
			get
			{
				// Floating bars and bars docked top or bottom lay items out horizontally; every
				// other dock style lays them out vertically.
				if (this.Bar.Floating || 
					Bar.DockStyle == DockStyle.Top || Bar.DockStyle == DockStyle.Bottom)
					return BarItemsLayout.Horizontal;
				return BarItemsLayout.Vertical;
			}
		}

		public virtual Size MinSize
		{
			get
			{
				return MinimumBounds;
			}
		}

		/// <summary>
		/// The natural size recorded by the first layout after children were created; empty between
		/// a destroy and the next layout.
		/// </summary>
		public virtual Size MaxSize
		{
			get
			{
				return maxSize;
			}
		}

		public bool IsCollapsed
		{
			get
			{
				return collapsed;
			}
		}
		#endregion
		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// Unsubscribes from the manager and the bar so they stop calling this control, and
			// releases the manager's input focus if this control holds it. The bar is then told
			// that the control is gone.
			if( disposing )
			{
				toolTip.Dispose();
				if (BarManager != null)	//fixes exceptions thrown in BarManager.UIModeChanged event 
				{						//when Control is being destroyed and handlers are not
										//removed yet
					BarManager.PropertyChanged -= BarManagerPropertyChagedHandler;
					BarManager.UIModeChanged -= UIModeChagedHandler;
					if (InputFocused)
						BarManager.InputFocus = null;
				}
				if (Bar != null)
				{
					Bar.PropertyChanged -= ItemPropertyChangedHandler;
					Bar.BarItems.Altered -= OnBarItemsAteredHandler;
					Bar.ItemsCollectionChanged -= OnItemsCollectionChangedHandler;
					Bar.OnControlDisposed(this);
				}
			}
			base.Dispose( disposing );
		}
		#region Component Designer generated code
		private void InitializeComponent()
		{
		}
		#endregion
		/// <summary>
		/// Can be set once. Setting the same value does nothing, and any other value after the
		/// first throws.
		/// </summary>
		public IBar Bar
		{
			get 
			{ 
				return bar; 
			}
			set 
			{
				if (bar == value)
					return;
				if (bar != null)
					throw new Exception("BarControl.Bar property reassignment is not supported yet.");
				bar = value;
				// Subscribes to the new bar's collections and builds the children before the
				// explicit behavior and skin are compared with the bar's.
				OnBarReassigned();
				// An explicit behavior equal to the bar's is dropped, so the control follows the
				// bar from now on. A different explicit one raises BehaviorChanged, because the
				// effective value may have changed with the new bar.
				if (this.Bar.Behavior == behavior)
					this.Behavior = null;
				else
				{
					if(behavior != null)
						OnBehaviorChanged();
				}
				// The same for an explicit skin that equals the bar's own.
				if (this.Bar.Skin == skin)
				{
					SkinRoot = null;
				}
				else
				{
					if (skin != null)
						OnSkinChanged();
				}
			}
		}

		/// <summary>
		/// Returns the explicit behavior if set, otherwise the bar's, otherwise null. The setter
		/// stores null when given the bar's own behavior, so the control keeps following the bar.
		/// </summary>
		public IBehavior Behavior
		{
			get
			{
				if (behavior != null) 
					return behavior;
				if (Bar != null)
					return this.Bar.Behavior;
				return null;
			}
			set
			{
				if(value == Behavior) 
					return;
				if (Bar != null && Bar.Behavior == value)
					behavior = null;
				else
					behavior = value;
				OnBehaviorChanged();
			}
		}
		/// <summary>
		/// Works like Behavior: explicit skin first, then the bar's. Assigning the bar's own skin
		/// keeps the field null.
		/// </summary>
		public ISkin SkinRoot
		{
			get
			{
				if (skin != null)
					return skin;
				if (Bar != null)
					return this.Bar.Skin;
				return null;
			}
			set
			{
				if(value == SkinRoot) 
					return;
				if (Bar != null && Bar.Skin == value)
					skin = null;
				else
					skin = value;
				OnSkinChanged();
			}
		}

		public event EventHandler BehaviorChanged;
		protected virtual void OnBehaviorChanged()
		{
			if (BehaviorChanged != null)
				BehaviorChanged(this, EventArgs.Empty);
		}
		public event EventHandler SkinChanged;
		protected virtual void OnSkinChanged()
		{
			if (SkinChanged != null)
				SkinChanged(this, EventArgs.Empty);
		}

		#region IBarItemContainer Members
		public IBarItemContainer IBarItemContainer
		{
			get 
			{
				return this;
			}
		}

		Control IBarItemContainer.Control
		{
			get 
			{
				return this;
			}
		}

		IBarContainer IBarItemContainer.Parent
		{
			get 
			{
				return Parent as IBarContainer;
			}
		}
		#endregion

		/// <summary>
		/// Lower bound for every size computed in layout; Size.Empty when there is no manager or
		/// skin.
		/// </summary>
		private Size MinimumBounds
		{
			get
			{
				if (BarManager == null || this.Skin == null)
					return Size.Empty;
				return this.Skin.MinimumBounds(this);
			}
		}
		protected override void OnSizeChanged(EventArgs e)
		{
			base.OnSizeChanged (e);
			// Invalidate(true) repaints the children too, since stretched children change with the
			// bar's size.
			Invalidate(true);
		}
		/// <summary>
		/// In the first pass after a destroy, it creates the children and resizes the bar to fit
		/// them. On later calls it places the children inside the current size, wrapping them onto
		/// rows or hiding those that do not fit. ItemsRelayouted is raised in every non-nested
		/// call, even when an exception ends the pass.
		/// </summary>
		public virtual void LayoutItems()
		{
			if (inLayoutLoop)
				return;
			inLayoutLoop = true;
			try
			{
				if (!controlsCreated)
				{
					collapsed = false;
					CreateBarItemControls();
					Control customizeControl = CustomizeControl;
					if (this.BarItemsLayout == BarItemsLayout.Horizontal)
					{
						bool widthChanged = false;
						bool heightChanged = false;
						do
						{
							// Starts from the minimum row height. Widths are summed and the
							// tallest child gives the height, then the margins are added. For
							// example, children 23, 23 and 40 wide and 22 high, non-item size (8,
							// 6) and minimum bounds (30, 28) give (86, 22) + (8, 6) = (94, 28).
							Size sz = new Size(0, MinimumBounds.Height - this.Skin.NonItemsSize(this).Height);
							RowHeight = MinimumBounds.Height - this.Skin.NonItemsSize(this).Height;
							foreach(Control ctrl in this.Controls)
							{
								if (heightChanged && ctrl.Height > this.Size.Height)
									ctrl.Height = this.Size.Height;
								RowHeight = Math.Max(ctrl.Height, RowHeight);
								sz.Width += ctrl.Width;
								sz.Height = Math.Max(sz.Height, ctrl.Height);
							}
							sz += this.Skin.NonItemsSize(this);
							sz.Width = Math.Max(sz.Width, MinimumBounds.Width);
							if (widthChanged) sz.Width = Size.Width;
							if (heightChanged) sz.Height = Size.Height;
							// Repeats until Size takes the computed value. If Size does not take a
							// dimension, that dimension is frozen to the actual size, and in the
							// horizontal case taller children are clipped to it on the next pass.
							if (Size == sz)
								break;
							Size = sz;
							if (Size.Width != sz.Width)
								widthChanged = true;
							if (Size.Height != sz.Height)
								heightChanged = true;
						} while (true);
						// Children are placed end to end from the top-left margin. The customize
						// control is left out of the run and pinned to the far edge.
						Point p = new Point(this.Skin.NonItemsLeftMargin(this), this.Skin.NonItemsTopMargin(this));
						foreach(Control ctrl in this.Controls)
						{
							if (ctrl != customizeControl)
							{
								ctrl.Location = p;
								p.X += ctrl.Width;
							}
						}
						if (customizeControl != null)
							customizeControl.Location = new Point(Width - customizeControl.Width - this.Skin.NonItemsRightMargin(this), p.Y);
					}
					else
					{
						bool widthChanged = false;
						bool heightChanged = false;
						do
						{
							Size sz = new Size(MinimumBounds.Width - this.Skin.NonItemsSize(this).Width, 0);
							RowWidth = MinimumBounds.Width - this.Skin.NonItemsSize(this).Width;
							foreach(Control ctrl in this.Controls)
							{
								// The vertical layout mirrors the horizontal one: width is the
								// frozen dimension here, and heights are summed.
								if (widthChanged && ctrl.Width > this.Size.Width)
									ctrl.Width = this.Size.Width;
								RowWidth = Math.Max(ctrl.Width, RowWidth);
								sz.Height += ctrl.Height;
								sz.Width = Math.Max(sz.Width, ctrl.Width);
							}
							sz += this.Skin.NonItemsSize(this);
							sz.Height = Math.Max(sz.Height, MinimumBounds.Height);
							if (widthChanged) sz.Width = Size.Width;
							if (heightChanged) sz.Height = Size.Height;
							if (Size == sz)
								break;
							Size = sz;
							if (Size.Width != sz.Width)
								widthChanged = true;
							if (Size.Height != sz.Height)
								heightChanged = true;
						} while (true);
						Point p = new Point(this.Skin.NonItemsLeftMargin(this), this.Skin.NonItemsTopMargin(this));
						foreach(Control ctrl in this.Controls)
						{
							if (ctrl != customizeControl)
							{
								ctrl.Location = p;
								p.Y += ctrl.Height;
							}
						}
						if (customizeControl != null)
							customizeControl.Location = new Point(p.X, Height - customizeControl.Height - this.Skin.NonItemsBottomMargin(this));
					}
					// Records the natural size only once per creation pass, so later wrapping or
					// collapsing does not overwrite it.
					if (maxSize.IsEmpty)
						maxSize = Size;
				}
				else
				{
					// r is the client area inside the skin's margins, the space children are
					// placed in.
					Rectangle r = ClientRectangle;
					r.Offset(new Point(this.Skin.NonItemsLeftMargin(this), this.Skin.NonItemsTopMargin(this)));
					r.Width -= this.Skin.NonItemsRightMargin(this) + this.Skin.NonItemsLeftMargin(this);
					r.Height -= this.Skin.NonItemsBottomMargin(this) + this.Skin.NonItemsTopMargin(this);
					if (Multiline)
					{						
						int rowCount = 1;
						Control dragControl = Bar.DragControl;
						// The drag control takes part only if it is really a child here. Every row
						// then starts after its width.
						if (dragControl != null && dragControl.Parent != this)
							dragControl = null;
						// Trailing right-aligned controls are hidden first. RightAlignControls
						// later places them at the row end and shows them again.
						HideRightAlignedControls();
						if (this.BarItemsLayout == BarItemsLayout.Horizontal)
						{
							if (dragControl != null)
							{
								r.Offset(dragControl.Width, 0);
								r.Width -= dragControl.Width;
							}	
							RowHeight = MinimumBounds.Height - this.Skin.NonItemsSize(this).Height;
							// Each pass places children row by row. A child taller than RowHeight
							// raises it and restarts the pass. A child that would cross the right
							// edge starts a new row, unless it already begins its row. For
							// example, with width 100 and children 40 wide, the third child moves
							// to row 2 at y + RowHeight.
							while (true)
							{
								Point p = r.Location;
								rowCount = 1;
								int actualHeight = 0;
								bool rowHeigtChanged = false;
								foreach(Control ctrl in this.Controls)
								{
									if (ctrl != dragControl)
									{
										BarItemControl itemControl = ctrl as BarItemControl;
										if (itemControl != null && itemControl.BarItem is Separator)
										{
											// Separators show only on the first row; later
											// separators are hidden and take no space.
											ctrl.Visible = rowCount == 1;
											if (rowCount > 1)
												continue;
										}
										actualHeight = Math.Max(ctrl.Height, actualHeight);
										if (RowHeight < ctrl.Height)
										{
											RowHeight = ctrl.Height;
											rowHeigtChanged = true;
											break;
										}
										ctrl.Height = RowHeight;
										if (p.X != r.Left)
										{
											if (p.X + ctrl.Width > r.Right)
											{
												p = r.Location;
												p.Y += RowHeight * rowCount;
												rowCount++;
											}
										}
										ctrl.Location = p;
										p.X += ctrl.Width;
									}
								}
								if (rowHeigtChanged)
									continue;
								// If every child is shorter than RowHeight, the row shrinks to the
								// tallest child and the pass runs again. It never shrinks below
								// the minimum row height.
								if (RowHeight > actualHeight &&
									actualHeight > MinimumBounds.Height - this.Skin.NonItemsSize(this).Height)
								{
									RowHeight = actualHeight;
									continue;
								}
								break;
							}
							// Height becomes rows times row height plus the top and bottom
							// margins, and the width is kept.
							Size s = new Size(this.Size.Width, 
											  RowHeight * rowCount + Skin.NonItemsTopMargin(this) + Skin.NonItemsBottomMargin(this) );
							if (Size != s)
								Size = s;
							maxSize.Height = Height;
						}
						else
						{
							if (dragControl != null)
							{
								r.Offset(0, dragControl.Height);
								r.Height -= dragControl.Height;
							}	
							// The vertical case mirrors this in columns: RowWidth grows or shrinks
							// to fit, and wrapping happens at the bottom edge.
							RowWidth = MinimumBounds.Width - this.Skin.NonItemsSize(this).Width;
							while (true)
							{
								Point p = r.Location;
								rowCount = 1;
								int actualWidth = 0;
								bool rowWidthChanged = false;
								foreach(Control ctrl in this.Controls)
								{
									if (ctrl != dragControl)
									{
										BarItemControl itemControl = ctrl as BarItemControl;
										if (itemControl != null && itemControl.BarItem is Separator)
										{
											ctrl.Visible = rowCount == 1;
											if (rowCount > 1)
												continue;
										}
										actualWidth = Math.Max(ctrl.Width, actualWidth);
										if (RowWidth < ctrl.Width)
										{
											RowWidth = ctrl.Width;
											rowWidthChanged = true;
											break;
										}
										ctrl.Width = RowWidth;
										if (p.Y != r.Top)
										{
											if (p.Y + ctrl.Height > r.Bottom)
											{
												p = r.Location;
												p.X += RowWidth * rowCount;
												rowCount++;
											}
										}
										ctrl.Location = p;
										p.Y += ctrl.Height;
									}
								}
								if (rowWidthChanged)
									continue;
								if (RowWidth > actualWidth &&
									actualWidth > MinimumBounds.Width - this.Skin.NonItemsSize(this).Width)
								{
									RowWidth = actualWidth;
									continue;
								}
								break;
							}
							Size s = new Size(RowWidth * rowCount + this.Skin.NonItemsLeftMargin(this) + this.Skin.NonItemsRightMargin(this), this.Size.Height);
							if (Size != s)
								Size = s;
							maxSize.Width = Width;
						}
						// Once items wrap, every separator is hidden, first-row ones included.
						if (rowCount > 1)
						{
							foreach(Control ctrl in this.Controls)
							{
								BarItemControl itemControl = ctrl as BarItemControl;
								if (itemControl != null && itemControl.BarItem is Separator)
								{
									ctrl.Visible = false;
								}
							}
						}
					}
					else 
					{
						// Single-row mode stretches each child, the customize control included, to
						// the row's full height (or width), then places the non-customize children
						// end to end.
						Control customizeControl = CustomizeControl;
						if (this.BarItemsLayout == BarItemsLayout.Horizontal)
						{
							Point p = r.Location;
							foreach(Control ctrl in this.Controls)
							{
								ctrl.Height = r.Height;
								if (ctrl != customizeControl)
								{
									ctrl.Location = p;
									p.X += ctrl.Width;
								}
							}
						} 
						else 
						{
							Point p = r.Location;
							foreach(Control ctrl in this.Controls)
							{
								ctrl.Width = r.Width;
								if (ctrl != customizeControl)
								{
									ctrl.Location = p;
									p.Y += ctrl.Height;
								}
							}
						}
						// Reserves the customize control's space before testing fit, so items
						// never sit under it.
						if (customizeControl != null)
						{
							if (this.BarItemsLayout == BarItemsLayout.Horizontal)
								r.Width -= customizeControl.Width;
							else
								r.Height -= customizeControl.Height;
						}
						bool collapsedSet = false;
						foreach(Control ctrl in this.Controls)
						{
							if (ctrl != customizeControl)
							{
								// A child is shown only if it lies fully inside r. For example,
								// with width 100 minus a 12-wide customize control, a child
								// spanning 80 to 120 is hidden and the bar becomes collapsed.
								Rectangle bounds = r;
								bounds.Intersect(ctrl.Bounds);
								bool visible = (bounds == ctrl.Bounds);
								ctrl.Visible = visible;							
								if (!visible)
									collapsedSet = true;
							}
						}
						if (customizeControl != null)
						{
							if (this.BarItemsLayout == BarItemsLayout.Horizontal)
								customizeControl.Left = Width - customizeControl.Width - Skin.NonItemsRightMargin(this);
							else
								customizeControl.Top = Height - customizeControl.Height - Skin.NonItemsBottomMargin(this);
						}
						// The customize control is repainted only when the collapsed state
						// actually flips.
						if (IsCollapsed != collapsedSet)
						{
							collapsed = collapsedSet;
							if (customizeControl != null)
								customizeControl.Invalidate();
						}
					}
					// Puts the trailing right-aligned run at the row ends; this returns at once
					// outside multiline mode.
					RightAlignControls();
				}
			}
			finally
			{
				inLayoutLoop = false;
				if (ItemsRelayouted != null)
					ItemsRelayouted(this, EventArgs.Empty);
			}
		}

		public event EventHandler ItemsRelayouted;
		/// <summary>
		/// Walks backward from the last control and hides the trailing right-aligned run. It stops
		/// at the drag handle or at the first control that is not right-aligned.
		/// </summary>
		void HideRightAlignedControls()
		{
			if (!Multiline)
				return;
			Control dragControl = Bar.DragControl;
			for(int i = this.Controls.Count-1; i >= 0; i--)
			{
				Control ctrl = this.Controls[i];
				if (ctrl == dragControl)
					return;
				// A child that is not a CoolBarsControlBase has no alignment, so it does not stop
				// the walk and is hidden with the run.
				CoolBarsControlBase cbc = ctrl as CoolBarsControlBase;
				if (cbc != null && cbc.ControlAlign != ControlAlign.Right)
					return;
				ctrl.Visible = false;
			}
		}
		/// <summary>
		/// Walks backward from the last child and stacks the trailing right-aligned run against the
		/// right edge, or the bottom in a vertical layout. Hidden children still got a row position
		/// in the wrapping pass, and their Top groups them into rows here.
		/// </summary>
		void RightAlignControls()
		{
			if (!Multiline)
				return;
			Rectangle r = ClientRectangle;
			r.Offset(new Point(this.Skin.NonItemsLeftMargin(this), this.Skin.NonItemsTopMargin(this)));
			r.Width -= this.Skin.NonItemsRightMargin(this) + this.Skin.NonItemsLeftMargin(this);
			r.Height -= this.Skin.NonItemsBottomMargin(this) + this.Skin.NonItemsTopMargin(this);
			Control dragControl = Bar.DragControl;
			if (this.BarItemsLayout == BarItemsLayout.Horizontal)
			{
				Point p = new Point(-1, -1);
				for(int i = this.Controls.Count-1; i >= 0; i--)
				{
					Control ctrl = this.Controls[i];
					if (ctrl == dragControl)
						return;
					CoolBarsControlBase cbc = ctrl as CoolBarsControlBase;
					if (cbc != null && cbc.ControlAlign != ControlAlign.Right)
						return;
					// A new row resets the stack to the right edge. For example, with r.Right 200,
					// the last child 20 wide goes to 180 and the one before it, 30 wide on the
					// same row, goes to 150.
					if (p.Y != ctrl.Top)
						p = new Point(r.Right, ctrl.Top);
					p.X -= ctrl.Width;
					ctrl.Location = p;
					ctrl.Visible = true;
				}
			} 
			else 
			{
				Point p = new Point(-1, -1);
				for(int i = this.Controls.Count-1; i >= 0; i--)
				{
					Control ctrl = this.Controls[i]; 
					if (ctrl == dragControl)
						return;
					CoolBarsControlBase cbc = ctrl as CoolBarsControlBase;
					if (cbc != null && cbc.ControlAlign != ControlAlign.Right)
						return;
					if (p.X != ctrl.Left)
						p = new Point(ctrl.Left, r.Bottom);
					p.Y -= ctrl.Height;
					ctrl.Location = p;
					ctrl.Visible = true;
				}
			}
		}

		/// <summary>
		/// Scans the children on each access and returns the first customize control, or null.
		/// </summary>
		private Control CustomizeControl
		{
			get
			{
				foreach(Control ctrl in this.Controls)
				{
					if (ctrl is BarCustomizeControl)
						return ctrl;
				}
				return null;
			}
		}
		/// <summary>
		/// Subscribes to the new bar's item changes and collection replacement, then rebuilds and
		/// lays out through the IBarItemContainer property, which returns this control.
		/// </summary>
		protected virtual void OnBarReassigned()
		{
			Bar.BarItems.Altered += OnBarItemsAteredHandler;
			Bar.ItemsCollectionChanged += OnItemsCollectionChangedHandler;
			DestroyBarItemControls();
			IBarItemContainer.LayoutItems();
		}
		protected virtual void DestroyBarItemControls()
		{
			DestroyBarItemControls(true);
		}
		/// <summary>
		/// With destroyAll false, the customize control and anything after it are kept.
		/// CreateBarItemControls keeps it last, so every item control goes. Disposing a child
		/// removes it from Controls, which moves the loop forward.
		/// </summary>
		protected virtual void DestroyBarItemControls(bool destroyAll)
		{
			// Clearing the flag makes the next LayoutItems recreate the children and record a new
			// maxSize.
			controlsCreated = false;
			maxSize = Size.Empty;
			foreach(Control ctrl in this.Controls)
			{
				if (destroyAll || ctrl != CustomizeControl)
				{
					SubBarControl sbc = ctrl as SubBarControl;
					if (sbc != null)
					{
						sbc.ShowChildPopup -= ShowChildPopupHandler;
						sbc.HideChildPopup -= HideChildPopupHandler;
					}
				}
			}
			while(Controls.Count > 0)
			{
				if (!destroyAll && Controls[0] == CustomizeControl)
					return;
				IInputHandler ih = Controls[0] as IInputHandler;
				// A child holding the input focus passes it to this control before it is disposed.
				if (ih != null && ih.InputFocused)
					FocusInput();
				if (Controls.Count > 0)
					Controls[0].Dispose();
			}
		}
		/// <summary>
		/// Adds the behavior's caption control, then the controls for each item in bar order, then
		/// the customize control last. Behavior must be an IBarBehavior, or the cast throws.
		/// </summary>
		protected virtual void CreateBarItemControls()
		{
			if (Bar == null || BarManager == null)
				return;
			// Separators are pruned only outside design and customize mode. While dropSeparator is
			// true, leading and repeated separators are discarded.
			bool dropSeparator	= !BarManager.InDesignMode && !BarManager.InCustomizeMode;	//fixes strange bug
																							//when one barItem invisible and other have separator
			bool pruneSeparators = dropSeparator;
			IBarBehavior behavior = (IBarBehavior)this.Behavior;
			Control captionControl = behavior.CreateCaptionControl(this);
			if (captionControl != null)
			{
				captionControl.Visible = true;
				this.Controls.Add(captionControl);
			}
			ControlAlign ca = ControlAlign.Left;
			foreach(IBarItem barItem in this.Bar.BarItems)
			{
				// From the first RightAlignSeparator on (directly or as a mutant's prototype),
				// that item and every later one are right-aligned.
				if (ca == ControlAlign.Left)
				{
					if (barItem is RightAlignSeparator)
						ca = ControlAlign.Right;
					else
					{
						MutantBarItem mutant = barItem as MutantBarItem;
						if (mutant != null && mutant.Prototype is RightAlignSeparator)
							ca = ControlAlign.Right;
					}
				}
				Control[] controls = behavior.CreateBarItemControl(this, barItem);
				if (controls != null)
				{
					foreach(Control control in controls)
					{
						if (control != null)
						{
							CoolBarsControlBase cbc = control as CoolBarsControlBase;
							if (cbc != null)
							{
								cbc.ControlAlign = ca;
								if (control is BarItemControl && ((BarItemControl)control).BarItem is Separator)
								{
									// A separator is dropped when nothing visible came before it,
									// or when it follows another separator. A kept separator sets
									// the flag back to the mode default; a real item clears it.
									if (dropSeparator)
									{
										control.Dispose();
										continue;
									}
									else
									{
										// For example, items [Sep, A, Sep, Sep, B, Sep] outside
										// design mode keep A, the first middle Sep and B. The
										// final Sep is removed by the trailing pass below.
										dropSeparator = pruneSeparators;
									}
								}
								else
								{
									dropSeparator = false;
								}
							}
							else
							{
								dropSeparator = false;
							}
							control.Visible = true;
							Controls.Add(control);
							{	// Issue bug fixed: Floting docked vertical CoolBar with 
								// Caption showed wrong
								// this allows BarItemControls to have their minimum sizes 
								//and so update to it
								BarItemControl bic = control as BarItemControl;
								if (bic != null)
								{
									// Each item control starts at its minimum size, so the sizing
									// pass measures real sizes.
									bic.Size = bic.MinimumSize;
								}
							}
							SubBarControl sbc = control as SubBarControl;
							if (sbc != null)
							{
								sbc.ShowChildPopup += ShowChildPopupHandler;
								sbc.HideChildPopup += HideChildPopupHandler;
							}
						}
					}
				}
			}
			// Removes trailing separators. A new customize control has not been added yet, and a
			// kept one sits at the front after a partial destroy, so neither blocks this.
			if (pruneSeparators)
			{
				while(Controls.Count > 0)
				{
					BarItemControl bic = Controls[Controls.Count-1] as BarItemControl;
					if (bic == null || !(bic.BarItem is Separator))
						break;
					bic.Dispose();
				}
			}
			Control customizeControl = CustomizeControl;
			if (customizeControl == null)
			{
				customizeControl = behavior.CreateCustomizeControl(this);
				if (customizeControl != null)
				{
					customizeControl.Visible = true;
					this.Controls.Add(customizeControl);
				}
			} 
			else 
			{
				// After a partial destroy the kept customize control is at index 0, and it is
				// moved to the end here.
				if (customizeControl.Parent == this)
					this.Controls.SetChildIndex(customizeControl, this.Controls.Count-1);
			}
			if (customizeControl != null)
			{
				// Fixes problem with when customize control is BarItemControl
				// and computing size to own content returns small values
				BarItemControl bic = customizeControl as BarItemControl;
				if (bic != null)
				{
					bic.Size = bic.MinimumSize;
				}
			}
			controlsCreated = true;
		}
		protected virtual void OnShowChildPopup(object sender, EventArgs e)
		{
			expandChilds = true;
		}
		protected virtual void OnHideChildPopup(object sender, EventArgs e)
		{
			expandChilds = false;
		}
		protected override void OnUIChainChanged(object sender, EventArgs e)
		{
			// Leaving the active UI chain collapses any expanded children.
			if (!IsInActiveUIChain)
				expandChilds = false;
		}
		protected override void OnPaint(PaintEventArgs e)
		{
			base.OnPaint(e);
			// The skin paints the non-item areas after the base paint.
			Skin.PaintNonBarItems(this, e);
		}
		/// <summary>
		/// Single-row: computed from the current height minus the margins. Multiline: the value
		/// from the last wrapping pass, or -1 before any.
		/// </summary>
		public int RowHeight
		{
			get
			{
				if (!Multiline)
					return Size.Height - this.Skin.NonItemsTopMargin(this) - this.Skin.NonItemsBottomMargin(this);
				return rowHeight;
			}
			set
			{
				rowHeight = value;
			}
		}
		public int RowWidth
		{
			get
			{
				if (!Multiline)
					return Size.Width - this.Skin.NonItemsLeftMargin(this) - this.Skin.NonItemsRightMargin(this);
				return rowWidth;
			}
			set
			{
				rowWidth = value;
			}
		}
		
		#region IInputHandler Members
		/// <summary>
		/// The bar replaced its item collection: the subscription moves from the old collection to
		/// the new one, and the bar rebuilds as if the collection had changed.
		/// </summary>
		protected virtual void OnItemsCollectionChanged(object sender, IBarItemCollection prev)
		{
			prev.Altered -= OnBarItemsAteredHandler;
			bar.BarItems.Altered += OnBarItemsAteredHandler;
			OnBarItemsAtered(bar.BarItems, CollectionAlteredAction.Changed, null);
		}
		private ItemsCollectionChangedHandler OnItemsCollectionChangedHandler;
		private CollectionAlteredEventHandler OnBarItemsAteredHandler;
		/// <summary>
		/// A partial rebuild keeps the customize control. The parent container then recomputes its
		/// layout order for this bar and lays out its bars.
		/// </summary>
		protected virtual void OnBarItemsAtered(object collection, CollectionAlteredAction action, object item)
		{
			if (Bar == null || Bar.BarManager == null)
				return;
			DestroyBarItemControls(false);
			LayoutItems();
			IBarContainer pc = Parent as IBarContainer;
			if (pc != null)
			{
				pc.UpdateLayoutDomination(Bar);
				pc.LayoutBars();
			}
		}
		#endregion
		#region IInputHandler Members

		public override void OnMouseDown(Point p)
		{
			// A press outside the client area gives up the manager's input focus, but only if this
			// control holds it.
			if (!ClientRectangle.Contains(p) && InputFocused)
				BarManager.InputFocus = null;
		}

		public override void OnMouseUp(Point p)
		{
			// A release outside the client area clears the manager's input focus whoever holds it.
			if (!ClientRectangle.Contains(p))
				BarManager.InputFocus = null;
		}
		/// <summary>
		/// In customize mode keys go straight to the base. Otherwise the first visible item control
		/// whose hotkey matches the key code handles it, and unmatched keys fall through to the
		/// base.
		/// </summary>
		public override void OnKeystroke(IntPtr vkCode)
		{
			if (this.InCustomizeMode)
			{
				base.OnKeystroke (vkCode);
				return;
			}
			foreach(Control barItem in this.Controls)
			{
				BarItemControl bic = barItem as BarItemControl;
				if (bic != null && bic.Visible && bic.BarItem.Hotkey == vkCode.ToInt32())
				{
					bic.OnHotkeyStroke();
					return;
				}
			}
			base.OnKeystroke (vkCode);
		}
		#endregion
	}
}
