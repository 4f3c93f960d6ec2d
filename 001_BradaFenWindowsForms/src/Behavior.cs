using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace BradaFen.Windows.Forms
{
	/// <summary>
	/// How a kind of bar is built: which part of the skin draws it, which extra controls (grip,
	/// customize button) it gets, and whether its items take part in keyboard navigation. Each
	/// behaviour keeps a fixed Guid, so snapshots and items find it again.
	/// </summary>
	[ToolboxItem(false)]
	[DesignTimeVisible(false)]
	public abstract class Behavior : CoolBarsComponent, IBehavior
	{
		protected Behavior(Guid guid) : base(null, null, typeof(IBarManager).GetProperty("Behaviors"))
		{
			CoolBarsItem.Guid = guid;
		}

		public abstract bool CanControlUIChain { get; }

		public abstract IBarSkin ExtractBarSkin(ISkin skin);

		public virtual Control CreateBarControl(IBar bar)
		{
			return ExtractBarSkin(bar.Skin).CreateBarControl(bar);
		}

		/// <summary>The grip of a docked bar that can be moved.</summary>
		public virtual Control CreateCaptionControl(Control bar)
		{
			BarControl control = (BarControl)bar;
			if(control.Bar.Floating || control.Bar.Fixed)
				return null;
			return control.Skin.CreateBarDragControl(bar);
		}

		public virtual Control CreateCustomizeControl(Control bar)
		{
			return null;
		}

		public virtual Control[] CreateBarItemControl(Control bar, IBarItem item)
		{
			return item.CreateControl(bar, item);
		}

		protected override object MakeCoolBarsItemSnapshot()
		{
			return new Snapshot(this);
		}

		[Serializable]
		internal class Snapshot : CoolBarsItemSnapshot
		{
			public Snapshot(IBehavior behavior) : base(behavior)
			{
			}
		}
	}

	public class PopupBarBehavior : Behavior, IBarBehavior
	{
		public PopupBarBehavior() : base(new Guid("{5A2B1C61-3E0F-4C0B-9C1E-6B0F3A7D2E11}"))
		{
		}

		public override bool CanControlUIChain
		{
			get { return true; }
		}

		public override IBarSkin ExtractBarSkin(ISkin skin)
		{
			return skin.PopupBar;
		}

		public override Control CreateCaptionControl(Control bar)
		{
			return null;
		}
	}

	public class ToolBarBehavior : Behavior, IBarBehavior
	{
		public ToolBarBehavior() : base(new Guid("{9E4D7F02-8B3A-4F5D-A1C6-2D8E5B9C0F32}"))
		{
		}

		public override bool CanControlUIChain
		{
			get { return false; }
		}

		public override IBarSkin ExtractBarSkin(ISkin skin)
		{
			return skin.ToolBar;
		}

		/// <summary>The overflow button of a toolbar that keeps one row.</summary>
		public override Control CreateCustomizeControl(Control bar)
		{
			BarControl control = (BarControl)bar;
			if(control.Multiline)
				return null;
			return control.Skin.CreateCustomizeControl(bar);
		}
	}

	public class MenuBarBehavior : Behavior, IBarBehavior
	{
		public MenuBarBehavior() : base(new Guid("{C3F8A915-6D2E-4B7A-8E40-1F9B6C3D5A53}"))
		{
		}

		public override bool CanControlUIChain
		{
			get { return true; }
		}

		public override IBarSkin ExtractBarSkin(ISkin skin)
		{
			return skin.MenuBar;
		}
	}
}
