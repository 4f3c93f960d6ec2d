namespace BradaFen.Windows.Forms
{
	using System;
	using System.ComponentModel;
	using System.Drawing;
	using System.Drawing.Design;
	using System.Windows.Forms;

	/// <summary>
	/// Represents a decorator for a bar.
	/// </summary>
	[DesignTimeVisible(false)]
	public class MutantBar : MutantBarItem, IBar, IBarInternal
	{
		#region Overrides
		/// <summary>
		/// Creates a UI control for the bar item.
		/// </summary>
		/// <param name="bar">The parent bar.</param>
		/// <param name="topInterface">The top interface of the created UI controls.</param>
		/// <returns>Created controls.</returns>
		public override System.Windows.Forms.Control[] CreateControl (Control bar, IBarItem topInterface)
		{
			return Prototype.CreateControl (bar, topInterface);
		}
		#endregion
		#region BarSkin
		/// <summary>
		/// Gets the bar skin extracted from the <see cref="Skin"/> property.
		/// </summary>
		public IBarSkin BarSkin
		{
			// The bar skin is derived through the effective behavior, so a locally set Behavior
			// changes which skin part is extracted.
			get { return Behavior.ExtractBarSkin (Skin); }
		}

		#endregion BarSkin

		#region Public Methods

		/// <summary>
		/// Raises the item click event.
		/// </summary>
		/// <param name="item">The item that has been clicked.</param>
		public virtual void OnItemClick (IBarItem item)
		{
			if (ItemClick != null)
				ItemClick (this, item);
		}
		#endregion Public Methods

		#region Public Events
		#region ItemClick

		/// <summary>
		/// Fires when a bar item that belongs to the bar has been clicked.
		/// </summary>
		public event ItemClickEventHandler ItemClick;
		#endregion ItemClick
		#endregion

		#region Construction & Destruction
		#region Ctor
		/// <summary>
		/// Constructs a new instance of <see cref="MutantBar"/> class.
		/// </summary>
		public MutantBar (IBar bar) : base (bar)
		{
		}
		#endregion
		#endregion

		#region Private Fields
		private ItemsCollectionChangedHandler OnItemsCollectionChangedHandler = null;
		private System.EventHandler VisibleChangedHandler = null;
		#endregion Private Fields

		#region IBar Members
		#region IsDDSource
		/// <summary>
		/// Gets whether the bar is a source for drag and drop actions.
		/// </summary>        
		public virtual bool IsDDSource
		{
			get { return Prototype.IsDDSource; }
		}
		#endregion
		#region AllowedDDEffects
		/// <summary>
		/// Gets an enumeration value describing which effects are allowed 
		/// for drag and drop operations.
		/// </summary>      
		public virtual DragDropEffects AllowedDDEffects
		{
			get { return Prototype.AllowedDDEffects; }
		}
		#endregion
		#endregion IBar Members

		#region Protected Properties
		#region Prototype
		/// <summary>
		/// Gets the prototype bar.
		/// </summary>
		protected new IBar Prototype
		{
			// Hides the base Prototype with the IBar-typed view; the cast holds because the
			// constructor only accepts an IBar.
			get { return (IBar)base.Prototype; }
		}
		#endregion
		#endregion Protected Properties

		#region Protected Methods

		#region ConnectEvents

		/// <summary>
		/// Connects required events.
		/// </summary>
		protected override void ConnectEvents ()
		{
			// Base handlers are connected first; the bar-only VisibleChanged and
			// ItemsCollectionChanged handlers are cached the same way so they can be removed by
			// instance.
			base.ConnectEvents ();
			Prototype.VisibleChanged += (this.VisibleChangedHandler ?? (this.VisibleChangedHandler = new System.EventHandler (this.OnPrototypeVisibleChanged)));
			Prototype.ItemsCollectionChanged += (this.OnItemsCollectionChangedHandler ?? (this.OnItemsCollectionChangedHandler =
				new ItemsCollectionChangedHandler (this.OnPrototypeItemsCollectionChanged)));
		}

		/// <summary>
		/// Disconnects events connected with <see cref="ConnectEvents"/> method.
		/// </summary>
		protected override void DisconnectEvents ()
		{
			// Removes the bar-only handlers plus the skin and behavior handlers connected by the
			// base class.
			Prototype.VisibleChanged -= VisibleChangedHandler;
			Prototype.SkinChanged -= SkinChangedHandler;
			Prototype.BehaviorChanged -= BehaviorChangedHandler;
			Prototype.ItemsCollectionChanged -= OnItemsCollectionChangedHandler;
		}
		#endregion ConnectEvents

		#endregion
		#region IBar Members
		#region Combined
		/// <summary>
		/// Gets or sets whether the bar's state can be combined.
		/// </summary>
		public virtual bool Combined
		{
			get { return Prototype.Combined; }
			set { Prototype.Combined = value; }
		}
		#endregion

		#region Mondatory
		/// <summary>
		/// Gets or sets whether the bar must be shown on the main frame window
		/// or not.
		/// </summary>
		public virtual bool Mondatory
		{
			get { return Prototype.Mondatory; }
			set { Prototype.Mondatory = value; }
		}
		#endregion

		#region Moveable
		/// <summary>
		/// Gets or sets whether the bar is able to be moved or not.
		/// </summary>
		public virtual bool Moveable
		{
			get { return Prototype.Moveable; }
			set { Prototype.Moveable = value; }
		}
		#endregion

		#region DefaultItem
		/// <summary>
		/// Gets or sets the default command item that the bar should use when the 
		/// user double clicks on the bar.
		/// </summary>
		public virtual IBarItem DefaultItem
		{
			get { return Prototype.DefaultItem; }
			set { Prototype.DefaultItem = value; }
		}
		#endregion

		/// <summary>
		/// Explicit implementation keeps the container reachable only through the internal
		/// interface, passed straight to the prototype.
		/// </summary>
		IBarContainer IBarInternal.BarContainer
		{
			get { return ((IBarInternal)Prototype).BarContainer; }
		}

		#region DragControl
		/// <summary>
		/// Gets the user-interface control to be used for drag and drop.
		/// </summary>
		public virtual Control DragControl
		{
			get { return Prototype.DragControl; }
		}
		#endregion
		/// <summary>
		/// Gets the user-interface control associated with this bar.
		/// </summary>
		public virtual Control BarControl
		{
			get { return Prototype.BarControl; }
		}

		#region Popup
		/// <summary>
		/// The internal popup is forwarded through the prototype's own internal interface, not
		/// through the wrapper.
		/// </summary>
		BarControl IBarInternal.Popup (BarItemControl parent)
		{
			return ((IBarInternal)Prototype).Popup (parent);
		}
		/// <summary>
		/// Displays a popup bar on the specified location.
		/// </summary>
		/// <param name="point">The location.</param>
		/// <returns>A bar popup UI control.</returns>
		public virtual Control Popup (Point point)
		{
			return Prototype.Popup (point);
		}
		#endregion
		#region BarItems
		/// <summary>
		/// Gets <see cref="IBarItemCollection"/> collection.
		/// </summary>
		public IBarItemCollection BarItems
		{
			get { return Prototype.BarItems; }
		}
		#endregion

		#region Visible

		/// <summary>
		/// Gets or sets whether the bar is visible or not.
		/// </summary>
		public bool Visible
		{
			get { return Prototype.Visible; }
			set { Prototype.Visible = value; }
		}
		#endregion

		#region Fixed
		/// <summary>
		/// Gets or sets whether the bar is showing horizontal grip or not.
		/// </summary>
		public bool Fixed
		{
			get { return Prototype.Fixed; }
			set { Prototype.Fixed = value; }
		}
		#endregion

		#region Floatable
		/// <summary>
		/// Gets or sets whether the bar is floative bar or not.
		/// </summary>
		public bool Floatable
		{
			get { return Prototype.Floatable; }
			set { Prototype.Floatable = value; }
		}
		#endregion

		#region Floating
		/// <summary>
		/// Gets or sets whether the bar is floating or not.
		/// </summary>
		public bool Floating
		{
			get { return Prototype.Floating; }
			set { Prototype.Floating = value; }
		}
		#endregion
		#region Dockable
		/// <summary>
		/// Gets or sets whether the bar is dockable or not.
		/// </summary>
		public bool Dockable
		{
			get { return Prototype.Dockable; }
			set { Prototype.Dockable = value; }
		}
		#endregion
		#region DockStyle
		/// <summary>
		/// Gets or sets a value indicating where is the appropriate spot 
		/// for the bar to be drawn.
		/// </summary>
		public DockStyle DockStyle
		{
			get { return Prototype.DockStyle; }
			set { Prototype.DockStyle = value; }
		}
		#endregion
		#region DockPoint
		/// <summary>
		/// Gets or sets the coordinates this bar is going to be put on while
		/// the customization procedure is in action.
		/// </summary>
		public Point DockPoint
		{
			get { return Prototype.DockPoint; }
			set { Prototype.DockPoint = value; }
		}
		#endregion
		#region LayoutDomination
		/// <summary>
		/// Gets or sets the line number this bar should be rendered on.
		/// Lower value causes that the bar is placed more top than
		/// lower value bars. Bars with higher value than any bars
		/// that are already visible are rendered below them. Bars with lower
		/// numbers compress higher numbered bars that are resting on 
		/// the same dock line.
		/// </summary>
		public int LayoutDomination
		{
			get { return Prototype.LayoutDomination; }
			set { Prototype.LayoutDomination = value; }
		}
		#endregion
		#region ScreenDockPoint
		/// <summary>
		/// Gets or sets the coordinates the bar will be dropped on
		/// when dragged by mouse.
		/// </summary>
		public Point ScreenDockPoint
		{
			get { return Prototype.ScreenDockPoint; }
			set { Prototype.ScreenDockPoint = value; }
		}
		#endregion		

		#region DockOrder
		/// <summary>
		/// Gets or sets the order number according to which the bar is to be dropped.
		/// Bars with lower numbers are anchored closer than bars with higher
		/// numbers.
		/// </summary>
		public int DockOrder
		{
			get { return Prototype.DockOrder; }
			set { Prototype.DockOrder = value; }
		}

		/// <summary>
		/// Gets or sets the UI bar upon which this bar is docked.
		/// </summary>
		public System.Windows.Forms.Control DockOn
		{
			get { return Prototype.DockOn; }
			set { Prototype.DockOn = value; }
		}

		/// <summary>
		/// Gets or sets the UI bar after which this bar is docked.
		/// </summary>
		public System.Windows.Forms.Control DockAfter
		{
			get { return Prototype.DockAfter; }
			set { Prototype.DockAfter = value; }
		}

		/// <summary>
		/// Gets or sets the UI bar before which this bar is docked.
		/// </summary>
		public System.Windows.Forms.Control DockBefore
		{
			get { return Prototype.DockBefore; }
			set { Prototype.DockBefore = value; }
		}

		#endregion
		#region FloatingBounds
		/// <summary>
		/// Gets or sets the floating bounds of the UI bar.
		/// </summary>
		public Rectangle FloatingBounds
		{
			get { return Prototype.FloatingBounds; }
			set { Prototype.FloatingBounds = value; }
		}
		#endregion
		#endregion IBar Members
		#region Public Events
		#region ItemsCollectionChanged
		/// <summary>
		/// Fires when a <see cref="IBarItemCollection"/> collection has been changed.
		/// </summary>
		public event ItemsCollectionChangedHandler ItemsCollectionChanged;
		#region OnPrototypeItemsCollectionChanged
		/// <summary>
		/// Handler for prototype item's ItemsCollectionChanged event.
		/// </summary>
		/// <param name="sender">The sender object.</param>
		/// <param name="prev">The previous collection.</param>
		protected virtual void OnPrototypeItemsCollectionChanged (object sender, IBarItemCollection prev)
		{
			// The previous collection is passed on unchanged; only the sender is replaced by the
			// wrapper.
			if (ItemsCollectionChanged != null)
				ItemsCollectionChanged (this, prev);
		}
		#endregion

		#endregion
		#region VisibleChanged
		/// <summary>
		/// Fires when the Visible property has been changed.
		/// </summary>
		public event System.EventHandler VisibleChanged;

		#region OnPrototypeVisibleChanged
		/// <summary>
		/// Handles OnVisibleChanged property.
		/// </summary>
		/// <param name="sender">Refers to the prototype bar.</param>
		/// <param name="e">The event arguments.</param>
		protected virtual void OnPrototypeVisibleChanged (object sender, System.EventArgs e)
		{
			if (VisibleChanged != null) VisibleChanged (this, e);
		}
		#endregion
		#endregion
		#endregion

		#region IBar Members
		#region CreateControl
		/// <summary>
		/// Creates the UI control.
		/// </summary>
		/// <returns>A new instance of <see cref="System.Windows.Forms.Control"/>.</returns>
		protected virtual Control CreateControl ()
		{
			// Creates the bar control through the effective behavior, which must implement
			// IBarBehavior for the call to succeed.
			return (BarControl)(Behavior as IBarBehavior).CreateBarControl (this);
		}
		#endregion
		#endregion IBar Members
	}
}
