using System;
using System.Collections;
using System.ComponentModel;
using System.Reflection;
using System.Windows.Forms;

namespace BradaFen.Windows.Forms
{
	/// <summary>
	/// Code-behind handle on a CoolBars item found by reference, Guid or name: it forwards the
	/// item's members and events, and follows an owner control, so that a form reacts to the item
	/// only while it is the active one.
	/// </summary>
	public class CoolBarsItemCodeBind : Component, ICoolBarsItem
	{
		private ICoolBarsItem bindedItem = null;
		private Guid bindingGuid = Guid.Empty;
		private object bindingOwner = null;
		private Form ownerForm = null;
		private EventHandler idleHandler;
		private EventHandler ownerDeactivatedHandler;
		private EventHandler itemDisposedHandler;
		private PropertyChangedEventHandler itemPropertyChangedHandler;

		public CoolBarsItemCodeBind()
		{
			idleHandler = new EventHandler(OnIdle);
			ownerDeactivatedHandler = new EventHandler(OnBindingOwnerDeactivated);
			itemDisposedHandler = new EventHandler(OnBindingItemDisposed);
			itemPropertyChangedHandler = new PropertyChangedEventHandler(OnBindingPropertyChanged);
			Application.Idle += idleHandler;
		}

		public CoolBarsItemCodeBind(IContainer container) : this()
		{
			container.Add(this);
		}

		protected override void Dispose(bool disposing)
		{
			if(disposing)
			{
				Application.Idle -= idleHandler;
				BindingOwner = null;
				Bind((ICoolBarsItem)null);
			}
			base.Dispose(disposing);
		}

		#region Binding
		public void Bind(ICoolBarsItem item)
		{
			if(bindedItem == item)
				return;
			DetachBindingEvents(bindedItem);
			bindedItem = item;
			bindingGuid = item == null ? Guid.Empty : item.Guid;
			AttachBindingEvents(bindedItem);
		}

		/// <summary>Binds the item of that Guid, now or, should it not exist yet, when first used.</summary>
		public void Bind(Guid guid)
		{
			Bind(Find(guid));
			bindingGuid = guid;
		}

		/// <summary>
		/// Binds the item of that name among the manager's bar items, bars, categories, skins and
		/// behaviours; a name nobody has is an error.
		/// </summary>
		public void Bind(string name)
		{
			ICoolBarsItem item = Find(name);
			if(item == null)
				throw new ArgumentException("No CoolBars item is named " + name, "name");
			Bind(item);
		}

		private static ICoolBarsItem Find(object pattern)
		{
			IBarManager manager = CoolBarsCore.DefaultManager;
			foreach(IList list in new IList[] {manager.BarItems, manager.Bars, manager.BarItemCategories, manager.Skins, manager.Behaviors})
				foreach(ICoolBarsItem item in list)
					if(pattern is Guid ? item.Guid == (Guid)pattern : item.Name == (string)pattern)
						return item;
			return null;
		}

		/// <summary>
		/// The bound item. An item gone in a snapshot restore is found again by its Guid, once the
		/// restore has made it anew.
		/// </summary>
		[Browsable(false)]
		public ICoolBarsItem BindedItem
		{
			get
			{
				if(bindedItem == null && bindingGuid != Guid.Empty)
				{
					Guid guid = bindingGuid;
					Bind(Find(guid));
					bindingGuid = guid;
				}
				return bindedItem;
			}
		}

		[Browsable(false)]
		public bool Binded
		{
			get { return BindedItem != null; }
		}

		[Browsable(false)]
		public Guid BindingGuid
		{
			get { return bindingGuid; }
		}

		/// <summary>
		/// The control (usually a form) the binding works for; its form's Deactivate drops the
		/// click forwarding at once.
		/// </summary>
		[Browsable(false)]
		[DefaultValue(null)]
		public object BindingOwner
		{
			get { return bindingOwner; }
			set
			{
				if(ownerForm != null)
					ownerForm.Deactivate -= ownerDeactivatedHandler;
				bindingOwner = value;
				ownerForm = value is Control ? ((Control)value).FindForm() : null;
				if(ownerForm != null)
					ownerForm.Deactivate += ownerDeactivatedHandler;
			}
		}

		public event EventHandler BindingDisposed;

		protected virtual void OnIdle(object sender, EventArgs e)
		{
		}

		protected virtual void OnBindingOwnerDeactivated(object sender, EventArgs e)
		{
		}

		protected virtual void AttachBindingEvents(ICoolBarsItem item)
		{
			if(item == null)
				return;
			item.PropertyChanged += itemPropertyChangedHandler;
			if(item is Component)
				((Component)item).Disposed += itemDisposedHandler;
		}

		protected virtual void DetachBindingEvents(ICoolBarsItem item)
		{
			if(item == null)
				return;
			item.PropertyChanged -= itemPropertyChangedHandler;
			if(item is Component)
				((Component)item).Disposed -= itemDisposedHandler;
		}

		private void OnBindingItemDisposed(object sender, EventArgs e)
		{
			Guid guid = bindingGuid;
			Bind((ICoolBarsItem)null);
			bindingGuid = guid;
			if(BindingDisposed != null)
				BindingDisposed(this, EventArgs.Empty);
		}

		private void OnBindingPropertyChanged(object sender, PropertyInfo propertyInfo)
		{
			if(PropertyChanged != null)
				PropertyChanged(this, propertyInfo);
		}
		#endregion

		#region ICoolBarsItem
		[DefaultValue(null)]
		public string Name
		{
			get { return BindedItem.Name; }
			set { BindedItem.Name = value; }
		}

		[Browsable(false)]
		public Guid Guid
		{
			get { return bindingGuid; }
		}

		[Browsable(false)]
		public IBarManager BarManager
		{
			get { return BindedItem == null ? null : BindedItem.BarManager; }
			set { BindedItem.BarManager = value; }
		}

		[DefaultValue(true)]
		public bool UIVisible
		{
			get { return BindedItem.UIVisible; }
			set { BindedItem.UIVisible = value; }
		}

		public event PropertyChangedEventHandler PropertyChanged;
		#endregion
	}
}
