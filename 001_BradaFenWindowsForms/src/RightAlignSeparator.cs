using System;
using System.Windows.Forms;

namespace BradaFen.Windows.Forms
{
	/// <summary>
	/// Built-in item that pushes the items after it to the far end of the bar. It shows only while
	/// customizing; like Separator, every instance of it shares one identity.
	/// </summary>
	public class RightAlignSeparator : BarItem
	{
		public static readonly Guid predefinedGuid = new Guid("{0B6E2C7A-41D5-4F0E-9A3B-7C2D8E1F4A65}");

		protected internal RightAlignSeparator()
		{
			CoolBarsItem.Guid = predefinedGuid;
			Name = "__DefaultRightAlignSeparator";
			Label = CoolBarsCore.GetString("RightAlignSeparator");
			UIVisible = false;
			Disabled = true;
		}

		public override Control[] CreateControl(Control bar, IBarItem topInterface)
		{
			return new Control[] { ((BarControl)bar).Bar.BarSkin.CreateRASeparator(bar, topInterface) };
		}
	}

	/// <summary>The right-align separator put in front of the merged MDI buttons.</summary>
	internal class MergedRightAlignSeparator : RightAlignSeparator, IMergedItem
	{
		public MergedRightAlignSeparator()
		{
			CoolBarsItem.Guid = Guid.NewGuid();
			Name = null;
		}

		protected override object MakeCoolBarsItemSnapshot()
		{
			return null;
		}
	}
}
