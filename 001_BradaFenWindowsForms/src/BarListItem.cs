/*
 * Builds the menu that lists the bars. BarContainerContext is a hidden bar holding the bar list,
 * plus a separator and the customize item when designing or when customization is allowed.
 * ListBarItem shows as one item while customizing or designing, but in a popup-behaved bar it
 * expands into its children's controls, calling a hook first. BarListItem uses those hooks to
 * rebuild one check entry per UIVisible, non-Mondatory bar, with a None placeholder when a popup
 * would be empty.
 */
namespace BradaFen.Windows.Forms
{
	using System;
	using System.Collections;
	using System.ComponentModel;
	using System.Drawing;
	using System.Windows.Forms;


	internal class BarContainerContext : UIHiddenBar
	{
		/// <summary>
		/// The docked container binds its context by this guid.
		/// </summary>
		public static readonly Guid predefinedGuid = new Guid("{d7b6e138-8f90-45f9-89e5-30c6e7f4a2d9}");

		public BarContainerContext()
		{
			CoolBarsItem.Guid = predefinedGuid;
			Name = "__BarContainerContext";
			Label = CoolBarsCore.GetString("DefaultBarContext");
			AlwaysShowText = true;
			// Unlike the two entries below, the bar list is looked up among BarManager.Bars.
			BarItems.Add((IBarItem)BarManager.Bars.Find(BarListItem.predefinedGuid));

			if(InDesignMode || !BarManager.DisableCustomization)
			{
				BarItems.Add((IBarItem)BarManager.BarItems.Find(Separator.predefinedGuid));
				BarItems.Add((IBarItem)BarManager.BarItems.Find(CustomizeBarItem.predefinedGuid));
			}
		}

		protected override object MakeCoolBarsItemSnapshot()
		{
			return null;
		}
	}

	public class ListBarItem : UIHiddenBar, IBarInternal
	{
		/// <summary>
		/// Kept so Dispose removes the same handler; it stays null in design mode, where nothing
		/// was subscribed.
		/// </summary>
		EventHandler UIModeChanged = null;
		public ListBarItem()
		{
			if(!BarManager.InDesignMode)
				BarManager.UIModeChanged += UIModeChanged = new EventHandler(OnUIModeChanged);
		}

		protected virtual void OnUIModeChanged(object sender, EventArgs e)
		{
			if(BarManager == null) return;

			// Serves only as a temporary list of the visible bars that contain this item; the
			// finally block disposes it even if a refresh throws.
			UIHiddenBar bar = new UIHiddenBar();
			try
			{
				foreach(IBar aBar in BarManager.Bars)
				{
					if(aBar.Visible && aBar.BarItems != null && aBar.BarItems.Contains(this))
						bar.BarItems.Add(aBar);
				}
				while(bar.BarItems.Count > 0)
				{
					IBar resetBar = (IBar)bar.BarItems[0];
					if(resetBar.Visible)
						if(resetBar.BarControl is BarControl)
							((BarControl)resetBar.BarControl).RefreshBar();
					if(bar.BarItems.Contains(resetBar))
						bar.BarItems.Remove(resetBar);
				}
			}
			finally
			{
				bar.Dispose();
			}
		}

		protected override void Dispose( bool disposing )
		{
			if(disposing && UIModeChanged != null)
				BarManager.UIModeChanged -= UIModeChanged;

			base.Dispose( disposing );
		}

		public override Control[] CreateControl(Control bar, IBarItem topInterface)
		{
			if(BarManager.InCustomizeMode || BarManager.InDesignMode)
			{
				return new Control[]{((BarControl)bar).Bar.BarSkin.CreateBarItemControl(bar, topInterface)};
			}

			// In a bar with the default popup behavior the item is replaced by its children's
			// controls, flattened in order; children returning null add nothing.
			if(((BarControl)bar).Bar.Behavior == BarManager.DefaultPopupBarBehavior)
			{
				OnListItemControls();

				ArrayList arrayList = new ArrayList();
				foreach(IBarItem item in BarItems)
				{
					Control[] cc = item.CreateControl(bar, item);
					if(cc != null)
						arrayList.AddRange(cc);
				}
				Control[] controls = new Control[arrayList.Count];
				arrayList.CopyTo(controls);
				return controls;
			}
			return base.CreateControl(bar, topInterface);
		}

		BarControl IBarInternal.Popup(BarItemControl parent)
		{
			// The hook runs before the popup bar is built, so the children it shows are current.
			OnCreatePopupItemControls();

			return (((IBarInternal)new PopupBar(this)).Popup(parent));
		}

		public override Control Popup(Point p)
		{
			OnCreatePopupItemControls();

			return new PopupBar(this).Popup(p);
		}

		protected virtual void OnCreatePopupItemControls()
		{
		}

		protected virtual void OnListItemControls()
		{
		}

		protected virtual void DisposeItems()
		{
			// Always disposes the item at index 0, so the loop ends only when disposing an item
			// takes it out of BarItems.
			while(BarItems.Count > 0)
				((Component)BarItems[0]).Dispose();
		}
	}

	internal class BarListItem : ListBarItem
	{
		public static readonly Guid predefinedGuid = new Guid("{54582703-275D-4674-87B1-E3B0784BD9A7}");

		public BarListItem()
		{
			CoolBarsItem.Guid = predefinedGuid;
			Name = "__BarListItem";
			Label = CoolBarsCore.GetString("BarList");
			AlwaysShowText = true;
		}

		protected override void	OnCreatePopupItemControls()
		{
			// A popup with no eligible bars gets the None placeholder.
			ResetBarItems();
			if(BarItems.Count == 0)
				BarItems.Add(new EmptyItem());
		}

		protected override void	OnListItemControls()
		{
			ResetBarItems();
		}

		private void ResetBarItems()
		{
			DisposeItems();
			foreach(IBar bar in BarManager.Bars)
				if(bar.UIVisible && !bar.Mondatory)
					BarItems.Add(new BarCheckItem(bar));
		}

		protected override void DisposeItems()
		{
			// Only generated entries are disposed; after a disposal the index stays put because
			// the next item moves into its place, and it advances past any other item.
			for(int i = 0; i < BarItems.Count; )
			{
				Component comp = (Component)BarItems[i];
				if(comp is BarCheckItem || comp is EmptyItem)
					comp.Dispose();
				else
					i++;
			}
		}

		protected override void	Dispose( bool disposing )
		{
			if(disposing)
				DisposeItems();

			base.Dispose (disposing);
		}

		private class EmptyItem : BarItem
		{
			public EmptyItem()
			{
				Label = CoolBarsCore.GetString("None");
			}

			protected override object MakeCoolBarsItemSnapshot()
			{
				return null;
			}
		}

		private class BarCheckItem : MutantBarItem, IBarCheckItem
		{
			public BarCheckItem(IBar bar) : base(bar)
			{
				Click += new EventHandler(OnClick);
			}

			public IBar Prototype
			{
				get
				{
					return (IBar)base.Prototype;
				}
			}

			public bool Checked
			{
				get
				{
					// Checked reads and writes the wrapped bar's Visible, so clicking an entry
					// shows or hides that bar.
					return Prototype.Visible;
				}
				set
				{
					Prototype.Visible = value;
					OnPropertyChanged(typeof(IBarCheckItem).GetProperty("Checked"));
				}
			}

			private void OnClick(object sender, EventArgs e)
			{
				Checked = !Prototype.Visible;
			}

			public override Control[] CreateControl(Control bar, IBarItem topInterface)
			{
				return new Control[]{((BarControl)bar).Bar.BarSkin.CreateBarItemControl(bar, topInterface)};
			}
		}
	}
}
