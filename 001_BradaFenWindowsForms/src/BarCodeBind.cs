using System;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;

namespace BradaFen.Windows.Forms
{
	/// <summary>
	/// IBar codebind class
	/// </summary>
	public class BarCodeBind: BarItemCodeBind, IBar
	{
		#region Constructors & Destructors

		/// <summary>
		/// Create an instance of the class
		/// </summary>
		public BarCodeBind()		
		{
			CommonConstructor();
		}

		/// <summary>
		/// Create an instance of the class. Add it to container
		/// </summary>
		public BarCodeBind(IContainer container): base(container)
		{			
			CommonConstructor();
		}

		/// <summary>
		/// Create an instance of the class and bind it to the item with specified guid
		/// </summary>
		public BarCodeBind(Guid guid)
		{
			// CommonConstructor must run before Bind, because binding calls AttachBindingEvents
			// and needs the delegate fields already created. The base class CommonConstructor has
			// already run through the implicit base constructor.
			CommonConstructor();
			Bind(guid);
		}

		/// <summary>
		/// Internal constructor
		/// </summary>
		private void CommonConstructor()
		{			
			// These are separate from the base class delegates, since each class's
			// CommonConstructor is private and creates its own fields.
			itemClick = new ItemClickEventHandler(OnBindingItemClick);
			visibleChanged = new EventHandler(OnBindingVisibleChanged);
			itemsCollectionChanged = new ItemsCollectionChangedHandler(OnBindingItemsCollectionChanged);
		}

		#endregion

		private ItemClickEventHandler itemClick;
		private EventHandler visibleChanged;
		private ItemsCollectionChangedHandler itemsCollectionChanged;

		#region Properties

		/// <summary>
		/// Gets toolbar skin instance
		/// </summary>
		[Browsable(false)]
		public IBarSkin BarSkin
		{
			get {return BindedItem.BarSkin;}
		}

		#endregion

		#region Helping functions

		/// <summary>
		/// Called then binded item is attached to specified binding owner
		/// </summary>
		/// <param name="item">Item to attach</param>
		protected override void AttachBindingEvents(ICoolBarsItem item)
		{
			// Base attaches the skin and behavior events first. The bar-specific events are added
			// only for a non-null item, and the cast throws if the item is not an IBar.
			base.AttachBindingEvents (item);

			if(item == null)
				return;

			IBar ibar = (IBar)item;
			ibar.ItemClick += itemClick;
			ibar.VisibleChanged += visibleChanged;
			ibar.ItemsCollectionChanged += itemsCollectionChanged;
		}

		/// <summary>
		/// Called then binded item is detached from specified binding owner
		/// </summary>
		/// <param name="item">Item to detach</param>
		protected override void DetachBindingEvents(ICoolBarsItem item)
		{
			// Base detaches first, which also drops the click forwarding. The bar events are then
			// removed with the same delegate instances used when attaching.
			base.DetachBindingEvents (item);

			if(item == null)
				return;

			IBar ibar = (IBar)item;
			ibar.ItemClick -= itemClick;
			ibar.VisibleChanged -= visibleChanged;
			ibar.ItemsCollectionChanged -= itemsCollectionChanged;	
		}
		#endregion

		#region IBar wrappered properties

		/// <summary>
		/// Binded item
		/// </summary>
		[Browsable(false)]
		public new IBar BindedItem
		{
			// Typed view of the bound item. The cast throws if the bound item is not an IBar.
			get{return (IBar)base.BindedItem;}		
		}

		/// <summary>
		/// Gets allowed drop-down effects of the bar
		/// </summary>
		[Browsable(false)]
		public DragDropEffects AllowedDDEffects
		{
			get{return BindedItem.AllowedDDEffects;}
		}

		/// <summary>
		/// Returns true if bar is drag-drop source
		/// </summary>
		[Browsable(false)]
		public bool IsDDSource
		{
			get{return BindedItem.IsDDSource;}
		}

		/// <summary>
		/// Returns collection of all items in bar
		/// </summary>
		[Browsable(false)]		
		public IBarItemCollection BarItems
		{
			get{return BindedItem.BarItems;}
		}

		/// <summary>
		/// Gets or sets value, indicates if the toolbar is mondatory
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		[DefaultValue(false)]
		public bool Mondatory
		{
			get{return BindedItem.Mondatory;}
			set{BindedItem.Mondatory = value;}
		}
		
		/// <summary>
		/// Gets or sets value, indicates if the toolbar is movable at runtime
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		[DefaultValue(true)]
		public bool Moveable
		{
			get{return BindedItem.Moveable;}
			set{BindedItem.Moveable = value;}
		}

		/// <summary>
		/// Gets or sets value indicates if the bar is visible
		/// </summary>	
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		public bool Visible
		{
			get{return BindedItem.Visible;}
			set{BindedItem.Visible = value;}
		}

		/// <summary>
		/// Gets or sets if bar is fixed
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		public bool Fixed
		{
			get{return BindedItem.Fixed;}
			set{BindedItem.Fixed = value;}
		}

		/// <summary>
		/// Gets or sets value, indicates if toolbar is combined in other control
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		public bool Combined
		{
			get{return BindedItem.Combined;}
			set{BindedItem.Combined = value;}
		}

		/// <summary>
		/// Gets or sets value, incidates if toolbar can be container in floating form
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		public bool Floatable
		{
			get{return BindedItem.Floatable;}
			set{BindedItem.Floatable = value;}
		}

		/// <summary>
		/// Gets or sets value indicates if the toolbar is floating
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		[Browsable(false)]
		public bool Floating
		{
			get{return BindedItem.Floating;}
			set{BindedItem.Floating = value;}
		}

		/// <summary>
		/// Gets or sets value incidates if toolbar is dockable
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		public bool Dockable
		{
			get{return BindedItem.Dockable;}
			set{BindedItem.Dockable = value;}
		}

		/// <summary>
		/// Gets or sets bar DockStyle
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		public DockStyle DockStyle
		{
			get{return BindedItem.DockStyle;}
			set{BindedItem.DockStyle = value;}
		}

		/// <summary>
		/// Gets or sets exact docking point of the bar
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		public Point DockPoint
		{
			get{return BindedItem.DockPoint;}
			set{BindedItem.DockPoint = value;}
		}

		/// <summary>
		/// Gets or sets exact floating point of the bar
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		[Browsable(false)]
		public Point ScreenDockPoint
		{
			get{return BindedItem.ScreenDockPoint;}
			set{BindedItem.ScreenDockPoint = value;}
		}

		/// <summary>
		/// Gets or sets bar dock order (if it has DockException value)
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		public int DockOrder
		{
			get{return BindedItem.DockOrder;}
			set{BindedItem.DockOrder = value;}
		}

		/// <summary>
		/// Gets or sets control bar docked on. Use to determine bar row
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		public Control DockOn
		{
			get{return BindedItem.DockOn;}
			set{BindedItem.DockOn = value;}
		}

		/// <summary>
		/// Gets or sets a control before which bar should be docked. Use in conjuction 
		/// with the DockInFrontOf DockStyle
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		public Control DockAfter
		{
			get{return BindedItem.DockAfter;}
			set{BindedItem.DockAfter = value;}
		}

		/// <summary>
		/// Gets or sets a control after which bar should be docked. Use in conjuction 
		/// with the DockInFrontOf DockStyle
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		public Control DockBefore
		{
			get{return BindedItem.DockBefore;}
			set{BindedItem.DockBefore = value;}
		}

		/// <summary>
		/// Gets or sets bar layout domination
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		public int LayoutDomination
		{
			get{return BindedItem.LayoutDomination;}
			set{BindedItem.LayoutDomination = value;}
		}

		/// <summary>
		/// Gets or sets floating bounds of the bar
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		public Rectangle FloatingBounds
		{
			get{return BindedItem.FloatingBounds;}
			set{BindedItem.FloatingBounds = value;}
		}	

		/// <summary>
		/// Gets or sets default item
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		public IBarItem DefaultItem
		{
			get{return BindedItem.DefaultItem;}
			set{BindedItem.DefaultItem = value;}
		}			
		
		/// <summary>
		/// Shows bar as a popup window or displayes it as floating, keeping 
		/// unchanged current Dockable and Floatable properties
		/// </summary>
		public Control Popup(Point point)
		{
			// Returns whatever control the bound bar creates for the popup or floating display.
			return BindedItem.Popup(point);
		}

		/// <summary>
		/// Returns instance of bar container, if bar is visible, and null - if bar
		/// is not visible
		/// </summary>
		[Browsable(false)]
		public Control BarControl
		{
			get{return BindedItem.BarControl;}
		}

		/// <summary>
		/// Returns instance of dragging control, if bar is docked, else returns null
		/// </summary>
		[Browsable(false)]
		public Control DragControl
		{
			get{return BindedItem.DragControl;}
		}

		/// <summary>
		/// Invokes binded item invoke
		/// </summary>
		public void OnItemClick(IBarItem item)
		{
			BindedItem.OnItemClick (item);
		}
		#endregion
			
		#region IBar bound properties & events

		/// <summary>
		/// Invokes program code in response to item clicking
		/// </summary>
		public new event ItemClickEventHandler ItemClick;

		/// <summary>
		/// Invokes program code in response to bar visibility changing
		/// </summary>
		public new event EventHandler VisibleChanged;

		/// <summary>
		/// Invokes program code in response to ItemsCollection items changing
		/// </summary>
		public new event ItemsCollectionChangedHandler ItemsCollectionChanged;
		#endregion

		#region Binding events handlers

		/// <summary>
		/// Handles the BindingItemClick event of the binded bar object
		/// </summary>
		private void OnBindingItemClick(object sender, IBarItem item)
		{
			// The item argument is the clicked IBarItem of the bound bar, passed through
			// unchanged.
			if (ItemClick != null) ItemClick(sender, item);
		}


		/// <summary>
		/// Handles the visible change event of the binded bar object
		/// </summary>
		private void OnBindingVisibleChanged(object sender, EventArgs e)
		{
			if (VisibleChanged != null) VisibleChanged(sender, e);
		}

		/// <summary>
		/// Handles the ItemsCollectionChanged  event of the binded bar object
		/// </summary>
		private void OnBindingItemsCollectionChanged(object sender, IBarItemCollection prev)
		{
			// prev is the bound bar's previous item collection, passed through as received.
			if (ItemsCollectionChanged != null) ItemsCollectionChanged(sender, prev);
		}
		#endregion

		#region Property hidders
			/// <summary>
			/// Gets or sets Shortcut
			/// </summary>
			[Browsable(false)]
			[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
			public override Shortcut Shortcut
			{
				// These overrides only forward to the base class. They exist to hide Shortcut and
				// Disabled from the property grid for bars.
				get{return base.Shortcut;}
				set{base.Shortcut = value;}
			}

			/// <summary>
			/// Gets or sets Disabled
			/// </summary>
			[Browsable(false)]
			[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
			public override bool Disabled
			{
				get{return base.Disabled;}
				set{base.Disabled = value;}
			}
		#endregion
			
	}
}
