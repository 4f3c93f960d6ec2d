/*
 * Models a bar that is itself a bar item: it holds a collection of items and tracks one
 * BarControl, hosted in either a floating or a docked container. Setting Visible creates or
 * disposes that control, and changes to Floating, Fixed, Moveable, Mondatory or the behavior
 * rebuild it so it lands in the right container. DockOn, DockAfter and DockBefore are mutually
 * exclusive docking targets. When none is set, their getters derive one from the main form's
 * containers and DockOrder, and UpdateDockOrder renumbers the neighbouring bars. Snapshots capture
 * the settings and item Guids and restore them in Reset, Values, References and Runtime steps.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Reflection;
using System.ComponentModel;
using System.Drawing;
using System.ComponentModel.Design;

using BradaFen.Collections;

namespace BradaFen.Windows.Forms {
    /// <summary>
    /// Represents a bar wich can contain bar-items.
    /// </summary>
    public class Bar : BarItem, IBar, IBarInternal {

        #region Overriden Current implementation ...................................................

		//--------------------------------------------------------------------------
		public override Control[] CreateControl(Control bar, IBarItem topInterface) {
			// When this bar sits as an item inside another bar, the host must be a BarControl, and
			// that host bar's skin builds the sub-bar control, so a nested bar is drawn with the
			// parent's skin rather than its own.
			return new Control[] { ((BarControl)bar).Bar.BarSkin.CreateSubBarControl(bar, (IBar)topInterface) };
		}
		
		//--------------------------------------------------------------------------
		public virtual IBarSkin BarSkin {
			// The skin is resolved through the current behavior on each read, so replacing
			// Behavior or Skin changes what BarSkin returns.
			get { return this.Behavior.ExtractBarSkin(this.Skin); }
		}

		//--------------------------------------------------------------------------
		protected override void OnPropertyChanged(PropertyInfo propertyInfo) {
			base.OnPropertyChanged(propertyInfo);
			// Fixed and Moveable decide which container DockOn and CreateBarControl choose, so a
			// visible bar is hidden and shown again to dispose and rebuild its control under the
			// new settings; a hidden bar picks the values up when it is next shown.
			if(Visible) {
				if(propertyInfo.Name == "Fixed" || propertyInfo.Name == "Moveable") {
					Visible = false;
					Visible = true;
					return;
				}
			}
		}

		//--------------------------------------------------------------------------
		protected override void OnBehaviorChanged() {
			base.OnBehaviorChanged();
			if(Visible) {
				// When the container holds other bar controls, it still has bars after this one is
				// removed, so the new control is put back into that same container; with a single
				// bar control, the plain hide/show lets CreateBarControl choose a container
				// afresh.
				if(((IBarInternal)this).BarContainer.BarControls.Count > 1) {
                    // Captured first because hiding nulls barControl, after which BarContainer
                    // returns null.
                    IBarContainer barContainer = ((IBarInternal)this).BarContainer;
                    this.Visible = false;
                    // Writes the field, not the property, so no Visible event fires and
                    // OnVisibleChanged does not build a control in a newly chosen container; the
                    // bar stays visible while the next lines place the control by hand.
                    this.visible = true;
					// CreateControlEx builds the control from the new behavior and stores it in
					// barControl.
					BarControl barControl = (BarControl)this.CreateControlEx();
					barContainer.Control.Controls.Add(barControl);
				} else {
					Visible = false;
					Visible = true;
				}
			}
		}

		//--------------------------------------------------------------------------
		public virtual void OnItemClick(IBarItem item) {
			if(itemClick != null)
				itemClick(this, item);
		}

		//--------------------------------------------------------------------------
		private ItemClickEventHandler itemClick;
		public event ItemClickEventHandler ItemClick {
			add { itemClick += value; }
			remove { itemClick -= value; }
		}

        //--------------------------------------------------------------------------
        public virtual DragDropEffects AllowedDDEffects {
            // Drag operations from a customizable bar move items; from any other bar they only
            // copy.
            get { return this.Customizable ? DragDropEffects.Move : DragDropEffects.Copy; }
        }

        //--------------------------------------------------------------------------
        public virtual bool IsDDSource {
            get { return this.Customizable; }
        }
        
		#endregion
        
        #region CoolBar Item Snapshot implementation................................................
        
        /// <summary>
        /// Captures the current settings and item references in a serializable Snapshot.
        /// </summary>
        protected override object MakeCoolBarsItemSnapshot() {
            return new Snapshot(this);
        }

        /// <summary>
        /// Called once per SnapshotRestoreStep; the base class restores its own part of each step
        /// first.
        /// </summary>
        protected override void RestoreFromCoolBarsItemSnapshot(object __snapshot, SnapshotRestoreStep step) {
            base.RestoreFromCoolBarsItemSnapshot(__snapshot, step);
            Snapshot snapshot = (Snapshot)__snapshot;
            // Reset uses no snapshot data: it empties the items and clears the docking state
            // through the fields directly, so no PropertyChanged events fire and no dock
            // renumbering happens.
            if(step == SnapshotRestoreStep.Reset) {
            	BarItems.Clear();
	            dockOrder = 0;
	            dockOn = null;
	            dockAfter = null;
	            dockBefore = null;
	            screenDockPoint = Point.Empty;
	            combined = false;
	            return;
            }
            // The steps after Reset read from a Bar snapshot; a null one leaves the bar unchanged.
            if(snapshot == null) return;
            // Values go through the setters, so events fire and the setters' cross rules apply;
            // for example, Floatable = false forces Dockable true and Floating false before
            // Floating is reassigned from the snapshot on the next line.
            if(step == SnapshotRestoreStep.Values) {
				Fixed = snapshot._fixed;
				Floatable = snapshot.floatable;
				Floating = snapshot.floating;
				Dockable = snapshot.dockable;
				DockStyle = snapshot.dockStyle;
				DockPoint = snapshot.dockPoint;
                LayoutDomination = snapshot.layoutDomination;
                FloatingBounds = snapshot.floatingBounds;
                Mondatory = snapshot.mondatory;
                Moveable = snapshot.moveable;
                DockOrder = snapshot.dockOrder;
                Combined = snapshot.combined;
            	return;
			} else if(step == SnapshotRestoreStep.References) {
				IBarItem barItem;
				foreach(Guid guid in snapshot.items) {
			        barItem = (IBarItem)BarManager.BarItems.Find(guid);
			        if(barItem == null) barItem = (IBarItem)BarManager.Bars.Find(guid);
					if(barItem != null) this.BarItems.Add(barItem);
				}
				return;
            } else if(step == SnapshotRestoreStep.Runtime) {
                this.Visible = snapshot.visible;
                return;
            }
        }

        /// <summary>
        /// Serializable copy of a bar's state. The values come from the IBar getters, so derived
        /// results are stored: a non-movable bar records Fixed as true and DockOrder as 0.
        /// </summary>
        [Serializable]
	    internal class Snapshot : BarItem.Snapshot {
	        
	        public bool mondatory;
	        public bool combined;
	        public bool moveable;
	        public bool visible;
	        public bool _fixed;
	        public bool floatable;
	        public bool floating;
	        public bool dockable;
	        public DockStyle dockStyle;
	        public Point dockPoint;
	        public int layoutDomination;
	        public Rectangle floatingBounds;
	        public int dockOrder;
	        public CoolBarsItemReferences items = new CoolBarsItemReferences();
			
			//--------------------------------------------------------------------------
			public Snapshot (IBar bar): base (bar) {
				// Stores the items as references, which RestoreFromCoolBarsItemSnapshot reads back
				// as Guids, not the items themselves.
				MakeCollectionReferencesSnapshot(items, bar.BarItems);
				visible = bar.Visible;
				_fixed = bar.Fixed;
				floatable = bar.Floatable;
				floating = bar.Floating;
				dockable = bar.Dockable;
				dockStyle = bar.DockStyle;
                dockPoint = bar.DockPoint;
                layoutDomination = bar.LayoutDomination;
                floatingBounds = bar.FloatingBounds;
                mondatory = bar.Mondatory;
                moveable = bar.Moveable;
                dockOrder = bar.DockOrder;
                combined = bar.Combined;
    		}
        }        
        
        #endregion
        
        #region Bar - specific implementation ......................................................
        
        /// <summary>
        /// The parameterless form passes no name and no owner, and names IBarManager.Bars as the
        /// owning collection property.
        /// </summary>
        public Bar() : base(null, null, typeof(IBarManager).GetProperty("Bars")) {
        	CommonConstructor();
        }
		
		//--------------------------------------------------------------------------
		public Bar(string name, IBarManager owner, PropertyInfo ownerCollection) : base(name, owner, ownerCollection) {
			CommonConstructor();
		}
		
		//--------------------------------------------------------------------------
        private bool _fixed = false;
        public bool Fixed {
			get {
				// A bar that cannot be moved always reports itself fixed, whatever _fixed holds;
				// the setter still stores and reports the flag.
				if(!Moveable) return true; return _fixed; }
            set {
                if(_fixed == value) return;
                _fixed = value;
                RaisePropertyChanged(typeof(IBar).GetProperty("Fixed"));
            }
        }

		//--------------------------------------------------------------------------
		private bool combined = false;
		public bool Combined {
			get { return combined; }
			set {
				if(combined == value) return;
				combined = value;
				RaisePropertyChanged(typeof(IBar).GetProperty("Combined"));
			}
		}
        
		//--------------------------------------------------------------------------
		private bool mondatory = false;
		public bool Mondatory {
			get { return mondatory; }
			set {
				if(mondatory == value) return;
				mondatory = value;
				RaisePropertyChanged(typeof(IBar).GetProperty("Mondatory"));
                // A visible bar is hidden and shown again, so its control is rebuilt with the new
                // value.
                if(Visible) {
                    Visible = false;
                    Visible = true;
                }
			}
		}

		//--------------------------------------------------------------------------
		private bool moveable = true;
		public bool Moveable {
			get { return moveable; }
			set {
				if(moveable == value) return;
				moveable = value;
				RaisePropertyChanged(typeof(IBar).GetProperty("Moveable"));
			}
		}

        //--------------------------------------------------------------------------
		private bool visible = false;
		public bool Visible {
			get { return visible; }
			set {
				if(visible == value) return;
				visible = value;
            	RaisePropertyChanged(typeof(IBar).GetProperty("Visible"));
            	// The event is raised before OnVisibleChanged creates or disposes the control.
            	OnVisibleChanged();
			}
		}

		//--------------------------------------------------------------------------
		private DockStyle dockStyle = DockStyle.Top;
		public DockStyle DockStyle {
			get { return dockStyle; }
			set {
				if(dockStyle == value) return;
				dockStyle = value;
            	RaisePropertyChanged(typeof(IBar).GetProperty("DockStyle"));
			}
		}

		//--------------------------------------------------------------------------
		private Point dockPoint = Point.Empty;
		public Point DockPoint {
			get {
				// A screen point stored through ScreenDockPoint is converted lazily. Only once the
				// bar sits in a DockedBarContainerControl is it mapped to that container's client
				// coordinates, cached in dockPoint without an event, and cleared. For example,
				// screen (500, 300) with the container's client origin at screen (400, 250) gives
				// (100, 50). A dockPoint that is already set takes precedence.
				if(dockPoint.IsEmpty && !screenDockPoint.IsEmpty && ((IBarInternal)this).BarContainer != null && ((IBarInternal)this).BarContainer.Control is DockedBarContainerControl) {
					dockPoint = ((IBarInternal)this).BarContainer.Control.PointToClient(screenDockPoint);
					screenDockPoint = Point.Empty;
				}
				return dockPoint; 
			}
			set {
				if(dockPoint == value) return;
				dockPoint = value;
            	RaisePropertyChanged(typeof(IBar).GetProperty("DockPoint"));
			}
		}

		//--------------------------------------------------------------------------
		private int layoutDomination = 0;
		public int LayoutDomination {
			get { return layoutDomination; }
			// Unlike the other settings, assigning this raises no PropertyChanged and does not
			// check for an unchanged value.
			set { layoutDomination = value; }
		}

		//--------------------------------------------------------------------------
		private Point screenDockPoint = Point.Empty;			
		public Point ScreenDockPoint {
			get { return screenDockPoint; }
			set {
				if(screenDockPoint == value) return;
				screenDockPoint = value;
				// Clears the client point so the next DockPoint read converts the new screen
				// point; this raises a DockPoint change if a client point was set.
				DockPoint = Point.Empty;
			}
		}

		//--------------------------------------------------------------------------
		private int dockOrder = 0;
		public int DockOrder {
			get {
				// Non-movable bars always report order 0, whatever value is stored.
				if(!Moveable) return 0;
				return dockOrder;
			}
			set {
				if(dockOrder == value) return;
				dockOrder = value;
				RaisePropertyChanged(typeof(IBar).GetProperty("DockOrder"));
			}
		}

		//--------------------------------------------------------------------------
		private Control dockOn = null;
		public Control DockOn {
			get {
				// Targets are ignored for fixed or non-movable bars, so such a bar never joins an
				// existing container here.
				if(Fixed || !Moveable) return null;
				// With no target set, scans the main form's controls in collection order. An empty
				// container with this dock style stops the search with null. A container whose
				// first bar has the same DockOrder is joined unless that bar is fixed or
				// non-movable, and containers with other orders are skipped.
				if(dockOn == null && dockAfter == null && dockBefore == null) {
					foreach(Control control in BarManager.MainForm.Controls) {
						IBarContainer container = control as IBarContainer;
						if(container != null) {
							if(container.Control.Dock == this.DockStyle) {
								if(container.BarControls.Count == 0) return null;
								if(((BarControl)container.BarControls[0]).Bar.DockOrder == this.DockOrder) {
									if(((BarControl)container.BarControls[0]).Bar.Fixed || !((BarControl)container.BarControls[0]).Bar.Moveable) return null;
									return container.Control;
								}
							}
						}
					}
				}
				return dockOn;
			}
			set { 
				// Assigning a control makes it the only target, clears the other two and
				// recomputes DockOrder; assigning null only clears this target.
				if((dockOn = value) != null) {
					dockAfter = null;
					dockBefore = null;
					UpdateDockOrder();
				}
			}
		}

		//--------------------------------------------------------------------------
		private Control dockAfter = null;
		public Control DockAfter {
			get {
				if(dockAfter == null && dockOn == null && dockBefore == null) {
					if(!Moveable) return null;
					// Remembers the last empty container with this dock style as a fallback. The
					// first non-empty one whose leading bar has a DockOrder less than or equal to
					// this bar's is returned at once: with leading orders 2 then 1 and this bar at
					// 1, the order-2 container is skipped and the order-1 container is returned.
					Control surrogate = null;
					foreach(Control control in BarManager.MainForm.Controls) {
						IBarContainer container = control as IBarContainer;
						if(container != null) {
							if(container.Control.Dock == this.DockStyle) {
								if(container.BarControls.Count == 0) surrogate = control; else if(((BarControl)container.BarControls[0]).Bar.DockOrder <= this.DockOrder) return container.Control;
							}
						}
					}
					return surrogate;
				}
				return dockAfter;
			}
			set {
				if((dockAfter = value) != null) {
					dockBefore = null;
					dockOn = null;
					UpdateDockOrder();
				}
			}
		}

		//--------------------------------------------------------------------------
		private Control dockBefore = null;
		public Control DockBefore {
			get {
				// With no target set, scans from the last control to the first. An empty container
				// with this dock style ends the search with null; otherwise the first container
				// whose leading bar has a higher DockOrder is returned, and a non-movable bar also
				// accepts one with an equal order.
				if(dockBefore == null && dockOn == null && dockAfter == null) {
					int index;
					for(index = BarManager.MainForm.Controls.Count - 1; index >= 0; index--) {
						IBarContainer container = BarManager.MainForm.Controls[index] as IBarContainer;
						if(container != null) {
							if(container.Control.Dock == this.DockStyle) {
								if(container.BarControls.Count == 0) return null;
								if(((BarControl)container.BarControls[0]).Bar.DockOrder > this.DockOrder) return container.Control;
								if(!Moveable && ((BarControl)container.BarControls[0]).Bar.DockOrder == DockOrder) return container.Control;
							}
						}
					} 
				}
				return dockBefore;
			}
			set {
				if((dockBefore = value) != null) {
					dockAfter = null;
					dockOn = null;
					UpdateDockOrder();
				}
			}
		}

		//--------------------------------------------------------------------------
		private void UpdateDockOrder() {
			// The casts require dockOn to be a DockedBarContainerControl holding at least one bar
			// control, whose DockOrder this bar adopts.
			if(dockOn != null) {
				dockOrder = ((BarControl)((DockedBarContainerControl)dockOn).BarControls[0]).Bar.DockOrder;
				return;
			}
			// Starts at 0, which stays the result if the target is not found among the matching
			// containers.
			dockOrder = 0;
			if(dockBefore != null) {
				int order = 0;
				// Renumbers the containers with this dock style, walking from the last form
				// control to the first, and reserves a slot for this bar just ahead of dockBefore.
				// With matching containers A, B, C in that walk and dockBefore B: A's bars get 0,
				// this bar 1, B's bars 2 and C's bars 3. The other bars go through the DockOrder
				// setter and raise events; this bar's field is written directly.
				for(int index = BarManager.MainForm.Controls.Count - 1; index >= 0; index--) {
					IBarContainer container = BarManager.MainForm.Controls[index] as IBarContainer;
					if(container != null && container.Control.Dock == this.DockStyle) {
						if(container.Control == dockBefore) {
							dockOrder = order;
							order++;
						}
						foreach(BarControl control in container.BarControls)
							control.Bar.DockOrder = order;
						order++;
					}
				}
				return;
			}
			if(dockAfter != null) {
				int order = 0;
				// Same walk, but the slot is reserved just after dockAfter: with A, B, C and
				// dockAfter B, A's bars get 0, B's bars 1, this bar 2 and C's bars 3.
				for(int index = BarManager.MainForm.Controls.Count - 1; index >= 0; index--) {
					IBarContainer container = BarManager.MainForm.Controls[index] as IBarContainer;
					if(container != null && container.Control.Dock == this.DockStyle) {
						foreach(BarControl control in container.BarControls)
							control.Bar.DockOrder = order;
						order++;
						if(container.Control == dockAfter) {
							dockOrder = order;
							order++;
						}
					}
				}
			}
		}
		
		//--------------------------------------------------------------------------
		private bool dockable = true;
		public bool Dockable {
			get { return dockable; }
			set {
                if(dockable == value) return;
                dockable = value;
                // A bar that cannot dock is forced to float, which in turn makes it floatable, so
                // Dockable and Floatable are not both false.
                if(!dockable) 
                    Floating = true;
                RaisePropertyChanged(typeof(IBar).GetProperty("Dockable"));
			}
		}

		//--------------------------------------------------------------------------
		private bool floatable = true;
		public bool Floatable {
			get { return floatable; }
			set {
                if(floatable == value) return;
                // A bar that cannot float is first made dockable and docked; the field itself is
                // written after these calls.
                if(!value) {
                    Dockable = true;
                    Floating = false;
                }
                floatable = value;
                RaisePropertyChanged(typeof(IBar).GetProperty("Floatable"));
			}
		}
		
		//--------------------------------------------------------------------------
        private bool floating = false;
        [DefaultValue(false)]
        public bool Floating {
            get { return floating; }
            set {
                if(floating == value) return;
                // Keeps the mode consistent: floating requires Floatable and docking requires
                // Dockable, and each of those setters enforces its counterpart.
                if(value)
                    Floatable = true;
                else
                    Dockable = true;
                floating = value;
                RaisePropertyChanged(typeof(IBar).GetProperty("Floating"));
                // Rebuilds an existing control in a floating or docked container; an invisible bar
                // has no control and is left alone.
                OnFloatingChanged();
            }
        }

        //--------------------------------------------------------------------------
        private Rectangle floatingBounds = Rectangle.Empty;
        [Browsable(false)]
        public Rectangle FloatingBounds {
            get { return floatingBounds; }
            set {
                if(floatingBounds == value) return;
                floatingBounds = value;
                RaisePropertyChanged(typeof(IBar).GetProperty("FloatingBounds"));
            }
        }
        
		//--------------------------------------------------------------------------
		public override bool Disabled {
			// Bars never report themselves disabled, whatever the base implementation computes.
			get { return false; }
		}

		//--------------------------------------------------------------------------
		IBarContainer IBarInternal.BarContainer {
			get {
				if(barControl == null) return null;
				// Null until a control exists; after that it is the control's parent, which must
				// implement IBarContainer.
				return (IBarContainer)barControl.Parent;
			}
		}

        //--------------------------------------------------------------------------
		private BarControl barControl = null;
		public virtual Control DragControl {
			get {
				if(barControl == null) {
					return null;
				} else {
					// A floating bar's drag handle is a sibling inside the floating container,
					// while a docked bar keeps it among its own children; the first BarDragControl
					// found is returned, or null if there is none.
					Control.ControlCollection controlCollection = this.Floating ? barControl.Parent.Controls : barControl.Controls;
					foreach(Control control in controlCollection) {
						if(control is BarDragControl) {
							return control;
						}
					}
					return null;
				}
			}
		}

		//--------------------------------------------------------------------------
		public virtual Control BarControl {
			get { return barControl; }
		}

		//--------------------------------------------------------------------------
		public virtual Control CreateControl() {
			return CreateControl(this);
		}
		
		//--------------------------------------------------------------------------
		public virtual Control CreateControl(IBar topInterface) {
			// The behavior of topInterface must be an IBarBehavior, otherwise the call fails on
			// the null result of the as-cast.
			return (topInterface.Behavior as IBarBehavior).CreateBarControl(this);
		}
		
		//--------------------------------------------------------------------------
		public virtual Control CreateControlEx() {
			return CreateControlEx(this);
		}
		
		//--------------------------------------------------------------------------
		public virtual Control CreateControlEx(IBar topInterface) {
			// Unlike CreateControl, this records the new control as the bar's own, so BarControl,
			// DragControl and BarContainer see it.
			return barControl = (BarControl)CreateControl(topInterface);
		}
		
        //--------------------------------------------------------------------------
        protected virtual void CreateBarControl() {
			if(barControl == null) {
				// Picks the host: a new floating container from the skin when floating, otherwise
				// the docked container DockOn returns, otherwise a new DockedBarContainerControl.
				// Nothing happens if a control already exists.
				IBarContainer container = Floating ? (IBarContainer)Skin.FloatingBarContainer.CreateContainerControl() : DockOn != null ? (IBarContainer)DockOn : new DockedBarContainerControl();			
				container.BarManager = BarManager;
				// Setting Parent adds the new control to the container's Controls.
				CreateControlEx().Parent = container.Control;
			}
		}
		
        //--------------------------------------------------------------------------
        protected virtual void DestroyBarControl() {
			if(barControl != null) {
				// Disposing the control also removes it from its parent container.
				barControl.Dispose();
				barControl = null;
			}
		}

        //--------------------------------------------------------------------------
        private EventHandler visibleChanged;
        public event EventHandler VisibleChanged {
            add { visibleChanged += value; }
            remove { visibleChanged -= value; }
        }

        //--------------------------------------------------------------------------
        protected virtual void OnVisibleChanged() {
			// Runs after the new value is stored, so CreateBarControl sees Visible as true.
			if(Visible) {
				CreateBarControl();
			} else {
				DestroyBarControl();				
			}
			if(visibleChanged != null) visibleChanged(this, EventArgs.Empty);
		}
		
        //--------------------------------------------------------------------------
        protected virtual void OnFloatingChanged() {
			if(barControl != null) {
                DestroyBarControl();
                CreateBarControl();
			}
		}
		
        //--------------------------------------------------------------------------
        protected override void Dispose(bool disposing) {
            base.Dispose(disposing);
            if(disposing) {
                // Assigning null installs a fresh empty collection and moves the Altered
                // subscription to it, away from the old collection.
                BarItems = null;
                // Clearing the default item removes its PropertyChanged handler.
                DefaultItem = null;
                DestroyBarControl();
            }
        }

        //--------------------------------------------------------------------------
		private IBarItemCollection barItemCollection = null;
		public IBarItemCollection BarItems {
			get {
				return barItemCollection;
			}
			set {
				if(barItemCollection == value) return;
				IBarItemCollection prev = barItemCollection;
				// Null is replaced by a new empty collection, so BarItems stays non-null once the
				// constructor has assigned it.
				barItemCollection = value == null ? new InternalBarItemCollection() : value;
				OnItemsCollectionChanged(prev);
			}
		}
		
        //--------------------------------------------------------------------------
        private CollectionAlteredEventHandler ItemsCollectionAlteredHandler = null;
        private ItemsCollectionChangedHandler itemsCollectionChanged;
		public event ItemsCollectionChangedHandler ItemsCollectionChanged {
            add { itemsCollectionChanged += value; }
            remove { itemsCollectionChanged -= value; }
        }
		
        //--------------------------------------------------------------------------
        protected virtual void OnItemsCollectionAltered(object collection, CollectionAlteredAction action, object item) {
            // Only in design mode, tells the designer's IComponentChangeService that the component
            // bound to this bar has changed, so item additions and removals are recorded.
            if(BarManager != null && BarManager.InDesignMode) {
                IComponent component = (IComponent)CoolBarsCore.GetItemCodeBinding(this);
                if(component != null) {
            		IComponentChangeService componentChangeService = (IComponentChangeService)component.Site.GetService(typeof(IComponentChangeService));
					if(componentChangeService != null) {
						componentChangeService.OnComponentChanged(component, null, null, null);
					}
				}
			}
		}
		
        //--------------------------------------------------------------------------
        protected virtual void OnItemsCollectionChanged(IBarItemCollection prev) {
		    // Moves the Altered subscription from the previous collection to the new one; both
		    // casts require the collections to implement IActiveCollection.
		    if(prev != null)
				((IActiveCollection)prev).Altered -= ItemsCollectionAlteredHandler;
        	if(BarItems != null)
        		((IActiveCollection)BarItems).Altered += ItemsCollectionAlteredHandler;
			if(itemsCollectionChanged != null) itemsCollectionChanged(this, prev);
		}
		
        //--------------------------------------------------------------------------
		private IBarItem defaultItem = null;
		public virtual IBarItem DefaultItem {
			get {
				// Lazily picks the first item that is not a bar, and this pick raises no
				// PropertyChanged. If there is no such item the field stays null and the search
				// repeats on each read.
				if(defaultItem == null) {
					foreach(IBarItem item in this.BarItems) {
						if((item is IBar) == false) {
							SetDefaultItem(item);
							break;
						}
					}
				}
				return defaultItem;
			}
			set {
				if(SetDefaultItem(value))
					RaisePropertyChanged(typeof(IBar).GetProperty("DefaultItem"));
			}
		}
		
		//--------------------------------------------------------------------------
		private bool SetDefaultItem(IBarItem item) {
			if(defaultItem == item) return false;
			if(defaultItem != null) defaultItem.PropertyChanged -= DefaultItemPropertyChangedEventHandler;
			// A bar cannot be the default item and is stored as null; the call still counts as a
			// change.
			defaultItem = item is IBar ? null : item;
			if(defaultItem != null) defaultItem.PropertyChanged += DefaultItemPropertyChangedEventHandler;
			return true;
		}
		
        //--------------------------------------------------------------------------
        private void OnDefaultItemPropertychanged(object sender, PropertyInfo prop) {
            // Only Disabled changes of the default item are raised again on this bar.
            if(prop.Name == "Disabled")
                RaisePropertyChanged(prop);
        }
        
		//--------------------------------------------------------------------------
		PropertyChangedEventHandler DefaultItemPropertyChangedEventHandler;
        
		//--------------------------------------------------------------------------
		protected virtual void CommonConstructor() {
			// The Altered handler must exist before BarItems is assigned, because the setter
			// subscribes it to the new collection; a null handler would leave the first collection
			// unobserved.
			ItemsCollectionAlteredHandler = new CollectionAlteredEventHandler(OnItemsCollectionAltered);
            BarItems = CreateBarItemcollection();
            DefaultItemPropertyChangedEventHandler = new PropertyChangedEventHandler(OnDefaultItemPropertychanged);
		}
		
		//--------------------------------------------------------------------------
		protected virtual IBarItemCollection CreateBarItemcollection() {
			return new InternalBarItemCollection();
		}
		
        //--------------------------------------------------------------------------
		BarControl IBarInternal.Popup(BarItemControl parent) {
			// Each popup shows this bar's items through a new PopupBar wrapper.
			return ((IBarInternal)new PopupBar(this)).Popup(parent);
		}

        //--------------------------------------------------------------------------
		public virtual Control Popup(Point point) {
			return new PopupBar(this).Popup(point);
		}

        //--------------------------------------------------------------------------
        private class InternalBarItemCollection : ActiveCollection, IBarItemCollection {
   
            public InternalBarItemCollection() : base() { }
			
			public override Type ItemType {get {return typeof(IBarItem);}}
			
            public new IBarItem this[int index] { get { return (IBarItem)List[index]; } }

            /// <summary>
            /// Returns the first item with the given name, or null; null entries are skipped.
            /// </summary>
            public IBarItem this[string name] {
                get {
                    foreach(IBarItem barItem in List) {
                        if(barItem != null && barItem.Name == name) {
                            return barItem;
                        }
                    }
                    return null;
                }
            }

            public int Add(IBarItem value) {
                return List.Add(value);
            }

            public  void Remove(IBarItem value) {
                List.Remove(value);
            }
            
            /// <summary>
            /// Linear scan; items that are not ICoolBarsItem are ignored.
            /// </summary>
            public object Find(Guid guid) {
                ICoolBarsItem item;
                foreach(object i in List) {
                    item = i as ICoolBarsItem;
                    if(item != null && item.Guid == guid) {
                        return item;
                    }
                }
                return null;
            }

            public object Find(string name) {
                ICoolBarsItem item;
                foreach(object i in List) {
                    item = i as ICoolBarsItem;
                    if(item != null && item.Name == name) {
                        return item;
                    }
                }
                return null;
            }

            public object Find(object pattern) {
                // A Guid pattern is matched by Guid; any other pattern is cast to string, so a
                // non-null value that is not a string throws InvalidCastException.
                if(pattern is Guid)
                    return Find((Guid)pattern); 
                return Find((string)pattern); 
            }

		}

		#endregion		
	}
}
