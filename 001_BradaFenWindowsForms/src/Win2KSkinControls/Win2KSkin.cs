/*
 * Draws the Windows 2000 style skin for bar items: menu entries, separators, sub-bar and customize
 * buttons, and the resize edges of floating bar containers. Each skinned control builds a nested
 * core object from its constructor through a CreateCore factory. It then forwards painting,
 * minimum size and parent-size events to that core. The core reads state such as pressed,
 * mouse-over, highlight, layout and label back from the control it wraps. Menu, sub-bar and
 * customize cores stack on one another, so a popup button reuses the menu item's text measuring
 * and painting and adds its own focus or image drawing.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Reflection;
using System.Windows.Forms;

namespace BradaFen.Windows.Forms.Win2KSkinControls {
	/// <summary>
	/// Skinned control whose look comes entirely from the core returned by CreateCore.
	/// </summary>
	internal abstract class Win2KBarItemControl : BarItemControl {
		/// <summary>
		/// Base of all cores. It holds the owning control and exposes that control's size, text,
		/// font, parent and state as pass-through members for the drawing code.
		/// </summary>
		internal abstract class Win2KBarItemControlCore {
			public Win2KBarItemControlCore(BarItemControl impl) {
				this.impl = impl;
				// Seeds the text from the item label; OnItemPropertyChanged keeps it current
				// afterwards.
				Text = Impl.BarItem.Label;
				Font = Win2KSkin.Fonts.MenuFont;
			}

			public void OnPaint(PaintEventArgs e) {
				Graphics g = e.Graphics;
				// Wipes the whole area to the parent's colour so the later frame and content
				// drawing start from a blank background.
				g.Clear(Impl.Parent.BackColor);
			}

			/// <summary>
			/// When false, the pressed state is ignored in DrawFocusRect and the item is drawn with
			/// its unpressed frame.
			/// </summary>
			public virtual bool ReflectPressed {
				get { return true; }
			}

			/// <summary>
			/// Draws the item frame and background for the current state. Every rectangle first
			/// loses one pixel of width and height, because DrawRectangle covers Width+1 pixels.
			/// For a 24x22 client area r becomes (0,0,23,21). After a one-pixel bevel it is
			/// (1,1,22,20). A checked item that is not hovered then gets a Control-coloured frame
			/// at (1,1,21,19) and a CheckedItem fill at (2,2,20,18).
			/// </summary>
			public virtual void DrawFocusRect(Graphics graphics) {
				Brush backBrush = new SolidBrush(Parent.BackColor);
				// Customize mode: a highlighted item gets a double black frame, and a check item
				// additionally shows its checked-style inner fill.
				if (InCustomizeModeRendering) {
					if (BarItem is IBarCheckItem) {
						Rectangle r = Impl.ClientRectangle;
						r.Width -= 1;
						r.Height -= 1;
						if (IsHighlighted) {
							graphics.DrawRectangle(Pens.Black, r);
							r.Width -= 2;
							r.Height -= 2;
							r.X += 1;
							r.Y += 1;
							graphics.DrawRectangle(Pens.Black, r);
						} else {
							// Unhighlighted check item in customize mode gets a sunken bevel, dark
							// on the top and left, light on the bottom and right.
							graphics.DrawLine(SystemPens.ControlDark, r.Left, r.Bottom, r.Left, r.Top);
							graphics.DrawLine(SystemPens.ControlDark, r.Left, r.Top, r.Right, r.Top);
							graphics.DrawLine(SystemPens.ControlLightLight, r.Left, r.Bottom, r.Right, r.Bottom);
							graphics.DrawLine(SystemPens.ControlLightLight, r.Right, r.Bottom, r.Right, r.Top);
						}
						r.Width -= 2;
						r.Height -= 2;
						r.X += 1;
						r.Y += 1;
						graphics.DrawRectangle(SystemPens.Control, r);
						r.Width -= 1;
						r.Height -= 1;
						r.X += 1;
						r.Y += 1;
						graphics.FillRectangle(Win2KSkin.Brushes.CheckedItem, r);
					} else {
						Rectangle r = Impl.ClientRectangle;
						r.Width -= 1;
						r.Height -= 1;
						graphics.DrawRectangle(Pens.Black, r);
						r.Width -= 2;
						r.Height -= 2;
						r.X += 1;
						r.Y += 1;
						graphics.DrawRectangle(Pens.Black, r);
					}
				} else {
					IBarCheckItem checkItem = BarItem as IBarCheckItem;
					Rectangle r = Impl.ClientRectangle;
					r.Size -= new Size(1, 1);
					// Pressed look: a sunken bevel if the item is checked or hovered. With
					// neither, no bevel is drawn and the fill below covers the whole rectangle.
					if (ReflectPressed && IsPressed) {
						if (checkItem != null && checkItem.Checked) {
							graphics.DrawLine(SystemPens.ControlDark, r.Left, r.Bottom, r.Left, r.Top);
							graphics.DrawLine(SystemPens.ControlDark, r.Left, r.Top, r.Right, r.Top);
							graphics.DrawLine(SystemPens.ControlLightLight, r.Left, r.Bottom, r.Right, r.Bottom);
							graphics.DrawLine(SystemPens.ControlLightLight, r.Right, r.Bottom, r.Right, r.Top);
							r.Width -= 1;
							r.Height -= 1;
							r.X += 1;
							r.Y += 1;
						} else if (IsMouseOver) {
							graphics.DrawLine(SystemPens.ControlDark, r.Left, r.Bottom, r.Left, r.Top);
							graphics.DrawLine(SystemPens.ControlDark, r.Left, r.Top, r.Right, r.Top);
							graphics.DrawLine(SystemPens.ControlLightLight, r.Left, r.Bottom, r.Right, r.Bottom);
							graphics.DrawLine(SystemPens.ControlLightLight, r.Right, r.Bottom, r.Right, r.Top);
							r.Width -= 1;
							r.Height -= 1;
							r.X += 1;
							r.Y += 1;
						}

						// The checked pattern shows only for a checked item without the mouse over
						// it; hovering replaces it with the plain background.
						if (checkItem == null || !checkItem.Checked || IsMouseOver) {
							graphics.FillRectangle(backBrush, r);
						} else {
							r.Width -= 1;
							r.Height -= 1;
							graphics.DrawRectangle(SystemPens.Control, r);
							r.Width -= 1;
							r.Height -= 1;
							r.X += 1;
							r.Y += 1;
							graphics.FillRectangle(Win2KSkin.Brushes.CheckedItem, r);
						}
					} else {
						// Not pressed: a checked item stays sunken and a plain item is drawn
						// raised, light on the top and left and dark on the bottom and right.
						if (checkItem != null && checkItem.Checked) {
							graphics.DrawLine(SystemPens.ControlDark, r.Left, r.Bottom, r.Left, r.Top);
							graphics.DrawLine(SystemPens.ControlDark, r.Left, r.Top, r.Right, r.Top);
							graphics.DrawLine(SystemPens.ControlLightLight, r.Left, r.Bottom, r.Right, r.Bottom);
							graphics.DrawLine(SystemPens.ControlLightLight, r.Right, r.Bottom, r.Right, r.Top);
							r.Width -= 1;
							r.Height -= 1;
							r.X += 1;
							r.Y += 1;
							if (IsMouseOver)
								graphics.FillRectangle(backBrush, r);
							else {
								r.Width -= 1;
								r.Height -= 1;
								graphics.DrawRectangle(SystemPens.Control, r);
								r.Width -= 1;
								r.Height -= 1;
								r.X += 1;
								r.Y += 1;
								graphics.FillRectangle(IsMouseOver ? backBrush : Win2KSkin.Brushes.CheckedItem, r);

							}
						} else {
							graphics.DrawLine(SystemPens.ControlLightLight, r.Left, r.Bottom, r.Left, r.Top);
							graphics.DrawLine(SystemPens.ControlLightLight, r.Left, r.Top, r.Right, r.Top);
							graphics.DrawLine(SystemPens.ControlDark, r.Left, r.Bottom, r.Right, r.Bottom);
							graphics.DrawLine(SystemPens.ControlDark, r.Right, r.Bottom, r.Right, r.Top);
							r.Width -= 1;
							r.Height -= 1;
							r.X += 1;
							r.Y += 1;
							graphics.FillRectangle(backBrush, r);
						}
					}
				}
				// The brush is created on every call, so it is released here on every path.
				backBrush.Dispose();
			}

			protected bool InCustomizeModeRendering {
				// Both the item and the owning control must agree before customize-mode drawing is
				// used.
				get { return BarItem.Customizable && Impl.InCustomizeModeRendering; }
			}

			public BarItemsLayout BarItemsLayout {
				get {
					// With no owning bar yet, layout-dependent code falls back to horizontal.
					if (Impl.BarControl == null) return BarItemsLayout.Horizontal;
					return Impl.BarControl.BarItemsLayout;
				}
			}

			public virtual void OnParentChanged() {
			}

			/// <summary>
			/// Stretches the item across the bar row: in a horizontal bar the height follows
			/// RowHeight, in a vertical one the width follows RowWidth. Size is assigned only when
			/// it differs.
			/// </summary>
			public virtual void OnParentSizeChanged() {
				if (Impl.BarControl == null) return;
				if (Impl.BarControl.BarItemsLayout == BarItemsLayout.Horizontal) {
					if (Impl.Size.Height != Impl.BarControl.RowHeight) {
						Impl.Size = new Size(Impl.Size.Width, Impl.BarControl.RowHeight);
					}
				} else {
					if (Impl.Size.Width != Impl.BarControl.RowWidth) {
						Impl.Size = new Size(Impl.BarControl.RowWidth, Impl.Size.Height);
					}
				}
			}

			public virtual void OnItemPropertyChanged(object sender, PropertyInfo prop) {
				// Properties are matched by name, so only a change to Label updates the shown
				// text.
				if (prop.Name == "Label") Text = Impl.BarItem.Label;
			}

			public virtual bool IsPressed {
				get { return Impl.IsPressed; }
			}

			public bool IsHighlighted {
				get { return Impl.IsHighlighted; }
			}

			public virtual bool IsMouseOver {
				get { return Impl.IsMouseOver; }
			}

			private BarItemControl impl = null;

			public BarItemControl Impl {
				get {
					return impl;
				}
			}

			public abstract void DrawContent(Graphics graphics);

			public virtual void Cleanup() {
			}

			public int Width {
				get {
					return Impl.Width;
				}
				set {
					Impl.Width = value;
				}
			}

			public int Height {
				get {
					return Impl.Height;
				}
				set {
					Impl.Height = value;
				}
			}

			public Rectangle ClientRectangle {
				get {
					return Impl.ClientRectangle;
				}
			}

			public Control Parent {
				get {
					return Impl.Parent;
				}
			}

			public Graphics CreateGraphics() {
				return Impl.CreateGraphics();
			}

			public string Text {
				get {
					return Impl.Text;
				}
				set {
					Impl.Text = value;
				}
			}

			public Font Font {
				get {
					return Impl.Font;
				}
				set {
					Impl.Font = value;
				}
			}

			public Size Size {
				get {
					return Impl.Size;
				}
				set {
					Impl.Size = value;
				}
			}

			public IBarItem BarItem {
				get {
					return Impl.BarItem;
				}
			}

			public abstract Size MinimumSize { get; }
		}

		/// <summary>
		/// Set once in the constructor and returned by Core for every delegated call.
		/// </summary>
		private Win2KBarItemControlCore core = null;

		public Win2KBarItemControl(IBarItem item)
			: base(item) {
			// The abstract factory runs inside this base constructor, before the body of any
			// derived constructor.
			core = CreateCore();
			BackColor = Color.Red;
		}

		protected abstract Win2KBarItemControlCore CreateCore();

		protected virtual Win2KBarItemControlCore Core {
			get {
				return core;
			}
		}

		protected override void OnPaint(PaintEventArgs e) {
			Core.OnPaint(e);
			// Base painting runs after the core has cleared the background.
			base.OnPaint(e);
		}

		protected override void DrawFocusRect(Graphics graphics) {
			Core.DrawFocusRect(graphics);
		}

		protected override void DrawContent(Graphics graphics) {
			Core.DrawContent(graphics);
		}

		public override Size MinimumSize {
			get { return Core.MinimumSize; }
		}

		protected override void OnParentSizeChanged() {
			Core.OnParentSizeChanged();
		}

		protected override void OnParentChanged(EventArgs e) {
			base.OnParentChanged(e);
			Core.OnParentChanged();
		}

		protected override void OnItemPropertyChanged(object sender, PropertyInfo prop) {
			Core.OnItemPropertyChanged(sender, prop);
			base.OnItemPropertyChanged(sender, prop);
		}
	}

	/// <summary>
	/// The bar's customize button, painted by a core built on the menu sub-bar core.
	/// </summary>
	internal class Win2KBarCustomizeControl : BarCustomizeControl {
		internal class Win2KBarCustomizeControlCore : Win2KMenuSubBarControl.Win2KMenuSubBarControlCore {
			/// <summary>
			/// The subscribed delegate is kept so that Cleanup can remove the same instance.
			/// </summary>
			private EventHandler ItemsRelayoutedHandler;

			public new Win2KBarCustomizeControl Impl {
				get {
					return (Win2KBarCustomizeControl)base.Impl;
				}
			}

			public Win2KBarCustomizeControlCore(BarItemControl impl)
				: base(impl) {
			}

			/// <summary>
			/// Listens for relayouts of the new owning bar so an open customize popup can be
			/// repainted.
			/// </summary>
			public override void OnParentChanged() {
				if (Impl.BarControl != null) {
					Impl.BarControl.ItemsRelayouted += ItemsRelayoutedHandler = new EventHandler(OnItemsRelayouted);
				}
			}

			private void OnItemsRelayouted(object sender, EventArgs e) {
				// Repaints only while the handle exists and the popup is open. Invalidate(true)
				// also repaints the children of the popup's parent.
				if (Impl.IsHandleCreated && Impl.IsInPopupLoop) {
					Impl.PopupBarControl.Parent.Invalidate(true);
				}
			}

			public override void Cleanup() {
				if (Impl.BarControl != null) {
					Impl.BarControl.ItemsRelayouted -= ItemsRelayoutedHandler;
				}
			}

			/// <summary>
			/// Fixed 11x11 size, independent of text.
			/// </summary>
			public override Size MinimumSize {
				get { return new Size(11, 11); }
			}

			private bool ShowExpandImage {
				get {
					// Assumes the parent is a BarControl; the expand arrow shows only while that
					// bar is collapsed.
					return ((BarControl)Parent).IsCollapsed;
				}
			}

			/// <summary>
			/// Centres each image across the bar and uses that centring margin as its distance from
			/// the edge. In a horizontal bar 11 wide with a 5-wide image, x=3; the expand image
			/// sits 3 from the top and the customize image sits 3 from the bottom. A vertical bar
			/// puts the customize image on the left and the expand image on the right.
			/// </summary>
			public override void DrawContent(Graphics graphics) {
				if (ShowExpandImage) {
					if (BarItemsLayout == BarItemsLayout.Horizontal) {
						Image i = Win2KSkin.Images.ExpandBarHorizontal;
						Point p = new Point((Width - i.Size.Width) / 2, 0);
						p.Y = p.X;
						graphics.DrawImage(i, p);
					} else {
						Image i = Win2KSkin.Images.ExpandBarVertical;
						Point p = new Point(0, (Height - i.Size.Height) / 2);
						p.X = Width - i.Size.Width - p.Y;
						graphics.DrawImage(i, p);
					}
				}
				if (BarItemsLayout == BarItemsLayout.Horizontal) {
					Image i = Win2KSkin.Images.CustomizeBarHorizontal;
					Point p = new Point((Width - i.Size.Width) / 2, 0);
					p.Y = Height - i.Size.Height - p.X;
					graphics.DrawImage(i, p);
				} else {
					Image i = Win2KSkin.Images.CustomizeBarVertical;
					Point p = new Point(0, (Height - i.Size.Height) / 2);
					p.X = p.Y;
					graphics.DrawImage(i, p);
				}
			}
		}

		private Win2KBarCustomizeControlCore core = null;

		public Win2KBarCustomizeControl(IBar item)
			: base(item) {
			core = CreateCore();
		}

		/// <summary>
		/// Virtual factory, called from the constructor.
		/// </summary>
		protected virtual Win2KBarCustomizeControlCore CreateCore() {
			return new Win2KBarCustomizeControlCore(this);
		}

		protected virtual Win2KBarItemControl.Win2KBarItemControlCore Core {
			get {
				return core;
			}
		}

		/// <summary>
		/// The relayout handler is removed only on explicit disposal and before base disposal.
		/// </summary>
		protected override void Dispose(bool disposing) {
			if (disposing) {
				core.Cleanup();
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// The customize button itself is never drawn in customize-mode style.
		/// </summary>
		public override bool InCustomizeModeRendering {
			get {
				return false;
			}
		}

		protected override void OnPaint(PaintEventArgs e) {
			Core.OnPaint(e);
			base.OnPaint(e);
		}

		protected override void DrawFocusRect(Graphics graphics) {
			Core.DrawFocusRect(graphics);
		}

		protected override void DrawContent(Graphics graphics) {
			Core.DrawContent(graphics);
		}

		public override Size MinimumSize {
			get { return Core.MinimumSize; }
		}

		protected override void OnParentSizeChanged() {
			base.OnParentSizeChanged();
			Core.OnParentSizeChanged();
		}

		protected override void OnParentChanged(EventArgs e) {
			base.OnParentChanged(e);
			Core.OnParentChanged();
		}

		public override bool IsPressed {
			// An open popup keeps the button drawn as pressed, highlighted and hovered.
			get { return base.IsPressed || IsInPopupLoop; }
		}

		public override bool IsHighlighted {
			get { return base.IsHighlighted || IsInPopupLoop; }
		}

		public override bool IsMouseOver {
			get { return base.IsMouseOver || IsInPopupLoop; }
		}
	}

	/// <summary>
	/// A text-only menu bar item.
	/// </summary>
	internal class Win2KMenuBarItemControl : Win2KBarItemControl {
		internal class Win2KMenuBarItemControlCore : Win2KBarItemControlCore {
			public Win2KMenuBarItemControlCore(BarItemControl impl)
				: base(impl) {
			}

			public override bool ReflectPressed {
				get { return true; }
			}

			/// <summary>
			/// Measures the label in the layout's string format, then adds 10 px along the text and
			/// 4 px across it. A label measuring 30.2x13.1 in a horizontal bar gives a size of
			/// 41x18. The temporary Graphics is disposed in both branches.
			/// </summary>
			public override Size MinimumSize {
				get {
					Graphics g = CreateGraphics();
					if (BarItemsLayout == BarItemsLayout.Horizontal) {
						SizeF ms = g.MeasureString(Text, Font, int.MaxValue, Win2KSkin.StringFormats.MenuTextHorizontal);
						g.Dispose();
						return new Size((int)Math.Ceiling(ms.Width) + 10, (int)Math.Ceiling(ms.Height) + 4);
					} else {
						SizeF ms = g.MeasureString(Text, Font, int.MaxValue, Win2KSkin.StringFormats.MenuTextVertical);
						g.Dispose();
						return new Size((int)Math.Ceiling(ms.Width) + 4, (int)Math.Ceiling(ms.Height) + 10);
					}
				}
			}
			public override void DrawContent(Graphics graphics) {
				if (BarItemsLayout == BarItemsLayout.Horizontal) {
					SizeF ms = graphics.MeasureString(Text, Font, int.MaxValue, Win2KSkin.StringFormats.MenuTextHorizontal);
					// Text starts 6 px in along the bar and is centred across it. Pressing shifts
					// it one pixel right and down to suggest depth.
					Point p = new Point(6, (Size.Height - (int)Math.Ceiling(ms.Height)) / 2);
					if (IsPressed) {
						p.Offset(1, 1);
					}
					// A disabled item is drawn with the system embossed disabled-text style and
					// not with the menu text brush.
					if (BarItem.Disabled) {
						ControlPaint.DrawStringDisabled(graphics, Text, Font, SystemColors.Window,
							new Rectangle(p, new Size(Impl.Width, Impl.Height)), Win2KSkin.StringFormats.MenuTextHorizontal);
					} else {
						graphics.DrawString(Text, Font, Win2KSkin.Brushes.MenuText, p, Win2KSkin.StringFormats.MenuTextHorizontal);
					}
				} else {
					SizeF ms = graphics.MeasureString(Text, Font, int.MaxValue, Win2KSkin.StringFormats.MenuTextVertical);
					Point p = new Point((Size.Width - (int)Math.Ceiling(ms.Width)) / 2, 6);
					if (IsPressed) {
						p.Offset(1, 1);
					}
					if (BarItem.Disabled) {
						ControlPaint.DrawStringDisabled(graphics, Text, Font, SystemColors.Window,
							new Rectangle(p, new Size(Impl.Width, Impl.Height)), Win2KSkin.StringFormats.MenuTextVertical);
					} else {
						graphics.DrawString(Text, Font, Win2KSkin.Brushes.MenuText, p, Win2KSkin.StringFormats.MenuTextVertical);
					}
				}
			}
		}

		public Win2KMenuBarItemControl(IBarItem item)
			: base(item) {
		}

		protected override Win2KBarItemControlCore CreateCore() {
			return new Win2KMenuBarItemControlCore(this);
		}

		/// <summary>
		/// A disabled item skips base mouse handling, so hovering it changes nothing.
		/// </summary>
		public override void OnMouseEnter() {
			if (!BarItem.Disabled) {
				base.OnMouseEnter();
			}
		}

		public override void OnMouseMove(Point p) {
			if (!BarItem.Disabled) {
				base.OnMouseMove(p);
			}
		}
	}

	/// <summary>
	/// Sub-bar counterpart of Win2KBarItemControl, delegating painting, focus frame, parent-size
	/// handling and minimum size to a core.
	/// </summary>
	internal abstract class Win2KSubBarControl : SubBarControl {
		internal abstract class Win2KSubBarControlCore : Win2KBarItemControl.Win2KBarItemControlCore {
			/// <summary>
			/// Gives the core typed access to the SubBarControl it wraps.
			/// </summary>
			public new SubBarControl Impl {
				get {
					return (SubBarControl)base.Impl;
				}
			}

			public Win2KSubBarControlCore(SubBarControl impl)
				: base(impl) {

			}
		}

		private Win2KBarItemControl.Win2KBarItemControlCore core = null;

		public Win2KSubBarControl(IBar item)
			: base(item) {
			// As with the item control, the core is built from the base constructor through the
			// abstract factory.
			core = CreateCore();
		}

		protected abstract Win2KBarItemControl.Win2KBarItemControlCore CreateCore();

		protected virtual Win2KBarItemControl.Win2KBarItemControlCore Core {
			get {
				return core;
			}
		}

		protected override void OnPaint(PaintEventArgs e) {
			Core.OnPaint(e);
			base.OnPaint(e);
		}

		protected override void DrawFocusRect(Graphics graphics) {
			Core.DrawFocusRect(graphics);
		}

		protected override void OnParentSizeChanged() {
			Core.OnParentSizeChanged();
		}

		protected override void DrawContent(Graphics graphics) {
			Core.DrawContent(graphics);
		}

		public override Size MinimumSize {
			get { return Core.MinimumSize; }
		}
	}

	internal class Win2KMenuSubBarControl : Win2KSubBarControl {
		/// <summary>
		/// Menu-item core that, in customize mode, draws a distinct focused frame.
		/// </summary>
		internal class Win2KMenuSubBarControlCore : Win2KMenuBarItemControl.Win2KMenuBarItemControlCore {
			public Win2KMenuSubBarControlCore(BarItemControl impl)
				: base(impl) {

			}

			/// <summary>
			/// When focused in customize mode it draws, from the outside in, a frame in the
			/// floating-container border pen, two black frames, and a parent-coloured fill. Each
			/// step moves the rectangle in by one pixel on every side.
			/// </summary>
			public override void DrawFocusRect(Graphics graphics) {
				if (InCustomizeModeRendering && Impl.InputFocused) {
					Rectangle r = ClientRectangle;
					r.Width -= 1;
					r.Height -= 1;
					graphics.DrawRectangle(Win2KSkin.Pens.FloatingBarContainerBorder, r);
					r.Width -= 2;
					r.Height -= 2;
					r.X += 1;
					r.Y += 1;
					graphics.DrawRectangle(Pens.Black, r);
					r.Width -= 2;
					r.Height -= 2;
					r.X += 1;
					r.Y += 1;
					graphics.DrawRectangle(Pens.Black, r);
					r.Width -= 2;
					r.Height -= 2;
					r.X += 1;
					r.Y += 1;
					Brush b = new SolidBrush(Parent.BackColor);
					graphics.FillRectangle(b, r);
					b.Dispose();
				} else {
					base.DrawFocusRect(graphics);
				}
			}

			/// <summary>
			/// Exposes the parent's background colour to derived cores.
			/// </summary>
			protected virtual Color BackColor {
				get {
					return Parent.BackColor;
				}
			}
		}

		public Win2KMenuSubBarControl(IBar item)
			: base(item) {

		}

		protected override Win2KBarItemControl.Win2KBarItemControlCore CreateCore() {
			return new Win2KMenuSubBarControlCore(this);
		}

		/// <summary>
		/// An open popup keeps the sub-bar button drawn as pressed, highlighted and hovered.
		/// </summary>
		public override bool IsPressed {
			get { return base.IsPressed || IsInPopupLoop; }
		}

		public override bool IsHighlighted {
			get { return base.IsHighlighted || IsInPopupLoop; }
		}

		public override bool IsMouseOver {
			get { return base.IsMouseOver || IsInPopupLoop; }
		}
	}

	/// <summary>
	/// A thin strip along one edge of a floating bar container that acts as a resize grip for that
	/// edge.
	/// </summary>
	internal class Win2KFloatingBarContainerBorder : Win2KBarContainerControlBase {
		private DockStyle dockStyle;

		public Win2KFloatingBarContainerBorder(DockStyle dockStyle, Cursor cursor) {
			this.dockStyle = dockStyle;
			Cursor = cursor;
		}

		/// <summary>
		/// Assumes the parent is a FloatingBarContainerControl. It brings that container forward
		/// and then starts sizing from this strip's edge.
		/// </summary>
		protected override void OnMouseDown(MouseEventArgs e) {
			base.OnMouseDown(e);
			((FloatingBarContainerControl)Parent).UpdateZOrder();
			((FloatingBarContainerControl)Parent).StartSizing(dockStyle);
		}

		/// <summary>
		/// Fits the strip to its parent edge. Top and bottom strips are 2 px high across the full
		/// width. Left and right strips are 3 px wide and lose 2 px at each end so they don't cover
		/// the top and bottom strips. For a 100x50 parent, left is (0,2,3,46), right is (97,2,3,46)
		/// and bottom is (0,48,100,2).
		/// </summary>
		protected override void OnParentSizeChanged() {
			base.OnParentSizeChanged();
			Rectangle r = Parent.ClientRectangle;
			if (dockStyle == DockStyle.Top) {
				r.Height = 2;
			} else if (dockStyle == DockStyle.Bottom) {
				r.Offset(0, r.Height - 2);
				r.Height = 2;
			} else if (dockStyle == DockStyle.Left) {
				r.Offset(0, 2);
				r.Width = 3;
				r.Height -= 4;
			} else if (dockStyle == DockStyle.Right) {
				r.Offset(r.Width - 3, 2);
				r.Width = 3;
				r.Height -= 4;
			}
			Bounds = r;
			Invalidate();
		}

		protected override void OnPaint(PaintEventArgs e) {
			base.OnPaint(e);

			// Light lines on the left and top edges and dark lines on the right and bottom give
			// the container a raised 3D border.
			if (dockStyle == DockStyle.Left) {
				e.Graphics.DrawLine(SystemPens.ControlLight, 0, 0, 0, Height - 1);
				e.Graphics.DrawLine(SystemPens.ControlLightLight, 1, 0, 1, Height - 1);
			} else if (dockStyle == DockStyle.Right) {
				e.Graphics.DrawLine(SystemPens.ControlDarkDark, Width - 1, 0, Width - 1, Height - 1);
				e.Graphics.DrawLine(SystemPens.ControlDark, Width - 2, 0, Width - 2, Height - 1);
			} else if (dockStyle == DockStyle.Top) {
				e.Graphics.DrawLine(SystemPens.ControlLight, 0, 0, Width - 1, 0);
				e.Graphics.DrawLine(SystemPens.ControlLight, 0, 0, 0, 1);
				e.Graphics.DrawLine(SystemPens.ControlLightLight, 1, 1, Width - 2, 1);
				e.Graphics.DrawLine(SystemPens.ControlDarkDark, Width - 1, 1, Width, 1);
			} else if (dockStyle == DockStyle.Bottom) {
				e.Graphics.DrawLine(SystemPens.ControlDarkDark, 0, Height - 1, Width - 1, Height - 1);
				e.Graphics.DrawLine(SystemPens.ControlDarkDark, Width - 1, Height - 1, Width - 1, Height - 2);
				e.Graphics.DrawLine(SystemPens.ControlDark, 1, Height - 2, Width - 2, Height - 2);
				e.Graphics.DrawLine(SystemPens.ControlLight, -1, Height - 2, 0, Height - 2);
			}
		}
	}

	/// <summary>
	/// Top edge grip with a vertical-resize cursor.
	/// </summary>
	internal class Win2KFloatingBarContainerTopBorder : Win2KFloatingBarContainerBorder {
		public Win2KFloatingBarContainerTopBorder()
			: base(DockStyle.Top, Cursors.SizeNS) {

		}
	}

	internal class Win2KFloatingBarContainerBottomBorder : Win2KFloatingBarContainerBorder {
		public Win2KFloatingBarContainerBottomBorder()
			: base(DockStyle.Bottom, Cursors.SizeNS) {

		}
	}

	/// <summary>
	/// Left edge grip with a horizontal-resize cursor.
	/// </summary>
	internal class Win2KFloatingBarContainerLeftBorder : Win2KFloatingBarContainerBorder {
		public Win2KFloatingBarContainerLeftBorder()
			: base(DockStyle.Left, Cursors.SizeWE) {

		}
	}

	internal class Win2KFloatingBarContainerRightBorder : Win2KFloatingBarContainerBorder {
		public Win2KFloatingBarContainerRightBorder()
			: base(DockStyle.Right, Cursors.SizeWE) {

		}
	}

	/// <summary>
	/// A plain etched separator that CanControlUIChain excludes from the UI chain.
	/// </summary>
	internal class Win2KBarItemSeparator : Win2KBarItemControl {
		private class Win2KBarItemSeparatorCore : Win2KBarItemControlCore {
			public Win2KBarItemSeparatorCore(BarItemControl impl)
				: base(impl) {
			}

			/// <summary>
			/// 7 px leaves room for the two lines at offsets 3 and 4 to sit centred.
			/// </summary>
			public override Size MinimumSize {
				get { return new Size(7, 7); }
			}

			public override void DrawContent(Graphics graphics) {
				if (Impl.BarControl.BarItemsLayout == BarItemsLayout.Horizontal) {
					// A dark line beside a light line gives a groove, running across the bar's
					// direction.
					graphics.DrawLine(SystemPens.ControlDark, 3, 0, 3, Height);
					graphics.DrawLine(SystemPens.ControlLightLight, 4, 0, 4, Height);
				} else {
					graphics.DrawLine(SystemPens.ControlDark, 0, 3, Width, 3);
					graphics.DrawLine(SystemPens.ControlLightLight, 0, 4, Width, 4);
				}
			}

			/// <summary>
			/// Outside customize mode the separator draws no frame, only its lines.
			/// </summary>
			public override void DrawFocusRect(Graphics graphics) {
				if (InCustomizeModeRendering) {
					base.DrawFocusRect(graphics);
				}
			}
		}
		public Win2KBarItemSeparator(IBarItem item)
			: base(item) {
		}

		protected override Win2KBarItemControlCore CreateCore() {
			return new Win2KBarItemSeparatorCore(this);
		}

		public override bool CanControlUIChain {
			get {
				return false;
			}
		}
	}

	/// <summary>
	/// Separator drawn as a zigzag-hatched strip in place of etched lines.
	/// </summary>
	internal class Win2KBarItemRASeparator : Win2KBarItemControl {
		private class Win2KBarItemRASeparatorCore : Win2KBarItemControlCore {
			public Win2KBarItemRASeparatorCore(BarItemControl impl)
				: base(impl) {
			}

			public override Size MinimumSize {
				get { return new Size(7, 7); }
			}

			public override void DrawContent(Graphics graphics) {
				// The hatch uses the menu text colour over the parent background, and the brush is
				// disposed after filling.
				HatchBrush brush = new HatchBrush(HatchStyle.ZigZag, SystemColors.MenuText, Parent.BackColor);
				if (Impl.BarControl.BarItemsLayout == BarItemsLayout.Horizontal) {
					// A 3 px band inset 2 px from the edges, running across the bar's direction.
					graphics.FillRectangle(brush, 2, 2, 3, Height - 4);
				} else {
					graphics.FillRectangle(brush, 2, 2, Width - 4, 3);
				}
				brush.Dispose();
			}

			public override void DrawFocusRect(Graphics graphics) {
				if (InCustomizeModeRendering) {
					base.DrawFocusRect(graphics);
				}
			}
		}
		public Win2KBarItemRASeparator(IBarItem item)
			: base(item) {
		}

		protected override Win2KBarItemControlCore CreateCore() {
			return new Win2KBarItemRASeparatorCore(this);
		}

		public override bool CanControlUIChain {
			get {
				return false;
			}
		}
	}

	/// <summary>
	/// Popup-menu separator whose core comes from the popup item core in place of the plain
	/// separator core.
	/// </summary>
	internal class Win2KPopupBarItemSeparator : Win2KBarItemSeparator {
		private class Win2KPopupBarItemSeparatorCore : Win2KPopupBarItemControl.Win2KPopupBarItemControlCore {
			public Win2KPopupBarItemSeparatorCore(BarItemControl impl)
				: base(impl) {
			}

			public override Size MinimumSize {
				get {
					return new Size(6, 6);
				}
			}

			public override void DrawContent(Graphics graphics) {
				// While highlighted in customize mode the content is skipped, leaving the dark
				// fill from DrawFocusRect visible.
				if (Impl.IsHighlighted && InCustomizeModeRendering) return;
				DrawBorders(graphics);
				// The groove runs from x=3 to 4 px before the right edge, on rows 2 and 3 of its 6
				// px height.
				int x2 = Width - 4;
				graphics.DrawLine(SystemPens.ControlDark, 3, 2, x2, 2);
				graphics.DrawLine(SystemPens.ControlLightLight, 3, 3, x2, 3);
			}

			public override void DrawFocusRect(Graphics graphics) {
				// In customize mode the whole separator is filled dark to mark it.
				if (InCustomizeModeRendering) {
					graphics.FillRectangle(SystemBrushes.ControlDarkDark, ClientRectangle);
				}
			}
		}

		public Win2KPopupBarItemSeparator(IBarItem item)
			: base(item) {
		}

		protected override Win2KBarItemControlCore CreateCore() {
			return new Win2KPopupBarItemSeparatorCore(this);
		}
	}
}
