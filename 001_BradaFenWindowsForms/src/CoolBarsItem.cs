using System;
using System.Collections;
using System.Reflection;

namespace BradaFen.Windows.Forms
{
	/// <summary>
	/// Identity of a CoolBars component: its name, its Guid and the manager it belongs to. Setting
	/// BarManager moves the component from the old manager's collection (ownerCollection, e.g.
	/// IBarManager.Bars) to the new one's; the collections stamp the raw value through SetBarManager.
	/// </summary>
	internal class CoolBarsItem
	{
		private CoolBarsComponent owner;
		private PropertyInfo ownerCollection;
		private IBarManager barManager = null;
		private string name;
		private Guid guid = Guid.NewGuid();

		public CoolBarsItem(CoolBarsComponent owner, string name, IBarManager manager, PropertyInfo ownerCollection)
		{
			this.owner = owner;
			this.name = name;
			this.ownerCollection = ownerCollection;
			BarManager = manager;
		}

		public string Name
		{
			get { return name; }
			set { name = value; }
		}

		public Guid Guid
		{
			get { return guid; }
			set { guid = value; }
		}

		public IBarManager BarManager
		{
			get { return barManager; }
			set
			{
				if(barManager == value)
					return;
				if(ownerCollection == null)
				{
					barManager = value;
					return;
				}
				IList list = barManager == null ? null : (IList)ownerCollection.GetValue(barManager, null);
				if(list != null && list.Contains(owner))
					list.Remove(owner);
				barManager = null;
				if(value != null)
					((IList)ownerCollection.GetValue(value, null)).Add(owner);
			}
		}

		public void SetBarManager(IBarManager manager)
		{
			barManager = manager;
		}
	}
}
