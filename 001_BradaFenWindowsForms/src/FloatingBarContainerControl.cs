/*
 * Hosts a single floating bar in a borderless top-level popup window that is registered in
 * WINAPI.TopLevels while its handle exists. The first BarControl added places the window from the
 * bar's FloatingBounds, and LayoutBars then sizes it. Any later move is written back to those
 * bounds. Border sizing runs as StartSizing, then OnMouseMove for each step. It ends when the
 * manager's input focus is released on mouse-up or Escape, and OnLostFocus clears the sizing
 * state.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;

namespace BradaFen.Windows.Forms
{
	/// <summary>
	/// Top-level tool window of a floating bar, with the skin's caption and borders. It takes its
	/// place and width from the bar's FloatingBounds and keeps them in step when it moves or is
	/// sized by a border; while sizing it holds the manager's input focus.
	/// </summary>
	internal class FloatingBarContainerControl : Control, IBarContainer, IInputHandler
	{
		private BarContainerControlCore core;
		/// <summary>
		/// This is a reentrancy guard, because LayoutBars sets Size and Location itself. While it
		/// is set, OnLocationChanged does not write FloatingBounds.
		/// </summary>
		private bool inLayout = false;
		/// <summary>
		/// The edge being dragged, or None when no sizing is in progress.
		/// </summary>
		private DockStyle sizing = DockStyle.None;
		private Point sizingStart;
		/// <summary>
		/// Every sizing step is measured against these start values (a screen point and the window
		/// bounds), not against the previous step.
		/// </summary>
		private Rectangle sizingBounds;
		private bool inputCapture = false;

		public FloatingBarContainerControl()
		{
			core = new BarContainerControlCore(this);
			core.CaptionChanged += new EventHandler(OnCoreCaptionChanged);
			// The window stays hidden until OnControlAdded has positioned it for its first bar.
			Visible = false;
			SetStyle(ControlStyles.Selectable, false);
			SetTopLevel(true);
		}

		protected override void Dispose(bool disposing)
		{
			if(disposing)
				core.ReleaseEvents();
			base.Dispose(disposing);
		}

		protected override CreateParams CreateParams
		{
			get
			{
				CreateParams cp = base.CreateParams;
				cp.Style = unchecked((int)0x80000000); // WS_POPUP
				cp.ExStyle |= 0x08000080; // WS_EX_NOACTIVATE | WS_EX_TOOLWINDOW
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
			get { return BarManager.Skin.FloatingBarContainer; }
		}

		private IBar Bar
		{
			// Only the first bar control is used; any further one is ignored for layout and
			// bounds.
			get { return core.Bars.Count == 0 ? null : ((BarControl)core.Bars[0]).Bar; }
		}

		protected override void OnControlAdded(ControlEventArgs e)
		{
			base.OnControlAdded(e);
			if(!(e.Control is BarControl) || core.Bars.Count != 1)
				return;
			Rectangle bounds = Bar.FloatingBounds;
			// With no saved bounds, the window is placed 100 pixels right of and below the main
			// form. The empty size leaves the width to the bar's own layout.
			if(bounds.IsEmpty && BarManager.MainForm != null)
				bounds = new Rectangle(BarManager.MainForm.Location + new Size(100, 100), Size.Empty);
			Location = bounds.Location;
			// The saved width is for the whole window, so the skin's non-bar width is subtracted
			// to get the bar's width.
			if(bounds.Width > 0)
				e.Control.Width = bounds.Width - Skin.NonBarItemsSize(this).Width;
			LayoutBars();
			Visible = true;
		}

		/// <summary>Wraps the bar to the container's width and sizes the container to it.</summary>
		public void LayoutBars()
		{
			if(inLayout || core.Bars.Count == 0)
				return;
			inLayout = true;
			try
			{
				BarControl bar = (BarControl)core.Bars[0];
				IBarContainerSkin skin = Skin;
				bar.Location = new Point(skin.NonBarItemsLeftMargin(this), skin.NonBarItemsTopMargin(this));
				bar.LayoutItems();
				// The window is never narrower than the skin's minimum width, even if the bar is
				// narrower.
				Size = new Size(Math.Max(bar.Width + skin.NonBarItemsSize(this).Width, skin.NonBarItemsMinimumWidth(this)), bar.Height + skin.NonBarItemsSize(this).Height);
				skin.LayoutNonBarControls(this);
				// The bar is placed again after the skin lays out its caption and borders, and the
				// height is then recomputed from the bar's bottom edge.
				bar.Location = new Point(skin.NonBarItemsLeftMargin(this), skin.NonBarItemsTopMargin(this));
				Height = bar.Bottom + skin.NonBarItemsBottomMargin(this);
			}
			finally
			{
				inLayout = false;
			}
			// Saved after the guard is cleared, so the final bounds are stored once per layout.
			Bar.FloatingBounds = Bounds;
			Invalidate(true);
		}

		protected override void OnLocationChanged(EventArgs e)
		{
			base.OnLocationChanged(e);
			if(Bar != null && !inLayout)
				Bar.FloatingBounds = Bounds;
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			base.OnPaint(e);
			Skin.PaintNonBarItems(this, e);
		}

		public new void UpdateZOrder()
		{
			BringToFront();
		}

		/// <summary>
		/// Sizing by the border on that edge: the bar wraps to the width the pointer gives, or for
		/// a height, to as many rows as fit in it; the opposite edge stays in place.
		/// </summary>
		public void StartSizing(DockStyle edge)
		{
			sizing = edge;
			sizingStart = Control.MousePosition;
			sizingBounds = Bounds;
			InputCapture = true;
		}

		public void OnMouseMove(Point p)
		{
			if(sizing == DockStyle.None || core.Bars.Count == 0)
				return;
			BarControl bar = (BarControl)core.Bars[0];
			// The pointer's movement in screen coordinates since StartSizing.
			Point d = PointToScreen(p) - (Size)sizingStart;
			int width;
			if(sizing == DockStyle.Left || sizing == DockStyle.Right)
				width = sizingBounds.Width + (sizing == DockStyle.Right ? d.X : -d.X) - Skin.NonBarItemsSize(this).Width;
			else
			{
				int height = sizingBounds.Height + (sizing == DockStyle.Bottom ? d.Y : -d.Y) - Skin.NonBarItemsSize(this).Height;
				// The rows that fit divide the widest single-row width. For example,
				// MaxWidthNeeded 300, RowHeight 24 and height 50 give 50/24 = 2 rows, so the width
				// is 150 plus the bar's non-item width. Both Math.Max calls avoid division by
				// zero.
				width = bar.MaxWidthNeeded / Math.Max(1, height / Math.Max(1, bar.RowHeight)) + bar.Skin.NonItemsSize(bar).Width;
			}
			// The width is clamped between the bar's narrowest and widest layouts. If it equals
			// the current width, nothing is redone.
			width = Math.Max(bar.MinWidthNeeded, Math.Min(bar.MaxWidthNeeded, width));
			if(width == bar.Width)
				return;
			bar.Width = width;
			LayoutBars();
			// For the left or top edge, the window is moved so that its right or bottom edge stays
			// where it was when sizing started.
			if(sizing == DockStyle.Left)
				Left = sizingBounds.Right - Width;
			if(sizing == DockStyle.Top)
				Top = sizingBounds.Bottom - Height;
		}

		public void OnMouseUp(Point p)
		{
			// Releasing the input focus ends the sizing drag; the sizing fields are cleared in
			// OnLostFocus.
			if(InputFocused)
				BarManager.InputFocus = null;
		}

		public void OnKeystroke(IntPtr vkCode)
		{
			if(vkCode.ToInt32() == (int)Keys.Escape && InputFocused)
				BarManager.InputFocus = null;
		}

		public void OnLostFocus()
		{
			sizing = DockStyle.None;
			inputCapture = false;
		}

		public bool InputCapture
		{
			get { return inputCapture; }
			set
			{
				if(value)
					FocusInput();
				// Capture is on only when the focus was actually taken.
				inputCapture = value && InputFocused;
			}
		}

		public void FocusInput()
		{
			BarManager.InputFocus = this;
		}

		public bool InputFocused
		{
			get { return BarManager.InputFocus == this; }
		}

		public ICoolBarsUIItem CoolBarsItem
		{
			get { return Bar; }
		}

		public object DesignTimeComponent
		{
			get { return null; }
		}

		public bool CanControlUIChain
		{
			get { return false; }
		}

		public void OnMouseEnter() {}
		public void OnMouseLeave() {}
		public void OnMouseDown(Point p) {}
		public void OnRMouseDown(Point p) {}
		public void OnRMouseUp(Point p) {}
		public void OnMMouseDown(Point p) {}
		public void OnMMouseUp(Point p) {}
		public void OnGotInputFocus() {}

		#region IBarContainer
		/// <summary>The skin's caption and borders are added once the manager is known.</summary>
		public IBarManager BarManager
		{
			get { return core.BarManager; }
			set
			{
				// Skin reads through BarManager, so the manager must be set before the skin builds
				// the caption and border controls.
				core.BarManager = value;
				BackColor = SystemColors.Control;
				Skin.InitializeNonBarControls(this);
			}
		}

		public Control Control
		{
			get { return this; }
		}

		Control IBarContainer.Parent
		{
			get { return Parent; }
			set { Parent = value; }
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
