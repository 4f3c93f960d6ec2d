namespace BradaFen.Windows.Forms
{
	using System.ComponentModel;
	using System.Drawing;
	using System.Drawing.Design;
	using System.Windows.Forms;
	using System.Reflection;

	using Microsoft.Win32;

	/// <summary>
	/// Represents a decorator for a bar item.
	/// </summary>
	[DesignTimeVisible(false)]
	[ToolboxItem (false)]
	public class MutantBarItem : Component, IBarItem
	{
		#region Private Fields
		private IBarItem item;
		#endregion

		#region Public Properties
		#region ShortcutText
		/// <summary>
		/// Gets or sets the text which represents 
		/// the Shortcut key in the user interface.
		/// </summary>
		public string ShortcutText
		{
			get { return Prototype.ShortcutText; }
			set { Prototype.ShortcutText = value; }
		}
		#endregion ShortcutText

		#region InDesignMode
		/// <summary>
		/// Gets whether the bar is in design mode or not.
		/// </summary>
		public virtual bool InDesignMode
		{
			get { return Prototype.InDesignMode; }
		}
		#endregion InDesignMode

		#region InCustomizeMode
		/// <summary>
		/// Gets whether the bar is in customize mode or not.
		/// </summary>
		public virtual bool InCustomizeMode
		{
			get { return Prototype.InCustomizeMode; }
		}
		#endregion InCustomizeMode
		#endregion Public Properties

		#region Public Methods
		#region OnControlDisposed
		/// <summary>
		/// Called if a user-interface control created by this
		/// bar item has been disposed.
		/// </summary>
		/// <param name="ctrl">The control that has been disposed.</param>
		public virtual void OnControlDisposed (Control ctrl)
		{
			Prototype.OnControlDisposed (ctrl);
		}
		#endregion OnControlDisposed

		#region CreateControl
		/// <summary>
		/// Creates a UI control for the item.
		/// </summary>
		/// <param name="bar">The parent bar.</param>
		/// <param name="topInterface">The top interface.</param>
		/// <returns>The list of created controls.</returns>
		public virtual System.Windows.Forms.Control[] CreateControl (Control bar, IBarItem topInterface)
		{
			return Prototype.CreateControl (bar, topInterface);
		}
		#endregion
		#endregion

		#region IBarItem Members

		#region Guid
		/// <summary>
		/// Gets the guid of the bar item.
		/// </summary>
		public System.Guid Guid
		{
			get { return Prototype.Guid; }
		}
		#endregion
		#endregion
		#region Private Fields
		private IBehavior behavior = null;

		internal System.EventHandler SkinChangedHandler = null;
		internal System.EventHandler BehaviorChangedHandler = null;
		private PropertyChangedEventHandler PropertyChangedHandler = null;
		#endregion Private Fields

		#region Construction & Destruction
		#region Ctor
		/// <summary>
		/// Constructs a new instance of <see cref="MutantBarItem"/>.
		/// </summary>
		/// <param name="item">The bar item.</param>
		public MutantBarItem (IBarItem item)
		{
			this.item = item;
			ConnectEvents ();
		}
		#endregion Ctor
		#endregion Construction & Destruction

		#region Public Properties
		#region Prototype
		/// <summary>
		/// Gets the associated bar item.
		/// </summary>
		public IBarItem Prototype
		{
			get { return item; }
		}
		#endregion Prototype
		#endregion Public Properties
		#region Protected Methods

		#region ConnectEvents
		/// <summary>
		/// Connects notification events.
		/// <seealso cref="DisconnectEvents"/>
		/// </summary>
		protected virtual void ConnectEvents ()
		{
			// Each handler delegate is created once and cached, so a later ConnectEvents reuses
			// the same instance and DisconnectEvents can remove exactly what was added.
			Prototype.SkinChanged += (this.SkinChangedHandler ?? (this.SkinChangedHandler = new System.EventHandler (this.OnPrototypeSkinChanged)));
			Prototype.BehaviorChanged += (this.BehaviorChangedHandler ?? (this.BehaviorChangedHandler = new System.EventHandler (this.OnPrototypeBehaviorChanged)));
			Prototype.PropertyChanged += (this.PropertyChangedHandler ?? (this.PropertyChangedHandler = new PropertyChangedEventHandler (this.OnPrototypePropertyChanged)));
		}
		#endregion ConnectEvents

		#region DisconnectEvents
		/// <summary>
		/// Disconnects all events that has been connected inside <see cref="ConnectEvents"/> event.
		/// </summary>
		protected virtual void DisconnectEvents ()
		{
			Prototype.SkinChanged -= SkinChangedHandler;
			Prototype.BehaviorChanged -= BehaviorChangedHandler;
			Prototype.PropertyChanged -= PropertyChangedHandler;
		}

		#endregion DisconnectEvents
		#endregion Protected Methods
		#region IDisposable

		#region Dispose

		/// <summary>
		/// Performs the actual disposing.
		/// </summary>
		protected override void Dispose (bool disposing)
		{
			if (disposing)
			{
				DisconnectEvents ();
				// The wrapper removes itself from every bar of its manager (the default one when the
				// prototype has none left) that lists it, so no bar keeps a disposed item.
				foreach (IBar bar in (BarManager ?? CoolBarsCore.DefaultManager).Bars)
				{
					if (bar.BarItems.Contains (this))
						bar.BarItems.Remove (this);
				}
			}
			base.Dispose (disposing);
		}
		#endregion Dispose
		#endregion IDisposable
		#region IBarItem

		#region Customizable
		/// <summary>
		/// Gets or sets whether the user is able to customize this item.
		/// </summary>
		public virtual bool Customizable
		{
			get { return Prototype.Customizable; }
			set { Prototype.Customizable = value; }
		}
		#endregion	Customizable		

		#region UIVisible
		/// <summary>
		/// Gets or sets whether the control is shown in the user-interface or not.
		/// </summary>
		public virtual bool UIVisible
		{
			get { return Prototype.UIVisible; }
			set { Prototype.UIVisible = value; }
		}
		#endregion

		#region Behavior
		/// <summary>
		/// Represents the control behavior.
		/// </summary>
		public IBehavior Behavior
		{
			get
			{
				// A locally set behavior wins over the prototype's; setting null falls back to the
				// prototype again.
				if (behavior != null)
					return behavior;
				return Prototype.Behavior;
			}
			set { behavior = value; }
		}
		#endregion

		#region Skin
		/// <summary>
		/// Gets or sets the skin of the bar item.
		/// </summary>
		public ISkin Skin
		{
			get { return Prototype.Skin; }
			set { Prototype.Skin = value; }
		}
		#endregion	Skin

		#region Category
		/// <summary>
		/// Gets or sets the category of the bar item.
		/// </summary>
		public IBarItemCategory Category
		{
			get { return Prototype.Category; }
			set { Prototype.Category = value; }
		}
		#endregion Category
		#endregion IBarItem

		#region CoolBarsUIItem
		#region ShowLargeImage
		/// <summary>
		/// Returns true if large image is used instead 
		/// of normal image.
		/// </summary>
		public bool ShowLargeImage
		{
			get { return Prototype.ShowLargeImage; }
		}

		#endregion ShowLargeImage         

		#region ActualImageSize
		/// <summary>
		/// Gets the actual size of the image.
		/// </summary>
		public virtual Size ActualImageSize
		{
			get { return Prototype.ActualImageSize; }
		}
		#endregion
		#region Image
		/// <summary>
		/// Gets the image that is going to be drawn by UI.
		/// </summary>
		public virtual System.Drawing.Image Image
		{
			get { return Prototype.Image; }
		}



		/// <summary>
		/// Gets or sets the image.
		/// </summary>
		public System.Drawing.Image NormalImage
		{
			get { return Prototype.NormalImage; }
			set { Prototype.NormalImage = value; }
		}

		/// <summary>
		/// Gets or sets the large image.
		/// </summary>
		public System.Drawing.Image LargeImage
		{
			get { return Prototype.LargeImage; }
			set { Prototype.LargeImage = value; }
		}


		/// <summary>
		/// Gets or sets an index to management reference for image.
		/// </summary>
		public int ImageIndex
		{
			get { return Prototype.ImageIndex; }
			set { Prototype.ImageIndex = value; }
		}
		#endregion Image
		#region DrawImage
		/// <summary>
		/// Draw current bar code image now.
		/// </summary>
		/// <param name="g">A System.Drawing.Graphics object used to draw.</param>
		/// <param name="bounds">The bounds to draw image in.</param>
		public void DrawImage (Graphics g, Rectangle bounds)
		{
			// Uses the Image property so a subclass override decides which image is drawn; nothing
			// is drawn when it is null.
			System.Drawing.Image img = this.Image;
			if (img != null)
				g.DrawImage (img, bounds);
		}

		#endregion  DrawImage
		#region DrawImageShadow
		/// <summary>
		/// Draw current bar code image shadow now.
		/// </summary>
		/// <param name="g">A System.Drawing.Graphics object used to draw.</param>
		/// <param name="bounds">The bounds to draw image in.</param>
		/// <param name="background">The background color to draw shadow in.</param>
		public void DrawImageShadow (Graphics g, Rectangle bounds, Color background)
		{
			System.Drawing.Image img = Image;
			if (img != null)
				DrawImageShadow (img, g, bounds, background);
		}
		/// <summary>
		/// Draw desired image shadow now.
		/// </summary>
		/// <param name="image">The desired image.</param>
		/// <param name="g">A System.Drawing.Graphics object used to draw.</param>
		/// <param name="bounds">The bounds to draw image in.</param>
		/// <param name="background">The background color to draw shadow in.</param>
		public void DrawImageShadow (System.Drawing.Image image, Graphics g, Rectangle bounds, Color background)
		{
			// The image is first scaled into a bitmap of exactly the bounds size because the
			// disabled drawing call has no size argument.
			Bitmap bmp = new Bitmap (bounds.Width, bounds.Height);
			Graphics gBmp = Graphics.FromImage (bmp);
			gBmp.DrawImage (image, 0, 0, bounds.Width, bounds.Height);
			gBmp.Dispose ();

			ControlPaint.DrawImageDisabled (g, bmp, bounds.Left, bounds.Top, background);
			bmp.Dispose ();
		}
		#endregion
		#endregion

		#region CoolBarsUIItem
		#region AlwaysShowText
		/// <summary>
		/// Gets or sets whether to always show the textual part of the bar item in menus or not
		/// or to show it on the bars in large image mode.
		/// </summary>
		public bool AlwaysShowText
		{
			get { return Prototype.AlwaysShowText; }
			set { Prototype.AlwaysShowText = value; }
		}
		#endregion

		#region AlwaysShowImage
		/// <summary>
		/// Gets or sets whether to always show the image in menus or not
		/// or on bars in large image mode.
		/// </summary>
		public bool AlwaysShowImage
		{
			get { return Prototype.AlwaysShowImage; }
			set { Prototype.AlwaysShowImage = value; }
		}
		#endregion

		#region Shortcut
		/// <summary>
		/// Gets/Sets the shortcut key related to this item
		/// </summary>
		public Shortcut Shortcut
		{
			get { return Prototype.Shortcut; }
			set { Prototype.Shortcut = value; }
		}
		#endregion        
		#region Disabled
		/// <summary>
		/// Gets or sets whether this item is disabled or not.
		/// </summary>
		public virtual bool Disabled
		{
			get { return Prototype.Disabled; }
			set { Prototype.Disabled = value; }
		}
		#endregion
		#region Hotkey
		/// <summary>
		/// Gets the desired hotkey for ALT+KEY
		/// </summary>
		public int Hotkey
		{
			get { return Prototype.Hotkey; }
		}
		/// <summary>
		/// Fires a click event
		/// </summary>
		public void FireClick ()
		{
			OnClick ();
		}

		/// <summary>
		/// Fires Click events
		/// </summary>
		protected virtual void OnClick ()
		{
			// Bars are notified of the click before the early return, so design and customize mode
			// still see item clicks while user Click handlers do not.
			foreach (IBar bar in BarManager.Bars)
			{
				if (bar.BarItems.Contains (this))
					bar.OnItemClick (this);
			}

			// In design or customize mode the item is being edited, so user Click handlers are not
			// run.
			if (BarManager.InDesignMode || BarManager.InCustomizeMode)
				return;

			if (Click != null) Click (this, System.EventArgs.Empty);
		}
		#endregion	Hotkey
		#endregion CoolBarsUIItem
		#region Public Events
		#region Click
		/// <summary>
		/// Fires when the item is clicked or otherwise invoked by accelerator.
		/// </summary>
		public event System.EventHandler Click;
		#endregion
		#endregion
		#region INamedItem
		/// <summary>
		/// Gets and sets the localized string label of the item.
		/// </summary>
		public virtual string Label
		{
			get { return Prototype.Label; }
			set { Prototype.Label = value; }
		}
		#region Description
		/// <summary>
		/// Gets or Sets the description of the item.
		/// </summary>
		public string Description
		{
			get { return Prototype.Description; }
			set { Prototype.Description = value; }
		}
		#endregion
		#region TooltipText
		/// <summary>
		/// Gets or Sets the tooltip string that is show by the Tooltip.
		/// </summary>
		public string TooltipText
		{
			get { return Prototype.TooltipText; }
			set { Prototype.TooltipText = value; }
		}
		#endregion
		#region BarManager
		/// <summary>
		/// Gets or sets the BarManager this bar belongs to.
		/// </summary>
		public virtual IBarManager BarManager
		{
			get { return Prototype.BarManager; }
			set { Prototype.BarManager = value; }
		}
		#endregion

		#region Name
		/// <summary>
		/// Gets or sets the internally kept name of the item.
		/// The parts of the name are split by dots.
		/// That's why you should avoid using dots inside the name.
		/// </summary>
		public string Name
		{
			get { return Prototype.Name; }
			set { Prototype.Name = value; }
		}
		#endregion
		#endregion INamedItem        
		#region Public Events
		#region SkinChanged
		/// <summary>
		/// Fires when a <see cref="Skin"/> property has been changed.
		/// </summary>
		public event System.EventHandler SkinChanged;

		/// <summary>
		/// Handles OnPrototypeSkinChanged event.
		/// </summary>
		/// <param name="sender">Refers to the prototype bar item.</param>
		/// <param name="e">Event arguments.</param>
		protected virtual void OnPrototypeSkinChanged (object sender, System.EventArgs e)
		{
			// Re-raised with the wrapper as sender so listeners see the object they subscribed to,
			// not the prototype.
			if (SkinChanged != null) SkinChanged (this, e);
		}
		#endregion
		#region BehaviorChanged
		/// <summary>
		/// Fires when the bar item behavior has been changed.
		/// </summary>
		public event System.EventHandler BehaviorChanged;

		/// <summary>
		/// Handles OnPropertyBehaviorChange event.
		/// </summary>
		/// <param name="sender">Refers to the prototype bar item.</param>
		/// <param name="e">Event arguments.</param>
		protected virtual void OnPrototypeBehaviorChanged (object sender, System.EventArgs e)
		{
			if (BehaviorChanged != null) BehaviorChanged (this, e);
		}
		#endregion
		#region PropertyChanged
		/// <summary>
		/// Fires when a property with the specified PropertyChangedX attribute has been changed 
		/// inside the prototype item.
		/// </summary>
		public event PropertyChangedEventHandler PropertyChanged;

		/// <summary>
		/// Handles the event handler from prototype instance and resends the event 
		/// sender parameter the instance itself.
		/// </summary>
		/// <param name="sender">Sender object.</param>
		/// <param name="propertyInfo">The property information.</param>
		protected virtual void OnPrototypePropertyChanged (object sender, PropertyInfo propertyInfo)
		{
			// Forwards the prototype's change notification with the wrapper as sender and the same
			// property information.
			if (PropertyChanged != null)
				PropertyChanged (this, propertyInfo);
		}

		/// <summary>
		/// Fires the PropertyChanged event.
		/// </summary>
		/// <param name="propertyInfo">The property information.</param>
		protected virtual void OnPropertyChanged (PropertyInfo propertyInfo)
		{
			if (PropertyChanged != null)
				PropertyChanged (this, propertyInfo);
		}
		#endregion	PropertyChanged
		#endregion
	}
}
