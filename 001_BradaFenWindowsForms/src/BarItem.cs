/*
 * Defines the concrete bar item, which sits on bars, builds its controls through the bar's skin
 * and saves and restores its settings through snapshots. Restoring runs in three steps. Init
 * resets category, behavior, image index, shortcut and the show-text and show-image flags to their
 * defaults. Values copies the saved numbers and flags. References resolves the saved category and
 * behavior Guids against the manager's collections, so those objects must already exist by the
 * last step. A click is passed to every bar of the manager that holds the item, and then the base
 * class raises the Click event.
 */
using System;
using System.Collections;
using System.Reflection;
using System.Drawing.Text;
using System.Windows.Forms;

namespace BradaFen.Windows.Forms
{
	#region BarItem
	public class BarItem : CoolBarsUIComponent, IBarItem
	{

		protected override void Dispose(bool disposing)
		{
			if(disposing)
			{
				// The item is taken out of every bar of the default manager that still lists it,
				// and this happens before the base Dispose clears BarManager.
				foreach(IBar bar in CoolBarsCore.DefaultManager.Bars)
				{
					if(((IList)bar.BarItems).Contains(this))
					{
						bar.BarItems.Remove(this);
					}
				}
			}
			base.Dispose (disposing);
		}

		protected override object MakeCoolBarsItemSnapshot()
		{
			return new Snapshot(this);
		}

		#region restore
		protected override void RestoreFromCoolBarsItemSnapshot(object __snapshot, SnapshotRestoreStep step)
		{
			// The base call applies Guid, visibility and name at every step, and label,
			// description and tooltip at the Values step, before this class handles its own
			// fields.
			base.RestoreFromCoolBarsItemSnapshot (__snapshot, step);


			CoolBarsItemSnapshot _snapshot = (CoolBarsItemSnapshot)__snapshot;
			
			if(step == SnapshotRestoreStep.Init)
			{
				Category = null;
                Behavior = null;

				ImageIndex = -1;
				Shortcut = Shortcut.None;
				AlwaysShowText = false;
				AlwaysShowImage = false;
				return;
			}

			Snapshot snapshot = (Snapshot)_snapshot;
			// A null snapshot leaves the Values and References steps with nothing to apply.
			if(snapshot == null) return;

			if(step == SnapshotRestoreStep.Values)
			{
				ImageIndex = snapshot.imageIndex;
				Shortcut = snapshot.shortcut;
				AlwaysShowText = snapshot.alwaysShowText;
				AlwaysShowImage = snapshot.alwaysShowImage;
				return;
			}

			// Restore step references
			if(step == SnapshotRestoreStep.References)
			{
				
				// Find is given the saved Guid. A reference that was saved from a null value, or
				// from a value that is not an ICoolBarsItem, was stored as Guid.Empty.
				Category = (IBarItemCategory)((ISearchable)BarManager.BarItemCategories).Find(snapshot.category);
				Behavior = (IBehavior)((ISearchable)BarManager.Behaviors).Find(snapshot.behavior);
				
				return;
			}
		}

		[Serializable]
		internal class Snapshot : CoolBarsUIComponent.Snapshot
		{
			public Guid behavior;
			public Guid skin;
			public Guid category;

			public int imageIndex;
			public Shortcut shortcut;
			public bool alwaysShowText;
			public bool alwaysShowImage;

			public Snapshot(IBarItem item) : base(item)
			{
				behavior = CoolBarsItemSnapshot.MakeCoolBarsItemReference(item.Behavior);
				skin = CoolBarsItemSnapshot.MakeCoolBarsItemReference(item.Skin);
				category = CoolBarsItemSnapshot.MakeCoolBarsItemReference(item.Category);

				imageIndex = item.ImageIndex;
				shortcut = item.Shortcut;
				alwaysShowText = item.AlwaysShowText;
				alwaysShowImage = item.AlwaysShowImage;
			}
		}
		#endregion

		public BarItem(string name, IBarManager owner, PropertyInfo ownerCollection) : base(name, owner, ownerCollection)
		{
		}

		/// <summary>
		/// CoolBarsItemSnapshot.Restore looks for this parameterless constructor. It registers the
		/// item under the manager's BarItems property, which it finds by reflection.
		/// </summary>
		public BarItem() : base(null, null, typeof(IBarManager).GetProperty("BarItems"))
		{
		}

		public virtual Control[] CreateControl(Control bar, IBarItem topInterface)
		{
			Control [] ctrl = new Control [1];
			// The bar passed in is cast to BarControl. The bar's skin builds one control, and
			// overrides may return more than one.
			ctrl[0] = ((BarControl)bar).Bar.BarSkin.CreateBarItemControl(bar, topInterface);
			return ctrl; 
		}

		public virtual void OnControlDisposed(Control ctrl)
		{
			return;
		}

		protected override void OnClick()
		{
			// The bars are told first, and they are told even in design or customize mode, because
			// only the base call checks those modes.
			if(BarManager != null)
				foreach(IBar bar in BarManager.Bars)
					if(((IList)bar.BarItems).Contains(this))
						bar.OnItemClick(this);
			base.OnClick ();
		}
	}
	#endregion
}
