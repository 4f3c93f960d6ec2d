/*
 * Provides the WinXP-skinned bar controls, their floating-window header and the item controls that
 * draw items through a separate core object. The container and drag-control bases attach to their
 * parent's SizeChanged event and pass each resize on through a virtual OnParentSizeChanged hook,
 * which runs once as soon as a parent is set. Popup bars keep the left and middle column widths
 * equal across items by reading the largest value from each item and writing it back to all of
 * them through reflection. Item and customize controls create a core in their constructor and
 * forward painting, sizing and parent events to it. The core draws through proxy properties that
 * read and write the owning control.
 */
using System;
using System.Reflection;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Imaging;

namespace BradaFen.Windows.Forms.WinXPSkinControls {

    internal class WinXPFloatingBarContainerControl : FloatingBarContainerControl {

        public WinXPFloatingBarContainerControl() {
        }
    }

    internal class WinXPPopupBarContainerControl : PopupBarContainerControl {

        public WinXPPopupBarContainerControl() {
        }
    }

    /// <summary>
    /// Turns the parent's SizeChanged event into the virtual OnParentSizeChanged hook; prevParent
    /// records which control holds the subscription so it can be removed when the parent changes or
    /// the control is disposed.
    /// </summary>
    internal class WinXPBarContainerControlBase : Control {

        /// <summary>
        /// Built once in the constructor so the same delegate instance is both added and removed.
        /// </summary>
        EventHandler ParentSizeChangedHandler;
        Control prevParent = null;

        public WinXPBarContainerControlBase() {
            ParentSizeChangedHandler = new EventHandler(OnParentSizeChangedEvent);
        }

        /// <summary>
        /// Removing the handler here stops the old parent's event from keeping a reference to this
        /// disposed control.
        /// </summary>
        protected override void Dispose(bool disposing) {
            if (disposing && prevParent != null) {
                prevParent.SizeChanged -= ParentSizeChangedHandler;
                prevParent = null;
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// The old parent is unhooked before the base call, and the new parent is hooked after it.
        /// The hook then runs once at once, so a subclass sizes itself to the new parent without
        /// waiting for that parent to resize.
        /// </summary>
        protected override void OnParentChanged(EventArgs e) {
            if (prevParent != null) {
                prevParent.SizeChanged -= ParentSizeChangedHandler;
            }
            base.OnParentChanged (e);
            prevParent = Parent;
            if (prevParent != null) {
                prevParent.SizeChanged += ParentSizeChangedHandler;
                OnParentSizeChangedEvent(prevParent, EventArgs.Empty);
            }
        }

        private void OnParentSizeChangedEvent(object sender, EventArgs e) {
            // Ignores an event from any control that is no longer the current parent.
            if (sender != Parent) return;
            OnParentSizeChanged();
        }

        /// <summary>
        /// Empty by default; subclasses override it to follow the parent's size.
        /// </summary>
        protected virtual void OnParentSizeChanged() {
        }
    }

    internal abstract class WinXPBarControl : BarControl {

        public WinXPBarControl(IBar bar) : base(bar) {
            // Bars that can be moved use the skin's bar colour; fixed bars use the system control
            // colour.
            BackColor = bar.Moveable ? WinXPSkin.Colors.BarControlBack : SystemColors.Control;
        }

        protected override Control CreateDropTargetControl() {
            return new DropTargetControlImpl(this);
        }

        /// <summary>
        /// Insertion marker shown while dragging over a bar. It is created hidden and is 2 px wide
        /// and as tall as the bar for a horizontal layout, or as wide as the bar and 2 px high for
        /// a vertical one; for a horizontal bar 24 px high that gives 2x24.
        /// </summary>
        internal class DropTargetControlImpl : Control {

            public DropTargetControlImpl(BarControl parent) {
                Visible = false;
                Parent = parent;
                CreateControl();
                if (Parent.BarItemsLayout == BarItemsLayout.Horizontal)
                    this.Size = new System.Drawing.Size(2, Parent.Height);
                else
                    this.Size = new System.Drawing.Size(Parent.Width, 2);
                Location = Point.Empty;
                BackColor = Color.Red;
                // Index 0 is the front of the z-order, so the marker is drawn above the item
                // controls.
                Parent.Controls.SetChildIndex(this, 0);
            }

            /// <summary>
            /// Hides Control.Parent with a BarControl-typed version; the getter returns null when
            /// the parent is not a BarControl.
            /// </summary>
            public new BarControl Parent {
                get { return base.Parent as BarControl; }
                set { base.Parent = value; }
            }

            /// <summary>
            /// When the marker is hidden its window handle is released, so an unused marker holds
            /// no native window.
            /// </summary>
            protected override void OnVisibleChanged(EventArgs e) {
                base.OnVisibleChanged (e);
                if (!Visible && IsHandleCreated)
                    this.DestroyHandle();
            }
        }
    }

    internal class WinXPToolBarControl : WinXPBarControl {

        public WinXPToolBarControl(IBar bar) : base(bar) {}

        public override IBarSkin Skin {
            get {
                // Null when no skin root is set; otherwise the tool bar part of the skin.
                return SkinRoot == null ? null : SkinRoot.ToolBar;
            }
        }

        public override void RefreshBar() {
            // Unlike the constructor, which reads bar.Moveable directly, this treats a missing Bar
            // as movable and uses the skin colour.
            BackColor = (Bar == null || Bar.Moveable) ? WinXPSkin.Colors.BarControlBack : SystemColors.Control;
            base.RefreshBar();
        }
    }

    internal class WinXPMenuBarControl : WinXPBarControl {

        public WinXPMenuBarControl(IBar bar) : base(bar) {}

        public override IBarSkin Skin {
            get {
                return SkinRoot == null ? null : SkinRoot.MenuBar;
            }
        }

        public override void RefreshBar() {
            BackColor = (Bar == null || Bar.Moveable) ? WinXPSkin.Colors.BarControlBack : SystemColors.Control;
            base.RefreshBar();
        }
    }

    /// <summary>
    /// Vertical popup whose item rows are split into a left part, a middle part and a fixed right
    /// part. The left and middle widths are the largest values among the items and are cached. Any
    /// layout, refresh or change to the item collection clears the cache.
    /// </summary>
    internal class WinXPPopupBarControl : WinXPBarControl {

        public WinXPPopupBarControl(IBar bar) : base(bar) {
            BackColor = WinXPSkin.Colors.PopupBarControlBack;
        }

        /// <summary>
        /// -1 marks a width that has not been computed yet; a computed 0 is a real value and stays
        /// cached until the next reset.
        /// </summary>
        int leftPartWidth = -1, middlePartWidth = -1;

        /// <summary>
        /// Adding or removing items can change the widest part, so the cache is cleared before the
        /// base handler runs.
        /// </summary>
        protected override void OnBarItemsAtered(object collection, BradaFen.Collections.CollectionAlteredAction action, object item) {
            leftPartWidth = middlePartWidth = -1;
            base.OnBarItemsAtered (collection, action, item);
        }

        /// <summary>
        /// Clears the cache, lays out the items, then sets the bar width to the sum of the three
        /// parts and stretches every child to it. For example, left 24 and middle 120 give 24 + 120
        /// + 18 = 162. An empty bar keeps its width.
        /// </summary>
        public override void LayoutItems() {
            leftPartWidth = middlePartWidth = -1;
            base.LayoutItems();
            if (this.Bar.BarItems.Count > 0) {
                // Reading the two properties here also pushes the shared widths into every item.
                Width = LeftPartWidth + MiddlePartWidth + RightPartWidth;
                foreach (Control control in this.Controls)
                    control.Width = this.Width;
            }
        }

        public override void RefreshBar() {
            BackColor = WinXPSkin.Colors.PopupBarControlBack;
            leftPartWidth = middlePartWidth = -1;
            base.RefreshBar();
        }

        /// <summary>
        /// Popup bars always stack their items vertically.
        /// </summary>
        public override BarItemsLayout BarItemsLayout {
            get { return BarItemsLayout.Vertical; }
        }

        public override IBarSkin Skin {
            get {
                return SkinRoot == null ? null : SkinRoot.PopupBar;
            }
        }

        public int LeftPartWidth {
            get {
                // The assignment inside the argument stores the maximum in the cache and also
                // writes it back to every item, so all rows use the same left width.
                if (leftPartWidth == -1) SetPropValue("LeftPartWidth", leftPartWidth = CalcMaxPropValue("LeftPartWidth"));
                return leftPartWidth;
            }
        }

        public int MiddlePartWidth {
            get {
                if (middlePartWidth == -1) SetPropValue("MiddlePartWidth", middlePartWidth = CalcMaxPropValue("MiddlePartWidth"));
                return middlePartWidth;
            }
        }

        public int RightPartWidth {
            get {
                // Fixed right-part width in pixels.
                return 18;
            }
        }

        /// <summary>
        /// Finds a public property by name on each item control's runtime type and returns the
        /// largest value. Items without the property are skipped, and the result is 0 when no item
        /// has it or every value is below zero. For example, values 20, 32 and 28 give 32.
        /// </summary>
        protected int CalcMaxPropValue(string name) {
            int val = 0;
            foreach (Control control in this.Controls) {
                BarItemControl itemControl = control as BarItemControl;
                if (itemControl != null) {
                    PropertyInfo prop = itemControl.GetType().GetProperty(name);
                    if (prop != null) {
                        // Unboxing with (int) needs the property to be of type int; any other type
                        // raises InvalidCastException.
                        int v = (int) prop.GetValue(itemControl, null);
                        if (v > val) val = v;
                    }
                }
            }
            return val;
        }

        /// <summary>
        /// Writes the value to every item control that has a property with this name. The empty
        /// index array is the argument list for a property that is not indexed.
        /// </summary>
        protected void SetPropValue(string name, int val) {
            foreach (Control control in this.Controls) {
                BarItemControl itemControl = control as BarItemControl;
                if (itemControl != null) {
                    PropertyInfo prop = itemControl.GetType().GetProperty(name);
                    if (prop != null) prop.SetValue(itemControl, val, new object[0]);
                }
            }
        }
    }

    /// <summary>
    /// Drag-control counterpart of the container base, with the same parent-resize hooking. It also
    /// gives access to the container it sits in and to that container's first bar.
    /// </summary>
    internal class WinXPBarContainerDragControlBase : BarDragControl {

        EventHandler ParentSizeChangedHandler;
        Control prevParent = null;

        public WinXPBarContainerDragControlBase() {
            ParentSizeChangedHandler = new EventHandler(OnParentSizeChangedEvent);
        }

        protected IBarContainer BarContainer {
            // A direct cast, so it throws when the parent does not implement IBarContainer.
            get { return (IBarContainer) Parent; }
        }

        public override BarControl BarControl {
            // The container's first bar control, or null when the container has no bar controls.
            get { return BarContainer.BarControls.Count == 0 ? null : (BarControl)BarContainer.BarControls[0]; }
        }

        protected override void Dispose(bool disposing) {
            if (disposing && prevParent != null) {
                prevParent.SizeChanged -= ParentSizeChangedHandler;
                prevParent = null;
            }
            base.Dispose(disposing);
        }

        protected override void OnParentChanged(EventArgs e) {
            // Unhook from the previous parent before the base call, as the container base does.
            if (prevParent != null) {
                prevParent.SizeChanged -= ParentSizeChangedHandler;
            }
            base.OnParentChanged (e);
            prevParent = Parent;
            if (prevParent != null) {
                prevParent.SizeChanged += ParentSizeChangedHandler;
                OnParentSizeChangedEvent(prevParent, EventArgs.Empty);
            }
        }

        private void OnParentSizeChangedEvent(object sender, EventArgs e) {
            if (sender != Parent) return;
            OnParentSizeChanged();
        }

        protected virtual void OnParentSizeChanged() {
        }
    }

    /// <summary>
    /// Title strip of a floating container. A bold caption label fills the strip. Close and
    /// customize buttons are placed inside the label when the first bar control joins the
    /// container. Double-clicking the caption docks the bar, and the strip stays 3 px inside its
    /// parent on each side.
    /// </summary>
    internal class WinXPFloatingBarContainerHeader : WinXPBarContainerDragControlBase {
        private IBarContainer container;
        private Label caption;
        private CloseButton closeButton = null;
        private CustomizeButton customizeButton = null;
        /// <summary>
        /// The parent whose ControlAdded event is hooked, kept so the handler can be removed when
        /// the parent changes.
        /// </summary>
        private Control hookedParent = null;

        public WinXPFloatingBarContainerHeader(IBarContainer container) {
            this.container = container;
            // Keeps the label text in step with the container caption.
            this.container.CaptionChanged += new EventHandler(OnContainerCaptionChanged);
            InitializeComponent();
        }

        private void OnContainerCaptionChanged(object sender, EventArgs e) {
            caption.Text = container.Caption;
        }

        /// <summary>
        /// Builds the caption label at the origin with a bold version of the header font. The
        /// header bounds start at (3,3) with width 0 and height 11; the width is set later from the
        /// parent.
        /// </summary>
        private void InitializeComponent() {
            caption = new Label();
            caption.DoubleClick += new EventHandler(OnCaptionDoubleclick);
            this.SuspendLayout();
            caption.ForeColor = WinXPSkin.Colors.FloatingBarContainerCaptionText;
            caption.Font = new Font(this.Font, FontStyle.Bold);
            caption.Location = new System.Drawing.Point(0, 0);
            caption.Name = "caption";
            caption.TabIndex = 0;
            caption.Text = container.Caption;
            caption.Controls.Add(closeButton);
            this.BackColor = WinXPSkin.Colors.FloatingBarContainerCaption;
            this.Controls.AddRange(new System.Windows.Forms.Control[] {caption});
            this.ResumeLayout(false);
            Bounds = new Rectangle(3, 3, 0, 11);
        }

        protected void OnCaptionDoubleclick(object sender, System.EventArgs e) {
            // Docks the container's first bar. BarControl is null when the container has no bars.
            BarControl.Bar.Floating = false;
        }

        protected override void OnParentChanged(EventArgs e) {
            base.OnParentChanged (e);
            // The handler moves from the old parent to the new one.
            if (hookedParent != null) hookedParent.ControlAdded -= new ControlEventHandler(OnParentControlAdded);
            hookedParent = Parent;
            if (Parent != null) Parent.ControlAdded += new ControlEventHandler(OnParentControlAdded);
        }

        private void OnParentControlAdded(object sender, ControlEventArgs e) {
            // The buttons are created for the first bar control added to the parent. After either
            // button exists, later additions are ignored. If a bar is mandatory and customization
            // is disabled, neither button is created, so the next bar control added is checked
            // again.
            if (customizeButton != null || closeButton != null) return;
            BarControl barCtrl = e.Control as BarControl;
            if (barCtrl == null) return;
            // Mandatory bars get no close button.
            if (!barCtrl.Bar.Mondatory) {
                closeButton = new CloseButton();
                caption.Controls.Add(closeButton);
            }
            if (!barCtrl.Bar.BarManager.DisableCustomization) {
                customizeButton = new CustomizeButton(barCtrl.Bar);
                caption.Controls.Add(customizeButton);
            }
        }

        protected override void OnParentSizeChanged() {
            base.OnParentSizeChanged();
            // Leaves a 3 px margin on each side, matching the X offset of 3 set in
            // InitializeComponent; a parent 200 px wide gives 194.
            Width = Parent.Width - 6;
        }

        protected override void OnSizeChanged(EventArgs e) {
            base.OnSizeChanged (e);
            // The caption label always fills the header, and the buttons inside it are placed
            // relative to the label's client area.
            caption.Width = this.Width;
            caption.Height = this.Height;
        }

        /// <summary>
        /// Width is the measured caption text, rounded up, plus 3 px plus two squares as tall as
        /// the text for the two buttons. For example, text measured at 80.4x13.2 gives 81x14 and a
        /// width of 81 + 3 + 28 = 112.
        /// </summary>
        public Size MinimumSize {
            get {
                Graphics graph = caption.CreateGraphics();
                SizeF baseCaptionSize = graph.MeasureString(caption.Text, caption.Font);
                graph.Dispose();
                Size ret = new Size(
                    (int)Math.Ceiling(baseCaptionSize.Width),
                    (int)Math.Ceiling(baseCaptionSize.Height)
                );
                ret.Width += 3;
                ret.Width += ret.Height * 2;
                return ret;
            }
        }

        /// <summary>
        /// Close button in the caption, driven by its own private CloseBarItem. A click hides every
        /// bar in the container.
        /// </summary>
        private class CloseButton : WinXPBarItemControl {

            public CloseButton() : base(new CloseBarItem()) {
                base.Visible = true;
                this.BarItem.Click += new System.EventHandler(OnClick);
            }

            void OnClick(object sender, System.EventArgs e) {
                // Input focus is released before the bars are hidden.
                if (InputFocused) BarManager.InputFocus = null;
                // The parent chain is caption label, then header, then container. The loop below
                // ends only when hiding a bar removes its control from the container's BarControls
                // list.
                IBarContainer container = (IBarContainer) Parent.Parent.Parent;
                while (container.BarControls.Count > 0) ((BarControl)container.BarControls[0]).Bar.Visible = false;
            }

            protected override void Dispose(bool disposing) {
                // The button created its CloseBarItem, so it disposes it too.
                if (disposing && BarItem != null) {
                    ((System.ComponentModel.Component) BarItem).Dispose();
                }
                base.Dispose(disposing);
            }

            protected override WinXPBarItemControl.WinXPBarItemControlCore CreateCore() {
                return new CloseButtonCore(this);
            }

            /// <summary>
            /// A square as tall as the caption, placed at its right end; a caption 150x11 gives
            /// bounds (139, 0, 11, 11).
            /// </summary>
            protected override void OnParentSizeChanged() {
                Rectangle bounds = Parent.ClientRectangle;
                bounds.Offset(bounds.Width - bounds.Height, 0);
                bounds.Width = bounds.Height;
                Bounds = bounds;
            }

            /// <summary>
            /// The button stays out of customization: it never reports customize mode, has no UI
            /// parent and exposes no design-time component.
            /// </summary>
            public override bool InCustomizeMode {
                get {
                    return false;
                }
            }

            public override CoolBarsControlBase UIParent {
                get {
                    return null;
                }
            }

            public override object DesignTimeComponent {
                get {
                    return null;
                }
            }

            private class CloseButtonCore : WinXPBarItemControl.WinXPBarItemControlCore {

                public CloseButtonCore(CloseButton impl) : base(impl) {
                }

                public override Size MinimumSize {
                    get {
                        if (Parent == null) return Size.Empty;
                        // A square whose side is the parent's height, or empty when there is no
                        // parent.
                        return new Size(Parent.Height, Parent.Height);
                    }
                }

                public override void DrawContent(Graphics graphics) {
                    Rectangle imgBounds = new Rectangle(Point.Empty, WinXPSkin.Images.CloseFloatingBar.Size);
                    // Centers the image; an 11x11 client with a 7x7 image gives an offset of
                    // (2,2).
                    imgBounds.Offset((Impl.ClientRectangle.Width - imgBounds.Width) / 2, (Impl.ClientRectangle.Height - imgBounds.Height) / 2);
                    // When highlighted but not pressed, the color map redraws the image with white
                    // pixels turned black; otherwise the image is drawn unchanged.
                    if (IsHighlighted && !IsPressed) {
                        ImageAttributes attrs = new ImageAttributes();
                        ColorMap map = new ColorMap();
                        map.OldColor = Color.White;
                        map.NewColor = Color.Black;
                        attrs.SetRemapTable(new ColorMap[] {map});
                        graphics.DrawImage(WinXPSkin.Images.CloseFloatingBar, imgBounds, 0, 0, imgBounds.Width, imgBounds.Height, GraphicsUnit.Pixel, attrs);
                        attrs.Dispose();
                    } else {
                        graphics.DrawImage(WinXPSkin.Images.CloseFloatingBar, imgBounds);
                    }
                }
            }

            /// <summary>
            /// Item behind the close button; it makes no snapshot and never reports design or
            /// customize mode.
            /// </summary>
            private class CloseBarItem : BarItem {

                public CloseBarItem() {
                    Name = "__CloseFloatingBar";
                }

                protected override object MakeCoolBarsItemSnapshot () {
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

        /// <summary>
        /// Customize button in the caption. It takes the close button's place when the bar is
        /// mandatory, and sits just left of it otherwise.
        /// </summary>
        private class CustomizeButton : WinXPBarCustomizeControl {

            public CustomizeButton(IBar bar) : base (bar) {
                base.Visible = true;
            }

            public override BarControl BarControl {
                // The bar control comes from the bar this item wraps, not from the button's parent
                // chain.
                get { return (BarControl) ((IBar) BarItem).BarControl; }
            }

            public override void OnKeystroke(IntPtr vkCode) {
                // Escape while the popup is open only clears input focus; every other key goes to
                // the base handling.
                if (vkCode == (IntPtr) Keys.Escape && IsInPopupLoop) {
                    BarManager.InputFocus = null;
                } else {
                    base.OnKeystroke (vkCode);
                }
            }

            protected override WinXPBarCustomizeControl.WinXPBarCustomizeControlCore CreateCore() {
                return new CustomizeButtonCore(this);
            }

            public override CoolBarsControlBase UIParent {
                get {
                    return null;
                }
            }

            /// <summary>
            /// For a caption 150x11, a mandatory bar puts the square at x 139; otherwise it goes at
            /// 150 - 22 = 128, next to the close button. If the difference between the square width
            /// and the image width is odd, the square grows by 1 and moves left by 1, keeping its
            /// right edge, so the image can be centered exactly. With an 8 px image, width 11
            /// becomes 12 and x 128 becomes 127.
            /// </summary>
            protected override void OnParentSizeChanged() {
                Rectangle bounds = Parent.ClientRectangle;
                if (BarControl.Bar.Mondatory) {
                    bounds.Offset(bounds.Width - bounds.Height, 0);
                    bounds.Width = bounds.Height;
                } else {
                    bounds.Offset(bounds.Width - bounds.Height * 2, 0);
                    bounds.Width = bounds.Height;
                }
                if ((bounds.Width - WinXPSkin.Images.CustomizeFloatingBar.Width) % 2 != 0) {
                    ++bounds.Width;
                    bounds.Offset(-1, 0);
                }
                Bounds = bounds;
            }

            private class CustomizeButtonCore : WinXPBarCustomizeControl.WinXPBarCustomizeControlCore {

                public CustomizeButtonCore(CustomizeButton impl) : base(impl) {
                }

                public override Size MinimumSize {
                    get {
                        if (Parent == null) return Size.Empty;
                        return new Size(Parent.Height, Parent.Height);
                    }
                }

                protected override System.Drawing.Color BackColor {
                    get {
                        // Painted with the bar's back colour rather than the caption's.
                        return WinXPSkin.Colors.BarControlBack;
                    }
                }

                public override void DrawContent(Graphics graphics) {
                    Rectangle imgBounds = new Rectangle(Point.Empty, WinXPSkin.Images.CustomizeFloatingBar.Size);
                    imgBounds.Offset((Impl.ClientRectangle.Width - imgBounds.Width) / 2, (Impl.ClientRectangle.Height - imgBounds.Height) / 2);
                    // Unlike the close button, the image is remapped while highlighted or pressed.
                    if (IsHighlighted || IsPressed) {
                        ImageAttributes attrs = new ImageAttributes();
                        ColorMap map = new ColorMap();
                        map.OldColor = Color.White;
                        map.NewColor = Color.Black;
                        attrs.SetRemapTable(new ColorMap[] {map});
                        graphics.DrawImage(WinXPSkin.Images.CustomizeFloatingBar, imgBounds, 0, 0, imgBounds.Width, imgBounds.Height, GraphicsUnit.Pixel, attrs);
                        attrs.Dispose();
                    } else {
                        graphics.DrawImage(WinXPSkin.Images.CustomizeFloatingBar, imgBounds);
                    }
                }
            }
        }
    }

    /// <summary>
    /// Item control that hands painting, sizing and parent events to a core. CreateCore runs in
    /// this constructor, after the BarItemControl constructor has finished and before the body of
    /// any subclass constructor.
    /// </summary>
    internal abstract class WinXPBarItemControl : BarItemControl {

        private WinXPBarItemControlCore core = null;

        public WinXPBarItemControl(IBarItem item) : base(item) {
            core = CreateCore();
        }

        protected abstract WinXPBarItemControlCore CreateCore();

        protected virtual WinXPBarItemControlCore Core {
            get { return core; }
        }

        protected override void OnPaint(PaintEventArgs e) {
            // The core clears the background to the parent's colour first, so whatever the base
            // paint draws lands on top.
            Core.OnPaint(e);
            base.OnPaint (e);
        }

        protected override void DrawFocusRect(Graphics graphics) {
            Core.DrawFocusRect(graphics);
        }

        protected override void DrawContent(Graphics graphics) {
            Core.DrawContent(graphics);
        }

        public override Size MinimumSize {
            get {
                return Core.MinimumSize;
            }
        }

        protected override void OnParentSizeChanged() {
            Core.OnParentSizeChanged();
        }

        protected override void OnParentChanged(EventArgs e) {
            // The base handler runs first, then the core.
            base.OnParentChanged (e);
            Core.OnParentChanged();
        }

        protected override void OnItemPropertyChanged (object sender, PropertyInfo prop) {
            // The core updates the text from the item's label before the base handler sees the
            // change.
            Core.OnItemPropertyChanged(sender, prop);
            base.OnItemPropertyChanged (sender, prop);
        }

        /// <summary>
        /// Drawing logic for an item control. Impl is the control being drawn, and the proxy
        /// properties below read and write it, so the core holds no separate size or text state.
        /// </summary>
        internal abstract class WinXPBarItemControlCore {

            public abstract Size MinimumSize {
                get;
            }

            public abstract void DrawContent(Graphics graphics);

            public virtual void Cleanup() {
            }

            public BarItemsLayout BarItemsLayout {
                // Horizontal when the control is not on a bar.
                get { return Impl.BarControl == null ? BarItemsLayout.Horizontal : Impl.BarControl.BarItemsLayout; }
            }

            public virtual void OnItemPropertyChanged(object sender, PropertyInfo prop) {
                if (prop.Name == "Label")
                    Text = Impl.BarItem.Label;
            }

            protected bool InCustomizeModeRendering {
                get {
                    // True only when the item is customizable and the control is rendering in
                    // customize mode.
                    return BarItem.Customizable && Impl.InCustomizeModeRendering;
                }
            }

            private BarItemControl impl = null;
            public BarItemControl Impl {
                get { return impl; }
            }

            public WinXPBarItemControlCore(BarItemControl impl) {
                this.impl = impl;
                // Starts with the item's label as text and the skin's menu font.
                Text = Impl.BarItem.Label;
                Font = WinXPSkin.Fonts.MenuFont;
            }

            public void OnPaint(PaintEventArgs e) {
                Graphics graphics = e.Graphics;
                // Needs a parent; the whole surface is filled with the parent's back colour.
                graphics.Clear(Impl.Parent.BackColor);
            }

            public virtual bool ReflectPressed {
                get { return true; }
            }

            /// <summary>
            /// The pressed brush is used only when ReflectPressed, pressed and mouse-over are all
            /// true. A press whose pointer has moved off the item shows the normal or disabled
            /// cover instead.
            /// </summary>
            protected virtual Brush FocusRectBrush {
                get {
                    if (!ReflectPressed || !Impl.IsPressed || !Impl.IsMouseOver)
                        return BarItem.Disabled ? WinXPSkin.Brushes.DisabledBarItemFocusCover : WinXPSkin.Brushes.BarItemFocusCover;
                    else
                        return WinXPSkin.Brushes.BarItemPressedFocusCover;
                }
            }

            /// <summary>
            /// DrawRectangle outlines Width+1 by Height+1 pixels, so each size is reduced by 1
            /// before an outline is drawn. On a 20x20 client the outer border covers 0..19 and the
            /// fill covers 1..18.
            /// </summary>
            public virtual void DrawFocusRect(Graphics graphics) {
                Rectangle drawBounds;
                if (InCustomizeModeRendering) {
                    // A check item in customize mode gets a fill as well as the border. When
                    // highlighted it gets a black double border, with the inner border covering
                    // 1..18 on a 20x20 client.
                    if (this.BarItem is IBarCheckItem) {
                        drawBounds = Impl.ClientRectangle;
                        if (IsHighlighted) {
                            --drawBounds.Width;
                            --drawBounds.Height;
                            graphics.DrawRectangle(Pens.Black, drawBounds);
                            drawBounds.Width -= 2;
                            drawBounds.Height -= 2;
                            ++drawBounds.X;
                            ++drawBounds.Y;
                            graphics.DrawRectangle(Pens.Black, drawBounds);
                        } else {
                            --drawBounds.Width;
                            --drawBounds.Height;
                            graphics.DrawRectangle(WinXPSkin.Pens.BarItemFocusCoverBorder, drawBounds);
                        }
                        // Moves inside the last border so the fill covers 2..17 after the double
                        // border, or 1..18 after a single one.
                        --drawBounds.Width;
                        --drawBounds.Height;
                        ++drawBounds.X;
                        ++drawBounds.Y;
                        graphics.FillRectangle(FocusRectBrush, drawBounds);
                    } else {
                        drawBounds = Impl.ClientRectangle;
                        --drawBounds.Width;
                        --drawBounds.Height;
                        graphics.DrawRectangle(Pens.Black, drawBounds);
                        drawBounds.Width -= 2;
                        drawBounds.Height -= 2;
                        ++drawBounds.X;
                        ++drawBounds.Y;
                        graphics.DrawRectangle(Pens.Black, drawBounds);
                    }
                } else {
                    drawBounds = Impl.ClientRectangle;
                    --drawBounds.Width;
                    --drawBounds.Height;
                    graphics.DrawRectangle(WinXPSkin.Pens.BarItemFocusCoverBorder, drawBounds);
                    --drawBounds.Width;
                    --drawBounds.Height;
                    ++drawBounds.X;
                    ++drawBounds.Y;
                    graphics.FillRectangle(FocusRectBrush, drawBounds);
                }
            }

            public virtual void OnParentChanged() {
            }

            /// <summary>
            /// On a horizontal bar the height follows the bar's row height; on a vertical bar the
            /// width follows the row width. The size is set only when it differs, and nothing
            /// happens off a bar.
            /// </summary>
            public virtual void OnParentSizeChanged() {
                if (Impl.BarControl == null) return;
                if (Impl.BarControl.BarItemsLayout == BarItemsLayout.Horizontal) {
                    if (Impl.Size.Height != Impl.BarControl.RowHeight)
                        Impl.Size = new System.Drawing.Size(Impl.Size.Width, Impl.BarControl.RowHeight);
                } else {
                    if (Impl.Size.Width != Impl.BarControl.RowWidth)
                        Impl.Size = new System.Drawing.Size(Impl.BarControl.RowWidth, Impl.Size.Height);
                }
            }

            /// <summary>
            /// The members below forward to Impl, so reads and writes go straight to the control.
            /// </summary>
            public bool IsPressed {
                get {return Impl.IsPressed;}
            }
            public bool IsHighlighted {
                get {return Impl.IsHighlighted;}
            }
            public bool IsMouseOver {
                get {
                    return Impl.IsMouseOver;
                }
            }
            public int Width {
                get {return Impl.Width;}
                set {Impl.Width = value;}
            }
            public int Height {
                get {return Impl.Height;}
                set {Impl.Height = value;}
            }
            public Rectangle ClientRectangle {
                get { return Impl.ClientRectangle; }
            }
            public Control Parent {
                get {return Impl.Parent;}
            }
            public Graphics CreateGraphics() {
                return Impl.CreateGraphics();
            }
            public string Text {
                get {return Impl.Text;}
                set {Impl.Text = value;}
            }
            public System.Drawing.Font Font {
                get {return Impl.Font;}
                set {Impl.Font = value;}
            }
            public Size Size {
                get {return Impl.Size;}
                set {Impl.Size = value;}
            }
            public IBarItem BarItem {
                get {return Impl.BarItem;}
            }
        }
    }

    /// <summary>
    /// Customize button at the end of a bar, built on the same core pattern. Its core is disposed
    /// along with it, and it reports pressed, highlighted and mouse-over while its popup is open,
    /// so it is drawn as active the whole time.
    /// </summary>
    internal class WinXPBarCustomizeControl : BarCustomizeControl {

        public override bool InCustomizeModeRendering {
            // Never drawn in customize-mode style.
            get { return false; }
        }


        private WinXPBarCustomizeControlCore core = null;

        public WinXPBarCustomizeControl(IBar item) : base(item) {
            core = CreateCore();
        }

        protected override void Dispose(bool disposing) {
            if (disposing) {
                // Detaches the core from the bar's ItemsRelayouted event.
                core.Cleanup();
            }
            base.Dispose (disposing);
        }

        /// <summary>
        /// Called from the constructor; subclasses return their own core type.
        /// </summary>
        protected virtual WinXPBarCustomizeControlCore CreateCore() {
            return new WinXPBarCustomizeControlCore(this);
        }

        protected virtual WinXPBarItemControl.WinXPBarItemControlCore Core {
            get { return core; }
        }

        protected override void OnPaint(PaintEventArgs e) {
            Core.OnPaint(e);
            base.OnPaint (e);
        }

        protected override void DrawFocusRect(Graphics graphics) {
            Core.DrawFocusRect(graphics);
        }

        protected override void DrawContent(Graphics graphics) {
            Core.DrawContent(graphics);
        }

        public override Size MinimumSize {
            get {
                return Core.MinimumSize;
            }
        }

        protected override void OnParentSizeChanged() {
            // Base handling runs first, then the core resizes the control to the bar row.
            base.OnParentSizeChanged();
            Core.OnParentSizeChanged();
        }

        protected override void OnParentChanged(EventArgs e) {
            base.OnParentChanged (e);
            Core.OnParentChanged();
        }

        public override bool IsPressed {
            get { return base.IsPressed || IsInPopupLoop; }
        }
        public override bool IsHighlighted {
            get { return base.IsHighlighted || IsInPopupLoop; }
        }
        public override bool IsMouseOver {
            get { return base.IsMouseOver || IsInPopupLoop; }
        }

        /// <summary>
        /// Core of the customize button. It watches the owning bar for relayouts and draws the
        /// expand and customize arrows.
        /// </summary>
        internal class WinXPBarCustomizeControlCore : WinXPMenuSubBarControl.WinXPMenuSubBarControlCore {

            public new WinXPBarCustomizeControl Impl {
                get { return (WinXPBarCustomizeControl) base.Impl; }
            }

            public WinXPBarCustomizeControlCore(BarItemControl impl) : base(impl) {}

            /// <summary>
            /// Kept so Cleanup removes the same delegate that was added.
            /// </summary>
            EventHandler ItemsRelayoutedHandler;
            BarControl relayoutedSource = null;

            public override void OnParentChanged() {
                // The handler is detached from the bar control it was attached to before it is
                // attached to the new one.
                Cleanup();
                relayoutedSource = Impl.BarControl;
                // Registers a new handler on the current bar control, or leaves none when the
                // control is not on a bar.
                if (relayoutedSource != null) relayoutedSource.ItemsRelayouted += ItemsRelayoutedHandler = new EventHandler(OnItemsRelayouted);
            }

            private void OnItemsRelayouted(object sender, EventArgs e) {
                // While the popup is open and the control has a handle, a relayout invalidates the
                // popup's parent and all its children so they redraw.
                if (Impl.IsHandleCreated && Impl.IsInPopupLoop) {
                    Impl.PopupBarControl.Parent.Invalidate(true);
                }
            }

            /// <summary>
            /// relayoutedSource is not cleared, so a later call removes the handler again, which
            /// leaves the event unchanged.
            /// </summary>
            public override void Cleanup() {
                if (relayoutedSource != null) relayoutedSource.ItemsRelayouted -= ItemsRelayoutedHandler;
            }

            public override Size MinimumSize {
                get {
                    // Fixed 11x11 regardless of the bar.
                    return new Size(11, 11);
                }
            }

            private bool ShowExpandImage {
                get {
                    // Needs the parent to be a BarControl; the expand arrow appears only while the
                    // bar is collapsed.
                    return ((BarControl) Parent).IsCollapsed;
                }
            }

            /// <summary>
            /// The expand arrow goes at the top for a horizontal bar and at the right for a
            /// vertical one. The customize arrow goes at the bottom or the left. The gap from the
            /// edge equals the centering offset on the other axis. For example, a horizontal
            /// control 11 wide and 24 high with 5x3 images puts the expand arrow at (3,3) and the
            /// customize arrow at (3, 24 - 3 - 3 = 18).
            /// </summary>
            public override void DrawContent(Graphics graphics) {
                if (ShowExpandImage) {
                    if (BarItemsLayout == BarItemsLayout.Horizontal) {
                        Image img = WinXPSkin.Images.ExpandBarHorizontal;
                        Point imgPoint = new Point((Width - img.Size.Width) / 2, 0);
                        imgPoint.Y = imgPoint.X;
                        graphics.DrawImage(img, imgPoint);
                    } else {
                        Image img = WinXPSkin.Images.ExpandBarVertical;
                        Point imgPoint = new Point(0, (Height - img.Size.Height) / 2);
                        imgPoint.X = Width - img.Size.Width - imgPoint.Y;
                        graphics.DrawImage(img, imgPoint);
                    }
                }
                if (BarItemsLayout == BarItemsLayout.Horizontal) {
                    Image img = WinXPSkin.Images.CustomizeBarHorizontal;
                    Point imgPoint = new Point((Width - img.Size.Width) / 2, 0);
                    imgPoint.Y = Height - img.Size.Height - imgPoint.X;
                    graphics.DrawImage(img, imgPoint);
                } else {
                    Image img = WinXPSkin.Images.CustomizeBarVertical;
                    Point imgPoint = new Point(0, (Height - img.Size.Height) / 2);
                    imgPoint.X = imgPoint.Y;
                    graphics.DrawImage(img, imgPoint);
                }
            }
        }
    }
}
