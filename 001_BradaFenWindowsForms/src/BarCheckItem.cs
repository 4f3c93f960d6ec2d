/*
 * Keeps a bar item's checked/unchecked state, flips it on each click outside design and customize
 * mode, and raises a property-changed notification only when the value really changes. The state
 * also goes into the item's snapshot under the key "IBarCheckItem.Checked" in the snapshot's
 * extensions dictionary. Restoring runs in steps: the Clearance step resets the state to false,
 * and the Values step reads the saved value back.
 */
using System;
using System.Collections.Specialized;

namespace BradaFen.Windows.Forms
{
  /// <summary>
  /// A CheckBox in a menu or in a toolbar.
  /// </summary>
  /// <remarks>Has the Checked property that can be true or fales.
  /// Derived from BarItem.
  /// </remarks>
  public class BarCheckItem: BarItem, IBarCheckItem
  {
    public BarCheckItem(string name, IBarManager owner, System.Reflection.PropertyInfo ownerCollection)
      : base(name, owner, ownerCollection)
    { }

    public BarCheckItem()
      : base()
    {}

    /// <summary>
    /// The real checked state. The Checked getter can hide it, so snapshots read it through
    /// GetCheckedValue.
    /// </summary>
    private bool checkedValue = false;

    // Determines the current value of this.checkedValue
    // without calling the Checked property.
    protected internal bool GetCheckedValue()
    {
      return checkedValue;
    }

    public virtual bool Checked {
      get {
        // In customize or design mode the getter always reports true, whatever value is stored.
        if ( (BarManager != null && (BarManager.InCustomizeMode || BarManager.InDesignMode) ))
        {
          return true;
        }

        return checkedValue;
      }
      set {
        // An unchanged value returns early, so no property-changed notification is raised.
        if (checkedValue == value)
        {
          return;
        }

        checkedValue = value;
        OnPropertyChanged(typeof(IBarCheckItem).GetProperty("Checked"));
      }
    }

    protected override void OnClick()
    {
      if (! BarManager.InDesignMode && ! BarManager.InCustomizeMode)
      {
        Checked = ! Checked;
      }
      base.OnClick ();
    }

    protected override object MakeCoolBarsItemSnapshot()
    {
      CoolBarsItemSnapshot snapshot = (CoolBarsItemSnapshot) base.MakeCoolBarsItemSnapshot();
      
      if(snapshot.extensions == null)
      {
        snapshot.extensions = new ListDictionary();
      }

      snapshot.extensions.Add("IBarCheckItem.Checked", GetCheckedValue());

      return snapshot;
    }

    protected override void RestoreFromCoolBarsItemSnapshot(object __snapshot, SnapshotRestoreStep step)
    {
      base.RestoreFromCoolBarsItemSnapshot(__snapshot, step);
      CoolBarsItemSnapshot snapshot = (CoolBarsItemSnapshot) __snapshot;

      // Clearance resets the state before the null-snapshot check, so it runs even when no
      // snapshot is given.
      if (step == SnapshotRestoreStep.Clearance)
      {
        Checked = false;
        return;
      }

      if (snapshot == null)
      {
        return;
      }

      if (step == SnapshotRestoreStep.Values)
      {
        if(snapshot.extensions != null && snapshot.extensions.Contains("IBarCheckItem.Checked"))
        {
          // Assigning through Checked raises the change notification only if the restored value
          // differs.
          Checked = (bool)snapshot.extensions["IBarCheckItem.Checked"];
        }
      }
    }
  }
}
