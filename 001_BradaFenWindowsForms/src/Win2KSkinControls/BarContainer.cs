/*
 * Builds the title strip of a floating bar window in the Win2K skin: a bold caption with square
 * close and customize buttons at its right end. Two base classes follow the control's current
 * parent and rerun OnParentSizeChanged whenever that parent resizes, so subclasses lay themselves
 * out against it. The header takes its text from the container's caption, and it adds its buttons
 * once, when the first BarControl joins the container. The close button hides every bar in the
 * container, and double-clicking the caption docks the bar.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Imaging;

namespace BradaFen.Windows.Forms.Win2KSkinControls
{
	/// <summary>
	/// Drag handle whose BarControl is the first bar control in its parent container, or null when
	/// that container holds none.
	/// </summary>
	internal class Win2KBarContainerDragControlBase : BarDragControl
	{
		public Win2KBarContainerDragControlBase()
			: base() {
			ParentSizeChangedHandler = new EventHandler(OnParentSizeChangedEvent);
		}

		private EventHandler ParentSizeChangedHandler;

		protected IBarContainer BarContainer {
			get {
				return (IBarContainer)Parent;
			}
		}

		public override BarControl BarControl {
			get {
				if (BarContainer.BarControls.Count == 0)
					return null;
				return (BarControl)BarContainer.BarControls[0];
			}
		}

		private Control prevParent = null;

		/// <summary>
		/// Unhooking here stops the parent's SizeChanged from keeping a reference to this disposed
		/// control.
		/// </summary>
		protected override void Dispose(bool disposing) {
			if (disposing && prevParent != null) {
				prevParent.SizeChanged -= ParentSizeChangedHandler;
				prevParent = null;
			}

			base.Dispose(disposing);
		}

		/// <summary>
		/// The handler leaves the old parent before the base call and joins the new one afterwards.
		/// It is then invoked once at once, so layout matches the new parent without waiting for a
		/// resize.
		/// </summary>
		protected override void OnParentChanged(EventArgs e) {
			if (prevParent != null) {
				prevParent.SizeChanged -= ParentSizeChangedHandler;
			}
			base.OnParentChanged(e);

			prevParent = Parent;
			if (prevParent != null) {
				prevParent.SizeChanged += ParentSizeChangedHandler;
				OnParentSizeChangedEvent(prevParent, EventArgs.Empty);
			}
		}

		void OnParentSizeChangedEvent(object sender, EventArgs e) {
			// Drops events from a parent this control no longer belongs to.
			if (sender != Parent)
				return;
			OnParentSizeChanged();
		}

		protected virtual void OnParentSizeChanged() {

		}
	}

	/// <summary>
	/// Plain-control twin of the drag base above, with the same parent tracking and resize
	/// callback.
	/// </summary>
	internal class Win2KBarContainerControlBase : Control
	{
		public Win2KBarContainerControlBase() {
			this.ParentSizeChangedHandler = new EventHandler(OnParentSizeChangedEvent);
		}

		private EventHandler ParentSizeChangedHandler;

		private Control prevParent = null;

		protected override void Dispose(bool disposing) {
			if (disposing && prevParent != null) {
				prevParent.SizeChanged -= ParentSizeChangedHandler;
				prevParent = null;
			}

			base.Dispose(disposing);
		}

		protected override void OnParentChanged(EventArgs e) {
			if (prevParent != null) {
				prevParent.SizeChanged -= ParentSizeChangedHandler;
			}
			base.OnParentChanged(e);

			prevParent = Parent;
			if (prevParent != null) {
				prevParent.SizeChanged += ParentSizeChangedHandler;
				OnParentSizeChangedEvent(prevParent, EventArgs.Empty);
			}
		}

		void OnParentSizeChangedEvent(object sender, EventArgs e) {
			if (sender != Parent)
				return;
			OnParentSizeChanged();
		}

		protected virtual void OnParentSizeChanged() {

		}
	}

	internal class Win2KFloatingBarContainerHeader : Win2KBarContainerDragControlBase
	{
		private IBarContainer container;
		private Label caption;

		public Win2KFloatingBarContainerHeader(IBarContainer container) {
			this.container = container;
			this.container.CaptionChanged += new EventHandler(OnContainerCaptionChanged);

			this.InitializeComponent();
		}

		void OnContainerCaptionChanged(object sender, EventArgs e) {
			this.caption.Text = container.Caption;
		}

		/// <summary>
		/// Starts as a zero-width strip 11 pixels high, inset 3 pixels from the parent's top-left
		/// corner. OnParentSizeChanged then supplies the width.
		/// </summary>
		private void InitializeComponent() {
			this.caption = new Label();
			this.caption.DoubleClick += new EventHandler(OnCaptionDoubleclick);
			this.SuspendLayout();
			this.caption.ForeColor = Win2KSkin.Colors.FloatingBarContainerCaptionText;
			this.caption.Font = new Font(this.Font, FontStyle.Bold);
			this.caption.Location = new Point(0, 0);
			this.caption.Name = "caption";
			this.caption.TabIndex = 0;
			this.caption.Text = container.Caption;
			this.caption.Controls.Add(this.closeButton);
			this.BackColor = Win2KSkin.Colors.FloatingBarContainerCaption;
			this.Controls.AddRange(new Control[] { this.caption });
			this.ResumeLayout(false);
			this.Bounds = new Rectangle(3, 3, 0, 11);
		}

		/// <summary>
		/// Double-clicking the caption docks the bar again.
		/// </summary>
		protected void OnCaptionDoubleclick(object sender, EventArgs e) {
			this.BarControl.Bar.Floating = false;
		}

		private CloseButton closeButton = null;
		private CustomizeButton customizeButton = null;
		private Control watchedParent = null;

		protected override void OnParentChanged(EventArgs e) {
			base.OnParentChanged(e);

			if (watchedParent != null)
				watchedParent.ControlAdded -= new ControlEventHandler(OnParentControlAdded);
			watchedParent = Parent;
			if (Parent != null) {
				Parent.ControlAdded += new ControlEventHandler(OnParentControlAdded);
			}
		}

		/// <summary>
		/// Buttons are created for the first BarControl only, and the null checks skip later
		/// additions. A Mondatory bar gets no close button, and a manager with DisableCustomization
		/// gets no customize button. If both rules apply, both fields stay null and the method runs
		/// again for the next control added.
		/// </summary>
		void OnParentControlAdded(object sender, ControlEventArgs e) {
			// Repeated invocation preventer
			if (customizeButton != null || closeButton != null)
				return;

			BarControl barControl = e.Control as BarControl;

			if (barControl == null)
				return;

			if (!barControl.Bar.Mondatory) {
				closeButton = new CloseButton();
				this.caption.Controls.Add(closeButton);
			}

			if (!barControl.Bar.BarManager.DisableCustomization) {
				customizeButton = new CustomizeButton(barControl.Bar);
				this.caption.Controls.Add(customizeButton);
			}
		}

		protected override void OnParentSizeChanged() {
			base.OnParentSizeChanged();

			// Keeps the 3-pixel inset on both sides. A parent 200 wide gives a header 194 wide.
			this.Width = Parent.Width - 6;
		}

		protected override void OnSizeChanged(EventArgs e) {
			base.OnSizeChanged(e);

			this.caption.Width = Width;
			this.caption.Height = Height;
		}

		/// <summary>
		/// Caption text size, rounded up, plus 3 pixels and two squares of text height for the
		/// buttons. A 40.2 by 13.1 measure becomes 41 by 14, then 41 + 3 + 28 = 72 wide.
		/// </summary>
		public Size MinimumSize {
			get {
				using (Graphics grfx = caption.CreateGraphics()) {
					SizeF stringSize = grfx.MeasureString(caption.Text, caption.Font);
					Size minSize = new Size((int)Math.Ceiling(stringSize.Width), (int)Math.Ceiling(stringSize.Height));
					minSize.Width += 3;
					minSize.Width += minSize.Height * 2;
					return minSize;
				}
			}
		}

		private class CloseButton : Win2KBarItemControl
		{
			public CloseButton()
				: base(new CloseBarItem()) {
				this.Visible = true;

				this.BarItem.Click += new EventHandler(OnClick);
			}

			/// <summary>
			/// Parent.Parent.Parent climbs from the caption label through the header to the
			/// container. The loop ends only when the container's BarControls is empty, so it
			/// depends on each hidden bar's control leaving the container.
			/// </summary>
			void OnClick(object sender, EventArgs e) {
				if (this.InputFocused) {
					BarManager.InputFocus = null;
				}

				for (IBarContainer container = (IBarContainer)Parent.Parent.Parent; container.BarControls.Count > 0; ) {
					((BarControl)container.BarControls[0]).Bar.Visible = false;
				}
			}

			protected override void Dispose(bool disposing) {
				if (disposing && this.BarItem != null) {
					((IDisposable)this.BarItem).Dispose();
				}

				base.Dispose(disposing);
			}

			protected override Win2KBarItemControlCore CreateCore() {
				return new CloseButtonCore(this);
			}

			/// <summary>
			/// Square button flush with the right edge of the caption, its side equal to the
			/// caption height.
			/// </summary>
			protected override void OnParentSizeChanged() {
				Rectangle rc = Parent.ClientRectangle;

				rc.Offset(rc.Width - rc.Height, 0);
				rc.Width = rc.Height;

				this.Bounds = rc;
			}

			public override bool InCustomizeMode {
				get {
					return false;
				}
			}

			public override CoolBarsControlBase UIParent { get { return null; } }

			public override object DesignTimeComponent { get { return null; } }

			private class CloseButtonCore : Win2KBarItemControlCore
			{
				public CloseButtonCore(CloseButton impl)
					: base(impl) {
				}

				public override Size MinimumSize {
					get {
						return Parent == null ? Size.Empty : new Size(Parent.Height, Parent.Height);
					}
				}

				/// <summary>
				/// The image is centred. Hovering without pressing redraws it with white mapped to
				/// black.
				/// </summary>
				public override void DrawContent(Graphics graphics) {
					Rectangle rc = new Rectangle(Point.Empty, Win2KSkin.Images.CloseFloatingBar.Size);
					rc.Offset((Impl.ClientRectangle.Width - rc.Width) / 2, (Impl.ClientRectangle.Height - rc.Height) / 2);
					if (IsHighlighted && !IsPressed) {
						ImageAttributes attributes = new ImageAttributes();
						ColorMap colorMap = new ColorMap();
						colorMap.OldColor = Color.White;
						colorMap.NewColor = Color.Black;
						attributes.SetRemapTable(new ColorMap[1] { colorMap });
						graphics.DrawImage(Win2KSkin.Images.CloseFloatingBar, rc, 0, 0, rc.Width, rc.Height, GraphicsUnit.Pixel, attributes);
						attributes.Dispose();
					} else
						graphics.DrawImage(Win2KSkin.Images.CloseFloatingBar, rc);
				}
			}

			class CloseBarItem : BarItem
			{
				public CloseBarItem()
					: base() {
					this.Name = "__CloseFloatingBar";
				}

				protected override object MakeCoolBarsItemSnapshot() {
					return null;
				}

				public override bool InDesignMode {
					get {
						return false;
					}
				}

				public override bool InCustomizeMode {
					get {
						return false;
					}
				}
			}

		}

		private class CustomizeButton : Win2KBarCustomizeControl
		{
			public CustomizeButton(IBar bar)
				: base(bar) {
				Visible = true;
			}

			public override BarControl BarControl { get { return (BarControl)((IBar)BarItem).BarControl; } }

			/// <summary>
			/// Escape during a popup loop drops input focus here; every other key goes to the base
			/// handler.
			/// </summary>
			public override void OnKeystroke(IntPtr vkCode) {
				if (vkCode == (IntPtr)Keys.Escape && this.IsInPopupLoop) {
					BarManager.InputFocus = null;
				} else
					base.OnKeystroke(vkCode);
			}

			protected override Win2KBarCustomizeControlCore CreateCore() {
				return new CustomizeButtonCore(this);
			}

			public override CoolBarsControlBase UIParent { get { return null; } }

			/// <summary>
			/// Without a close button (Mondatory bar), this button takes the rightmost square;
			/// otherwise it sits one square to the left of the close button. If the width minus the
			/// image width is odd, the button grows by 1 pixel to the left so the image centres on
			/// whole pixels. For example, a width of 11 and an image 8 wide become a width of 12.
			/// </summary>
			protected override void OnParentSizeChanged() {
				Rectangle rc = Parent.ClientRectangle;

				if (BarControl.Bar.Mondatory) {
					rc.Offset(rc.Width - rc.Height, 0);
					rc.Width = rc.Height;
				} else {
					rc.Offset(rc.Width - rc.Height * 2, 0);
					rc.Width = rc.Height;
				}

				if ((rc.Width - Win2KSkin.Images.CustomizeFloatingBar.Width) % 2 != 0) {
					rc.Width += 1;
					rc.Offset(-1, 0);
				}

				this.Bounds = rc;
			}

			private class CustomizeButtonCore : Win2KBarCustomizeControlCore
			{
				public CustomizeButtonCore(CustomizeButton impl)
					: base(impl) {
				}

				public override Size MinimumSize {
					get {
						return Parent == null ? Size.Empty : new Size(Parent.Height, Parent.Height);
					}
				}

				protected override Color BackColor { get { return Win2KSkin.Colors.BarControlBack; } }

				public override void DrawContent(Graphics graphics) {
					Rectangle rc = new Rectangle(Point.Empty, Win2KSkin.Images.CustomizeFloatingBar.Size);
					rc.Offset((Impl.ClientRectangle.Width - rc.Width) / 2, (Impl.ClientRectangle.Height - rc.Height) / 2);
					// Unlike the close button, this one shows the white-to-black remap while
					// pressed as well.
					if (IsHighlighted || IsPressed) {
						ImageAttributes attributes = new ImageAttributes();
						ColorMap colorMap = new ColorMap();
						colorMap.OldColor = Color.White;
						colorMap.NewColor = Color.Black;
						attributes.SetRemapTable(new ColorMap[1] { colorMap });
						graphics.DrawImage(Win2KSkin.Images.CustomizeFloatingBar, rc, 0, 0, rc.Width, rc.Height, GraphicsUnit.Pixel, attributes);
						attributes.Dispose();
					} else
						graphics.DrawImage(Win2KSkin.Images.CustomizeFloatingBar, rc);
				}
			}

		}
	}
}
