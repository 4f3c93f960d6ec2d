using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;

namespace BradaFen.Windows.Forms
{
	/// <summary>
	/// Top-level tool window of a floating bar, with the skin's caption and borders. It takes its
	/// place and width from the bar's FloatingBounds and keeps them in step when it moves.
	/// </summary>
	internal class FloatingBarContainerControl : Control, IBarContainer
	{
		private BarContainerControlCore core;
		private bool inLayout = false;

		public FloatingBarContainerControl()
		{
			core = new BarContainerControlCore(this);
			core.CaptionChanged += new EventHandler(OnCoreCaptionChanged);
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
			get { return core.Bars.Count == 0 ? null : ((BarControl)core.Bars[0]).Bar; }
		}

		protected override void OnControlAdded(ControlEventArgs e)
		{
			base.OnControlAdded(e);
			if(!(e.Control is BarControl) || core.Bars.Count != 1)
				return;
			Rectangle bounds = Bar.FloatingBounds;
			if(bounds.IsEmpty && BarManager.MainForm != null)
				bounds = new Rectangle(BarManager.MainForm.Location + new Size(100, 100), Size.Empty);
			Location = bounds.Location;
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
				Size = new Size(Math.Max(bar.Width + skin.NonBarItemsSize(this).Width, skin.NonBarItemsMinimumWidth(this)), bar.Height + skin.NonBarItemsSize(this).Height);
				skin.LayoutNonBarControls(this);
				bar.Location = new Point(skin.NonBarItemsLeftMargin(this), skin.NonBarItemsTopMargin(this));
				Height = bar.Bottom + skin.NonBarItemsBottomMargin(this);
			}
			finally
			{
				inLayout = false;
			}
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

		/// <summary>Sizing by the border on that edge.</summary>
		public void StartSizing(DockStyle edge)
		{
		}

		#region IBarContainer
		/// <summary>The skin's caption and borders are added once the manager is known.</summary>
		public IBarManager BarManager
		{
			get { return core.BarManager; }
			set
			{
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
