using System;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;

namespace BradaFen.Windows.Forms
{
	/// <summary>
	/// IBarItem codebind class
	/// </summary>
	public class BarItemCodeBind: CoolBarsItemCodeBind, IBarItem
	{
		#region Constructors & Destructors

		/// <summary>
		/// Create an instance of the class
		/// </summary>
		public BarItemCodeBind()		
		{
			CommonConstructor();
		}

		/// <summary>
		/// Create an instance of the class. Add it to container
		/// </summary>
		public BarItemCodeBind(IContainer container): base(container)
		{			
			CommonConstructor();
		}

		/// <summary>
		/// Internal constructor
		/// </summary>
		private void CommonConstructor()
		{
			// The three delegates are created once and kept in fields, so the same instances are
			// added and later removed. A fresh delegate per call would still be removed by value
			// equality, but keeping one instance makes the pairing obvious.
			bindingSkinChanged = new EventHandler(OnBindingSkinChanged);
			bindingBehaviorChanged = new EventHandler(OnBindingBehaviorChanged);
			bindingClick = new EventHandler(OnBindingClick);
		}

		#endregion

		private EventHandler bindingSkinChanged;
		private EventHandler bindingBehaviorChanged;
		private EventHandler bindingClick;

		/// <summary>
		/// Tracks whether bindingClick is currently attached to BindedItem.Click.
		/// UpdateClickHandler reads it so the handler is added or removed at most once per change
		/// of state.
		/// </summary>
		private bool clickBinded = false;

		/// <summary>
		/// On every idle pass this decides whether this binder should receive the bound item's
		/// clicks. It applies only when bound, a manager exists and the manager is not in design
		/// mode.
		/// </summary>
		protected override void OnIdle(object sender, EventArgs e)
		{
			base.OnIdle (sender, e);

			if (Binded && BarManager != null)
			{
				if (!BarManager.InDesignMode)
				{
					// With no binding owner, clicks are forwarded whenever anyone has subscribed
					// to Click.
					if(BindingOwner == null)
					{
						UpdateClickHandler(Click != null);
					}
					else
					{
						// The owner control has focus. Clicks are forwarded only if the active
						// form is the owner's top-level form, so an owner in another window does
						// not react.
						if(((Control)BindingOwner).ContainsFocus)
						{
							Form frm = Form.ActiveForm;
							if(frm != null)
								UpdateClickHandler(frm.TopLevelControl == ((Control)BindingOwner).TopLevelControl);
							else
								UpdateClickHandler(false);
						}
						else
						{
							// The owner has lost focus, but the bar manager still holds input
							// focus. Clicks stay bound if the control that last had focus is the
							// owner itself or one of its child windows. This keeps the binding
							// alive while a toolbar or menu takes focus away from the owner.
							if(BarManager.InputFocus != null && 
								(CoolBarsCore.DefaultManager.PrevFocusOwner == ((Control)BindingOwner).Handle || 
								WINAPI.IsChild(((Control)BindingOwner).Handle, CoolBarsCore.DefaultManager.PrevFocusOwner)))
								UpdateClickHandler(true);
							else
								UpdateClickHandler(false);
						}

					}
				}
			}
		}

		/// <summary>
		/// When the owner is deactivated, click forwarding is dropped straight away instead of
		/// waiting for the next idle pass.
		/// </summary>
		protected override void OnBindingOwnerDeactivated(object sender, EventArgs e)
		{
			base.OnBindingOwnerDeactivated (sender, e);
			UpdateClickHandler(false);
		}
		
		/// <summary>
		/// Brings the subscription on BindedItem.Click into line with the bind argument. It only
		/// adds or removes when the state changes, so repeated calls never stack the handler twice.
		/// </summary>
		private void UpdateClickHandler(bool bind)
		{
			// When unbound there is nothing to detach from, so only the flag is reset. Any earlier
			// detach happens in DetachBindingEvents, which calls this method while still bound.
			if(!Binded)
			{
				clickBinded = false;
				return;
			}

			// With no subscribers of its own there is no reason to listen to the bound item.
			if(Click == null)
				bind = false;
			
			if(bind)
			{
				if(!clickBinded)
				{
					BindedItem.Click += bindingClick;
				}
			}
			else
			{
				if(clickBinded)
				{
					BindedItem.Click -= bindingClick;
				}
			}
			// Recorded after the add or remove, so the flag always matches the actual
			// subscription.
			clickBinded = bind;
		}

		#region Properties
		/// <summary>
		/// Return true, if binded item is in design mode
		/// </summary>
		public virtual bool InDesignMode
		{
			get
			{
				return BindedItem.InDesignMode;
			}
		}
	
		/// <summary>
		/// Return true, if binded item is in customize mode
		/// </summary>
		public virtual bool InCustomizeMode
		{
			get
			{
				return BindedItem.InCustomizeMode;
			}
		}
		#endregion

		#region Helping functions
		/// <summary>
		/// Called then binded item is attached to specified binding owner
		/// </summary>
		/// <param name="item">Item to attach</param>
		protected override void AttachBindingEvents(ICoolBarsItem item)
		{
			// Base runs first, then returns early for a null item. The cast below throws if the
			// bound item does not implement IBarItem.
			base.AttachBindingEvents (item);
			if(item == null)
				return;

			IBarItem barItem = (IBarItem)item;
			barItem.SkinChanged += bindingSkinChanged;			
			barItem.BehaviorChanged += bindingBehaviorChanged;
		}

		/// <summary>
		/// Called then binded item is detached from specified binding owner
		/// </summary>
		/// <param name="item">Item to detach</param>
		protected override void DetachBindingEvents(ICoolBarsItem item)
		{
			// Unhooks the same delegate instances added in AttachBindingEvents. The click handler
			// is dropped last, so the bound item keeps no reference back to this binder.
			base.DetachBindingEvents (item);
			if(item == null)
				return;

			IBarItem barItem = (IBarItem)item;
			barItem.SkinChanged -= bindingSkinChanged;
			barItem.BehaviorChanged -= bindingBehaviorChanged;
			
			// Removes the Click subscription made on the idle pass, which AttachBindingEvents
			// never adds.
			UpdateClickHandler(false);
		}
		#endregion

		#region IBarItem wrappered properties
		/// <summary>
		/// Binded item
		/// </summary>
		[Browsable(false)]
		public new IBarItem BindedItem
		{
			// Hides the base property with a typed view. The cast throws if the bound item is not
			// an IBarItem.
			get{return (IBarItem)base.BindedItem;}		
		}

		/// <summary>
		/// Gets or sets short cut string for current item
		/// </summary>
		/// <remarks>Just displayes text on the item. Actual shortcut defines using Shortcut property</remarks>
		[DefaultValue(null)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		public string ShortcutText
		{
			get{return BindedItem.ShortcutText;}
			set{BindedItem.ShortcutText = value;}
		}

		/// <summary>
		/// Gets or sets item description
		/// </summary>
		/// <remarks>Read this property to obtain item description when you use
		/// code-behind design style. In native desing you specify item description
		/// using StatusBarTextChanged event</remarks>	
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		[DefaultValue(null)]
		public string Description
		{
			get{return BindedItem.Description;}
			set{BindedItem.Description = value;}
		}

		/// <summary>
		/// Gets or sets item tooltip text
		/// </summary>
		/// <remarks>Read this property to obtain item hint when you use
		/// code-behind design style. In native desing you specify item hint
		/// using RequestToolTipText event</remarks>	
		[DefaultValue(null)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		public string TooltipText
		{
			get{return BindedItem.TooltipText;}
			set{BindedItem.TooltipText = value;}
		}

		/// <summary>
		/// Just redirect OnControlDisposed call to the binded object
		/// </summary>
		public virtual void OnControlDisposed(Control ctrl)
		{
			BindedItem.OnControlDisposed (ctrl);
		}

		/// <summary>
		/// Just redirect CreateControl call to the binded object
		/// </summary>
		public virtual Control[] CreateControl(Control bar, IBarItem topInterface)
		{
			return BindedItem.CreateControl(bar, topInterface);
		}
	
		#endregion

		#region IBarItem bound properties & events

		/// <summary>
		/// Get or sets whether the item is checked, if item supports IBarCheckItem interface
		/// </summary>
		[DefaultValue(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		public bool Checked
		{
			// Returns false when the bound item has no check state.
			get
			{
				IBarCheckItem checkItem = BindedItem as IBarCheckItem;
				if(checkItem == null)
					return false;
				// In design mode the value comes from BarCheckItem.GetCheckedValue, not from
				// Checked. This assumes every IBarCheckItem here is a BarCheckItem, and the cast
				// throws otherwise.
				if(CoolBarsCore.DefaultManager.InDesignMode)
					return ((BarCheckItem)checkItem).GetCheckedValue();
				else
					return checkItem.Checked;
			}
			set
			{
				IBarCheckItem checkItem = BindedItem as IBarCheckItem;
				if(checkItem != null)
					checkItem.Checked = value;
			}
		}

		/// <summary>
		/// Return or set the item label
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		[DefaultValue(null)]
		public virtual string Label
		{
			get{return BindedItem.Label;}
			set{BindedItem.Label = value;}
		}
		
		/// <summary>
		/// Renders theicon associated with the item at the location specified.
		/// </summary>
		/// <param name="g">Graphics instance</param>
		/// <param name="bounds">Bounding rectangle</param> 
		public virtual void DrawImage(Graphics g, Rectangle bounds)
		{
			BindedItem.DrawImage (g, bounds);
		}

		/// <summary>
		/// Gets or sets popup behavior of current item  
		/// See IBehavior interface description.
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		public virtual IBehavior Behavior
		{
			get{return BindedItem.Behavior;}
			set{BindedItem.Behavior = value;}
		}

		/// <summary>
		/// Gets or sets the skin, which used to draw the item
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		[Browsable(false)]
		public virtual ISkin Skin
		{
			get{return BindedItem.Skin;}
			set{BindedItem.Skin = value;}
		}

		/// <summary>
		/// Gets current item category (also shows current item showing OnMenu category)
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		public virtual IBarItemCategory Category
		{
			get{return BindedItem.Category;}
			set{BindedItem.Category = value;}
		}
        
		/// <summary>
		/// Gets if item shows large image
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		[Browsable(false)]
		public virtual bool ShowLargeImage
		{
			get{return BindedItem.ShowLargeImage;}
		}

		/// <summary>
		/// Gets actual image size
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		[Browsable(false)]
		public virtual Size ActualImageSize
		{
			get{return BindedItem.ActualImageSize;}
		}
	
		/// <summary>
		/// Gets image, shown on current item. 
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		[Browsable(false)]
		public virtual Image Image
		{
			get{return BindedItem.Image;}
		}

		/// <summary>
		/// Gets or sets normal image for current item
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		public virtual Image NormalImage
		{
			get{return BindedItem.NormalImage;}
			set{BindedItem.NormalImage = value;}
		}

		/// <summary>
		/// Gets or sets large image for current item
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		public virtual Image LargeImage
		{
			get{return BindedItem.LargeImage;}
			set{BindedItem.LargeImage = value;}
		}

		/// <summary>
		/// Gets or sets index of visible image (both large and normal)
		/// </summary>
		[DefaultValue(-1)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		public virtual int ImageIndex
		{
			get{return BindedItem.ImageIndex;}
			set{BindedItem.ImageIndex = value;}
		}		
		
		/// <summary>
		/// Gets or sets Shortcut
		/// </summary>
		[DefaultValue(Shortcut.None)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		public virtual Shortcut Shortcut
		{
			get{return BindedItem.Shortcut;}
			set{BindedItem.Shortcut = value;}
		}

		/// <summary>
		/// Gets hotkey associated with item
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		[Browsable(false)]
		public virtual int Hotkey
		{
			get{return BindedItem.Hotkey;}
		}

		/// <summary>
		/// Gets or sets Disabled
		/// </summary>
		[DefaultValue(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		public virtual bool Disabled
		{
			get
			{
				// Design mode reads the value through BarItem.GetDisabledValue, which requires the
				// bound item to be a BarItem.
				if(CoolBarsCore.DefaultManager.InDesignMode)
					return ((BarItem)BindedItem).GetDisabledValue();
				return BindedItem.Disabled;
			}
			set{BindedItem.Disabled = value;}
		}

		/// <summary>
		/// Gets or sets wheter the item is customizable.
		/// </summary>
		[DefaultValue(true)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		public virtual bool Customizable
		{
			get{return BindedItem.Customizable;}
			set{BindedItem.Customizable = value;}
		}
		
		/// <summary>
		/// Draws the image shadow of the binded item. Used then item shows
		/// popup window.
		/// </summary>
		/// <param name="g">Graphics instance</param>
		/// <param name="bounds">Item bounds</param>
		/// <param name="background">Popup window background</param>
		public virtual void DrawImageShadow(Graphics g, Rectangle bounds, Color background)
		{
			((ICoolBarsUIItem)BindedItem).DrawImageShadow (g, bounds, background);
		}

		/// <summary>
		/// Draws the shadow of the specified image. Used then item shows
		/// popup window.
		/// </summary>
		/// <param name="image">Image that will be displayed</param>
		/// <param name="g">Graphics instance</param>
		/// <param name="bounds">Item bounds</param>
		/// <param name="background">Popup window background</param>
		public virtual void DrawImageShadow(Image image, Graphics g, Rectangle bounds, Color background)
		{
			((ICoolBarsUIItem)BindedItem).DrawImageShadow (image, g, bounds, background);
		}


		/// <summary>
		/// Gets or sets value indicates if binded control always displays text
		/// in toolbar
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		[DefaultValue(false)]
		public virtual bool AlwaysShowText
		{
			get{return BindedItem.AlwaysShowText;}
			set{BindedItem.AlwaysShowText = value;}
		}


		/// <summary>
		/// Gets or sets value indicates if binded control always displays image
		/// in toolbar
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
		[DefaultValue(false)]
		public virtual bool AlwaysShowImage
		{
			get{return BindedItem.AlwaysShowImage;}
			set{BindedItem.AlwaysShowImage = value;}
		}
		
		/// <summary>
		/// Invokes program code in response to skinning process change
		/// </summary>
		public new event EventHandler SkinChanged;

		/// <summary>
		/// Invokes program code in response to low level behavior change of the
		/// item, used at design time
		/// </summary>
		public new event EventHandler BehaviorChanged;

		/// <summary>
		/// Invokes program code in response to item clicking
		/// </summary>
		public new event EventHandler Click;
		
		/// <summary>
		/// Simulate item's click
		/// </summary>
		public virtual void FireClick()
		{
			BindedItem.FireClick();
		}
		#endregion
		
		#region Binding events handlers

		/// <summary>
		/// Handles the SkinChanged event of the binded object
		/// </summary>
		private void OnBindingSkinChanged(object sender, EventArgs e)
		{
			if (SkinChanged != null) SkinChanged(sender, e);
		}


		/// <summary>
		/// Handles the BehaviorChanged event of the binded object
		/// </summary>
		private void OnBindingBehaviorChanged(object sender, EventArgs e)
		{
			if (BehaviorChanged != null) BehaviorChanged(sender, e);
		}


		/// <summary>
		/// Handles the Click event of the binded object
		/// </summary>		
		private void OnBindingClick(object sender, EventArgs e)
		{
			// The sender passed on is the bound item, not this binder.
			if (Click != null) Click(sender, e);
		}			

		#endregion
	}
}
