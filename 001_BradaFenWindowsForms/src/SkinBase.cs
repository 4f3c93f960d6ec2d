using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace BradaFen.Windows.Forms
{
	/// <summary>
	/// A skin: the factories of the bar and container parts for each kind of bar. Each skin keeps a
	/// fixed Guid, so snapshots find it again.
	/// </summary>
	[ToolboxItem(false)]
	[DesignTimeVisible(false)]
	public abstract class SkinBase : CoolBarsComponent, ISkin
	{
		protected SkinBase(Guid guid) : base(null, null, typeof(IBarManager).GetProperty("Skins"))
		{
			CoolBarsItem.Guid = guid;
		}

		public abstract IBarContainerSkin FloatingBarContainer { get; }
		public abstract IBarContainerSkin PopupBarContainer { get; }
		public abstract IBarSkin MenuBar { get; }
		public abstract IBarSkin ToolBar { get; }
		public abstract IBarSkin PopupBar { get; }

		public virtual Image GetDefaultImage(string index)
		{
			return null;
		}

		/// <summary>
		/// The drop shadow of a popup: a dark window just below and right of the target, behind it.
		/// It goes when the target hides or goes.
		/// </summary>
		public virtual Control CreateShadowWindow(Control target)
		{
			return new ShadowWindow(target);
		}

		[Browsable(false)]
		public bool Active
		{
			get { return BarManager != null && BarManager.Skin == this; }
			set { if(value) BarManager.Skin = this; }
		}

		[Browsable(false)]
		public bool Default
		{
			get { return BarManager != null && BarManager.DefaultSkin == this; }
			set { if(value) BarManager.DefaultSkin = this; }
		}

		[Browsable(false)]
		public virtual Size DefaultItemImageSize
		{
			get { return new Size(16, 16); }
		}

		protected override object MakeCoolBarsItemSnapshot()
		{
			return new Snapshot(this);
		}

		[Serializable]
		internal class Snapshot : CoolBarsItemSnapshot
		{
			public Snapshot(ISkin skin) : base(skin)
			{
			}
		}

		private class ShadowWindow : Control
		{
			private Control target;

			public ShadowWindow(Control target)
			{
				this.target = target;
				Visible = false;
				SetTopLevel(true);
				BackColor = SystemColors.ControlDark;
				Bounds = new Rectangle(target.Left + 4, target.Top + 4, target.Width, target.Height);
				target.Disposed += new EventHandler(OnTargetGone);
				target.VisibleChanged += new EventHandler(OnTargetGone);
				Visible = true;
				target.BringToFront();
			}

			protected override CreateParams CreateParams
			{
				get
				{
					CreateParams cp = base.CreateParams;
					cp.Style = unchecked((int)0x80000000); // WS_POPUP
					cp.ExStyle |= 0x08000088; // WS_EX_NOACTIVATE | WS_EX_TOOLWINDOW | WS_EX_TOPMOST
					return cp;
				}
			}

			private void OnTargetGone(object sender, EventArgs e)
			{
				if(!target.Visible || target.IsDisposed)
					Dispose();
			}

			protected override void Dispose(bool disposing)
			{
				if(disposing)
				{
					target.Disposed -= new EventHandler(OnTargetGone);
					target.VisibleChanged -= new EventHandler(OnTargetGone);
				}
				base.Dispose(disposing);
			}
		}
	}
}
