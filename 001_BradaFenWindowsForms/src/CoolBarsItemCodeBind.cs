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
			AttachBindingEvents(bindedItem);
		}

		public void Bind(Guid guid)
		{
			Bind(Find(guid));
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

		[Browsable(false)]
		public ICoolBarsItem BindedItem
		{
			get { return bindedItem; }
		}

		[Browsable(false)]
		public bool Binded
		{
			get { return bindedItem != null; }
		}

		[Browsable(false)]
		public Guid BindingGuid
		{
			get { return bindedItem == null ? Guid.Empty : bindedItem.Guid; }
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
			Bind((ICoolBarsItem)null);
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
			get { return bindedItem.Name; }
			set { bindedItem.Name = value; }
		}

		[Browsable(false)]
		public Guid Guid
		{
			get { return bindedItem.Guid; }
		}

		[Browsable(false)]
		public IBarManager BarManager
		{
			get { return bindedItem == null ? null : bindedItem.BarManager; }
			set { bindedItem.BarManager = value; }
		}

		[DefaultValue(true)]
		public bool UIVisible
		{
			get { return bindedItem.UIVisible; }
			set { bindedItem.UIVisible = value; }
		}

		public event PropertyChangedEventHandler PropertyChanged;
		#endregion
	}
}
