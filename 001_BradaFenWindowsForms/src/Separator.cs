/*
 * Defines a predefined bar item with a fixed Guid and name, a label from CoolBarsCore's string
 * table, hidden UI and a disabled state. Its controls come from the bar's skin, except inside the
 * customize commands bar. After every snapshot restore step the label is set again, so a snapshot
 * cannot replace it.
 */
using System;
using System.Windows.Forms;

namespace BradaFen.Windows.Forms
{
  public class Separator : BarItem
  {
    public static readonly Guid predefinedGuid = new Guid("{73855E19-8F85-41f1-AB2C-5638B84AB5A0}");

    protected internal Separator()
      : base()
    {
      CoolBarsItem.Guid = predefinedGuid;
      Name = "__DefaultSeparator";

      Label = CoolBarsCore.GetString("Separator");
      UIVisible = false;
      Disabled = true;
    }

    public override Control[] CreateControl(Control bar, IBarItem topInterface)
    {
      // Inside the customize commands bar, the base control is used instead of the skin's
      // separator.
      if (((BarControl)bar).Bar is CustomizeForm.CommandsBar)
      {
        // this single void control doesn't allow droping in the customization bar's container.
        return base.CreateControl(bar, topInterface);
      }

      return new Control[] { ((BarControl)bar).Bar.BarSkin.CreateSeparator(bar, topInterface) };
    }

    public override string TooltipText
    {
      // The getter always goes through GetTooltipText, while the setter passes the value on to the
      // base.
      get { return GetTooltipText(); }
      set { base.TooltipText = value; }
    }

    protected override void RestoreFromCoolBarsItemSnapshot(object _snapshot, SnapshotRestoreStep step)
    {
      base.RestoreFromCoolBarsItemSnapshot(_snapshot, step);

      // Runs after every restore step, so the label always comes back from the string table.
      Label = CoolBarsCore.GetString("Separator");
    }
  }
}
