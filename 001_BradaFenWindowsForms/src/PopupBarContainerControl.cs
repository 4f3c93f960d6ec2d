using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;

namespace BradaFen.Windows.Forms
{
	/// <summary>
	/// Top-level window of a popup bar: sized to the bar and the skin's borders, placed below or
	/// beside its owner item (or at a point), shown without taking the activation.
	/// </summary>
	internal class PopupBarContainerControl : Control, IBarContainer
	{
		private BarContainerControlCore core;
		private Control owner = null;
		private bool reverseLocation = false;
		private EventHandler UIChainChangedHandler;

		public PopupBarContainerControl()
		{
			core = new BarContainerControlCore(this);
			core.CaptionChanged += new EventHandler(OnCoreCaptionChanged);
			Visible = false;
			SetStyle(ControlStyles.Selectable, false);
			SetTopLevel(true);
			CoolBarsCore.UIChainChanged += UIChainChangedHandler = new EventHandler(OnUIChainChanged);
		}

		protected override void Dispose(bool disposing)
		{
			if(disposing)
			{
				CoolBarsCore.UIChainChanged -= UIChainChangedHandler;
				core.ReleaseEvents();
			}
			base.Dispose(disposing);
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

		protected override void OnHandleCreated(EventArgs e)
		{
			base.OnHandleCreated(e);
			WINAPI.TopLevels.Add(this);
		}

		protected override void OnHandleDestroyed(EventArgs e)
		{
			WINAPI.TopLevels.Remove(this);
			base.OnHandleDestroyed(e);
		}

		private IBarContainerSkin Skin
		{
			get { return ((BarControl)core.Bars[0]).SkinRoot.PopupBarContainer; }
		}

		protected override void OnControlAdded(ControlEventArgs e)
		{
			base.OnControlAdded(e);
			if(!(e.Control is BarControl) || core.Bars.Count != 1)
				return;
			BackColor = e.Control.BackColor;
			Skin.InitializeNonBarControls(this);
			LayoutBars();
			Visible = true;
		}

		/// <summary>A popup opened at a point closes when the input focus leaves it.</summary>
		private void OnUIChainChanged(object sender, EventArgs e)
		{
			if(owner != null || core.Bars.Count == 0)
				return;
			CoolBarsControlBase c = CoolBarsCore.DefaultManager.InputFocus as CoolBarsControlBase;
			while(c != null && c.UIParent != null)
				c = c.UIParent;
			if(c != core.Bars[0])
				Dispose();
		}

		public void LayoutBars()
		{
			if(core.Bars.Count == 0)
				return;
			BarControl bar = (BarControl)core.Bars[0];
			IBarContainerSkin skin = Skin;
			bar.Location = new Point(skin.NonBarItemsLeftMargin(this), skin.NonBarItemsTopMargin(this));
			Size = bar.Size + skin.NonBarItemsSize(this);
			skin.LayoutNonBarControls(this);
			BarItemControl item = owner as BarItemControl;
			if(owner == null)
				Location = Fit(new Rectangle(Location, Size), new Rectangle(Location, Size.Empty), false);
			else if(item == null || item.BarControl == null || item.BarControl.BarItemsLayout == BarItemsLayout.Horizontal)
				Location = CalcFLHLocation(owner);
			else
				Location = CalcFLVLocation(owner);
			Invalidate(true);
		}

		/// <summary>Below the owner (above it when there is no room below), on the screen.</summary>
		protected virtual Point CalcFLHLocation(Control parent)
		{
			Rectangle r = parent.RectangleToScreen(parent.ClientRectangle);
			return Fit(new Rectangle(ReverseLocation ? r.Right - Width : r.Left, r.Bottom - 1, Width, Height), r, false);
		}

		/// <summary>Right of the owner (left of it when there is no room), on the screen.</summary>
		protected virtual Point CalcFLVLocation(Control parent)
		{
			Rectangle r = parent.RectangleToScreen(parent.ClientRectangle);
			return Fit(new Rectangle(r.Right - 1, ReverseLocation ? r.Bottom - Height : r.Top, Width, Height), r, true);
		}

		/// <summary>
		/// Moves the popup onto the working area; if it overflows across the owner's side, it goes
		/// to the other side of the owner.
		/// </summary>
		private static Point Fit(Rectangle popup, Rectangle owner, bool beside)
		{
			Rectangle screen = Screen.GetWorkingArea(owner);
			if(!beside && popup.Bottom > screen.Bottom && owner.Top - popup.Height >= screen.Top)
				popup.Y = owner.Top - popup.Height + (owner.Height > 0 ? 1 : 0);
			if(beside && popup.Right > screen.Right && owner.Left - popup.Width >= screen.Left)
				popup.X = owner.Left - popup.Width + 1;
			popup.X = Math.Max(screen.Left, Math.Min(popup.X, screen.Right - popup.Width));
			popup.Y = Math.Max(screen.Top, Math.Min(popup.Y, screen.Bottom - popup.Height));
			return popup.Location;
		}

		public bool ReverseLocation
		{
			get { return reverseLocation; }
			set { reverseLocation = value; }
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			base.OnPaint(e);
			if(core.Bars.Count > 0)
				Skin.PaintNonBarItems(this, e);
		}

		#region IBarContainer
		public IBarManager BarManager
		{
			get { return core.BarManager; }
			set { core.BarManager = value; }
		}

		public Control Control
		{
			get { return this; }
		}

		/// <summary>The item control the popup belongs to, null for a popup opened at a point.</summary>
		Control IBarContainer.Parent
		{
			get { return owner; }
			set { owner = value; }
		}

		public string Caption
		{
			get { return core.Caption; }
		}

		public event EventHandler CaptionChanged;

		private void OnCoreCaptionChanged(object sender, EventArgs e)
		{
			if(CaptionChanged != null)
				CaptionChanged(this, e);
		}

		public IList BarControls
		{
			get { return core.Bars; }
		}

		public void UpdateLayoutDomination(IBar dominant)
		{
		}
		#endregion
	}
}
