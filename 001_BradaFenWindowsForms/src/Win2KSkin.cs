/*
 * Implements a Windows 2000–style skin for the bar framework: it hands out five sub-skin objects
 * (floating and popup containers; menu, tool and popup bars) that create the matching Win2K
 * controls, report margins and minimum sizes for layout, and paint raised 3D edges. The nested
 * static tables (Images, Colors, Pens, Brushes, Fonts, StringFormats) hold the drawing resources
 * the Win2K controls share. Pens and Brushes are built from Colors, and several Colors values are
 * derived from SystemColors, so Reset must refresh Colors before it rebuilds Pens and Brushes.
 * Images load once from the "Windows2KSkin" resources the first time that class is touched, and
 * string formats are created on their first use.
 */
using System;
using System.Runtime.InteropServices;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Design;
using System.Reflection;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using BradaFen.Windows.Forms.Design;
using BradaFen.Windows.Forms.Win2KSkinControls;
using System.Drawing.Drawing2D;
using System.Resources;
using System.Globalization;

namespace BradaFen.Windows.Forms
{
    /// <summary>
    /// Skin object returned through SkinBase; it owns one instance of each sub-skin and passes
    /// itself to each of them when it is built.
    /// </summary>
    [DesignTimeVisible(false)]
    internal class Win2KSkin : SkinBase, BradaFen.Windows.Forms.Design.ISkinDesignTime
    {
        /// <summary>
        /// Fixed identifier handed to the SkinBase constructor, so every Win2KSkin instance reports
        /// the same identity.
        /// </summary>
        readonly static Guid win2KSkinGuid = new Guid("6D7E8F88-69AB-4fce-98C8-FFA86DD9FB27");
        
        /// <summary>
        /// One sub-skin per role, created in the constructor and never replaced, so the five
        /// override properties below always return the same objects for this skin instance.
        /// </summary>
        FloatingBarContainerSkin	floatingBarContainerSkin;
        PopupBarContainerSkin		popupBarContainerSkin;
        MenuBarSkin					menuBarSkin;
        ToolBarSkin					toolBarSkin;
        PopupBarSkin				popupBarSkin;

        /// <summary>
        /// Draws a raised or sunken frame: the left and top edges use the left pen, the right and
        /// bottom edges use the right pen. Because GDI+ draws lines through Right and Bottom
        /// inclusively, callers pass a rectangle already shrunk by one pixel; for a 100x50 client
        /// area that is 99x49, so the right edge lands on column 99, the last visible one.
        /// </summary>
        public static void DrawRect3DRect(Graphics g, Rectangle rect, Pen left, Pen right)
        {
            g.DrawLine(left, rect.Left, rect.Bottom, rect.Left, rect.Top);
            g.DrawLine(left, rect.Left, rect.Top, rect.Right, rect.Top);
            g.DrawLine(right, rect.Right, rect.Top, rect.Right, rect.Bottom);
            g.DrawLine(right, rect.Right, rect.Bottom, rect.Left, rect.Bottom);
        }

        /// <summary>
        /// Refreshes the shared drawing resources after system colors change. Colors goes first
        /// because Pens and Brushes rebuild their objects from the current Colors values; in the
        /// reverse order they would be rebuilt from stale colors.
        /// </summary>
        internal static void Reset()
        {
            Colors.Reset();
            Pens.Reset();
            Brushes.Reset();
        }

        /// <summary>
        /// This skin provides no shadow window; returning null leaves the target without one.
        /// </summary>
        public override Control CreateShadowWindow(Control target)
        {
            return null;
        }

        /// <summary>
        /// Maps the four MDI system-menu keys to the cached images from Images. The match is exact
        /// and case-sensitive; any other key, including null, falls through the switch and yields
        /// null.
        /// </summary>
        public override Image GetDefaultImage(string index)
        {
            switch (index)
            {
                case "MDISysMenuMaximize":
                    return Images.MDISysMenuMaximize;
                case "MDISysMenuMinimize":
                    return Images.MDISysMenuMinimize;
                case "MDISysMenuClose":
                    return Images.MDISysMenuClose;
                case "MDISysMenuRestore":
                    return Images.MDISysMenuRestore;
            }
            return null;
        }

        /// <summary>
        /// Builds every sub-skin up front so that the role properties never return null.
        /// </summary>
        public Win2KSkin() : base(win2KSkinGuid)
        {
            floatingBarContainerSkin = new FloatingBarContainerSkin(this);
            popupBarContainerSkin = new PopupBarContainerSkin(this);
            menuBarSkin = new MenuBarSkin(this);
            toolBarSkin = new ToolBarSkin(this);
            popupBarSkin = new PopupBarSkin(this);
        }

        /// <summary>
        /// An explicitly assigned name takes priority; while none is set, the getter returns the
        /// string CoolBarsCore.GetString gives for the "2Kstyle" key.
        /// </summary>
        public override string Name
        {
            get
            {
                if (base.Name != null)
                    return base.Name;
                return CoolBarsCore.GetString("2Kstyle");
            }
            set
            {
                base.Name = value;
            }
        }

        /// <summary>
        /// Each read creates a new ResourceManager and fetches "PREVIEWIMAGE" from the "en"
        /// resource set; createIfNotExists loads the set on demand and tryParents lets lookup fall
        /// back to parent cultures. The object is cast to Image and is not cached here.
        /// </summary>
        Image BradaFen.Windows.Forms.Design.ISkinDesignTime.PreviewImage
        {
            get
            {
                ResourceManager rm = new ResourceManager("Windows2KSkin", typeof(Win2KSkin).Assembly);
                ResourceSet resources = rm.GetResourceSet(new CultureInfo("en"), true, true);
                return (Image)resources.GetObject("PREVIEWIMAGE");
            }
        }

        public override IBarContainerSkin FloatingBarContainer { get { return floatingBarContainerSkin; } }
        public override IBarContainerSkin PopupBarContainer { get { return popupBarContainerSkin; } }
        public override IBarSkin MenuBar { get { return menuBarSkin; } }
        public override IBarSkin ToolBar { get { return toolBarSkin; } }
        public override IBarSkin PopupBar { get { return popupBarSkin; } }

        /// <summary>
        /// Static holder for the skin's bitmaps; the private constructor prevents instances.
        /// </summary>
        internal class Images
        {
            private Images()
            {
            }

            /// <summary>
            /// Uses white as the transparent color, which is the default for every image below
            /// except the two floating-bar buttons.
            /// </summary>
            public static Bitmap loadImage(string id)
            {
                return loadImage(id, Color.White);
            }

            /// <summary>
            /// Loads the bitmap named by id from the "en" set of the "Windows2KSkin" resources and
            /// turns every pixel of the given color transparent. If the resource is absent, the
            /// cast yields null and the MakeTransparent call throws.
            /// </summary>
            public static Bitmap loadImage(string id, Color transparency)
            {
                ResourceManager rm = new ResourceManager("Windows2KSkin", typeof(Win2KSkin).Assembly);
                ResourceSet resources = rm.GetResourceSet(new CultureInfo("en"), true, true);
                Bitmap image = (Bitmap)resources.GetObject(id);
                image.MakeTransparent(transparency);
                return image;
            }

            /// <summary>
            /// Static initializers run in textual order the first time Images is used, so all
            /// fifteen bitmaps load together at that moment; a failure in any one of them prevents
            /// the whole class from initializing. The two floating-bar images key out black instead
            /// of white.
            /// </summary>
            static private Bitmap customizeFloatingBar = loadImage("CUSTOMIZEFLOATINGBAR", Color.Black);
            static private Bitmap closeFloatingBar = loadImage("CLOSEFLOATINGBAR", Color.Black);
            static private Bitmap mDIClose = loadImage("MDICLOSE");
            static private Bitmap mDIRestore = loadImage("MDIRESTORE");
            static private Bitmap mDIMinimize = loadImage("MDIMINIMIZE");
            static private Bitmap subMenuControlArrow = loadImage("SUBBARCONTROLARROW");
            static private Bitmap expandBarHorizontal = loadImage("EXPANDBARH");
            static private Bitmap expandBarVertical = loadImage("EXPANDBARV");
            static private Bitmap customizeBarHorizontal = loadImage("CUSTOMIZEBARH");
            static private Bitmap customizeBarVertical = loadImage("CUSTOMIZEBARV");
            static private Bitmap popupCheckItem = loadImage("POPUPCHECKITEM");
            static private Bitmap mDISysMenuMinimize = loadImage("MDISYSMINIMIZE");
            static private Bitmap mDISysMenuMaximize = loadImage("MDISYSMAXIMIZE");
            static private Bitmap mDISysMenuRestore = loadImage("MDISYSRESTORE");
            static private Bitmap mDISysMenuClose = loadImage("MDISYSCLOSE");

            /// <summary>
            /// Getters expose the cached bitmaps as Image and return the same instance on every
            /// call.
            /// </summary>
            public static Image CustomizeFloatingBar { get { return customizeFloatingBar; } }
            public static Image CloseFloatingBar { get { return closeFloatingBar; } }
            public static Image MDIClose { get { return mDIClose; } }
            public static Image MDIRestore { get { return mDIRestore; } }
            public static Image MDIMinimize { get { return mDIMinimize; } }
            public static Image SubMenuControlArrow { get { return subMenuControlArrow; } }
            public static Image ExpandBarHorizontal { get { return expandBarHorizontal; } }
            public static Image ExpandBarVertical { get { return expandBarVertical; } }
            public static Image CustomizeBarHorizontal { get { return customizeBarHorizontal; } }
            public static Image CustomizeBarVertical { get { return customizeBarVertical; } }
            public static Image PopupCheckItem { get { return popupCheckItem; } }
            public static Image MDISysMenuMinimize { get { return mDISysMenuMinimize; } }
            public static Image MDISysMenuMaximize { get { return mDISysMenuMaximize; } }
            public static Image MDISysMenuRestore { get { return mDISysMenuRestore; } }
            public static Image MDISysMenuClose { get { return mDISysMenuClose; } }
        }

        /// <summary>
        /// Holds the one pen the skin keeps; it is built from Colors and rebuilt by Reset.
        /// </summary>
        internal class Pens
        {
            private Pens()
            {
            }

            /// <summary>
            /// Colored from Colors.FloatingBarContainerBorder, so it depends on Colors having
            /// initialized first, which the CLR does on first access.
            /// </summary>
            static private Pen floatingBarContainerBorder = new Pen(Colors.FloatingBarContainerBorder);

            /// <summary>
            /// Disposes the current pen before it creates a new one from the refreshed color. A
            /// caller holding the old Pen would then have a disposed object, so callers should read
            /// the property each time they draw.
            /// </summary>
            internal static void Reset()
            {
                floatingBarContainerBorder.Dispose();
                floatingBarContainerBorder = new Pen(Colors.FloatingBarContainerBorder);
            }

            public static Pen FloatingBarContainerBorder { get { return floatingBarContainerBorder; } }
        }


        /// <summary>
        /// Shared brush table; the fields are built from fixed values, SystemColors and Colors, and
        /// Reset swaps every owned brush for a new one.
        /// </summary>
        internal class Brushes
        {
            private Brushes()
            {
            }

            /// <summary>
            /// Percent50 hatch that alternates Control and ControlLightLight pixels to fill the
            /// background of checked items.
            /// </summary>
            static private Brush checkedItem = new HatchBrush(HatchStyle.Percent50, SystemColors.Control, SystemColors.ControlLightLight);
            /// <summary>
            /// These two use fixed ARGB literals instead of Colors values, so a system color change
            /// leaves them the same; Reset still recreates them.
            /// </summary>
            static private Brush popupCheckItemHighlightedBackground = new SolidBrush(Color.FromArgb(133, 146, 181));
            static private Brush popupCheckItemBackground = new SolidBrush(Color.FromArgb(212, 213, 216));

            /// <summary>
            /// The following brushes take their colors from Colors, so they only follow a system
            /// color change after Colors.Reset has run.
            /// </summary>
            static private Brush popupBarLeftPart = new SolidBrush(Colors.BarControlBack);
            static private Brush barItemFocusCover = new SolidBrush(Colors.BarItemFocusCoverBack);
            static private Brush barItemPressedFocusCover = new SolidBrush(Colors.BarItemPressedFocusCoverBack);
            static private Brush floatingBarContainerBorder = new SolidBrush(Colors.FloatingBarContainerBorder);
            static private Brush popupBarControlBack = new SolidBrush(Colors.PopupBarControlBack);
            /// <summary>
            /// Narrow hatches that combine the front and back bar colors; the horizontal and
            /// vertical variants fill the drag handle for the two bar orientations.
            /// </summary>
            static private Brush barDragControlFillHorisontal = new HatchBrush(HatchStyle.NarrowHorizontal, Colors.BarControlFront, Colors.BarControlBack);
            static private Brush barDragControlFillVertical = new HatchBrush(HatchStyle.NarrowVertical, Colors.BarControlFront, Colors.BarControlBack);

            /// <summary>
            /// Disabled popup text shares the separator color, which resolves to BarControlFront.
            /// </summary>
            static private Brush disabledPopupMenuText = new SolidBrush(Colors.Separator);

            /// <summary>
            /// Disposes each owned brush and replaces it with one built from the current colors.
            /// Only the eleven fields are touched; the SystemBrushes returned by some getters
            /// belong to the framework and are never disposed here.
            /// </summary>
            internal static void Reset()
            {
                checkedItem.Dispose();
                checkedItem = new HatchBrush(HatchStyle.Percent50, SystemColors.Control, SystemColors.ControlLightLight);

                popupCheckItemHighlightedBackground.Dispose();
                popupCheckItemHighlightedBackground = new SolidBrush(Color.FromArgb(133, 146, 181));

                popupCheckItemBackground.Dispose();
                popupCheckItemBackground = new SolidBrush(Color.FromArgb(212, 213, 216));

                popupBarLeftPart.Dispose();
                popupBarLeftPart = new SolidBrush(Colors.BarControlBack);

                barItemFocusCover.Dispose();
                barItemFocusCover = new SolidBrush(Colors.BarItemFocusCoverBack);

                barItemPressedFocusCover.Dispose();
                barItemPressedFocusCover = new SolidBrush(Colors.BarItemPressedFocusCoverBack);

                floatingBarContainerBorder.Dispose();
                floatingBarContainerBorder = new SolidBrush(Colors.FloatingBarContainerBorder);

                popupBarControlBack.Dispose();
                popupBarControlBack = new SolidBrush(Colors.PopupBarControlBack);

                barDragControlFillHorisontal.Dispose();
                barDragControlFillHorisontal = new HatchBrush(HatchStyle.NarrowHorizontal, Colors.BarControlFront, Colors.BarControlBack);

                barDragControlFillVertical.Dispose();
                barDragControlFillVertical = new HatchBrush(HatchStyle.NarrowVertical, Colors.BarControlFront, Colors.BarControlBack);

                disabledPopupMenuText.Dispose();
                disabledPopupMenuText = new SolidBrush(Colors.Separator);
            }

            public static Brush CheckedItem { get { return checkedItem; } }
            public static Brush PopupCheckItemHighlightedBackground { get { return popupCheckItemHighlightedBackground; } }
            public static Brush PopupCheckItemBackground { get { return popupCheckItemBackground; } }
            public static Brush PopupBarLeftPart { get { return popupBarLeftPart; } }
            public static Brush BarItemFocusCover { get { return barItemFocusCover; } }
            /// <summary>
            /// Alias that returns the same brush as PopupBarControlBack, so a disabled focus cover
            /// looks identical to the popup background.
            /// </summary>
            public static Brush DisabledBarItemFocusCover { get { return PopupBarControlBack; } }
            public static Brush BarItemPressedFocusCover { get { return barItemPressedFocusCover; } }
            /// <summary>
            /// Comes from SystemBrushes, so it tracks the system color without needing Reset.
            /// </summary>
            public static Brush FloatingBarContainerCaption { get { return SystemBrushes.InactiveCaption; } }
            public static Brush FloatingBarContainerBorder { get { return floatingBarContainerBorder; } }
            /// <summary>
            /// Popup container borders reuse the floating container border brush instance.
            /// </summary>
            public static Brush PopupBarContainerBorder { get { return FloatingBarContainerBorder; } }
            public static Brush PopupBarControlBack { get { return popupBarControlBack; } }
            public static Brush BarDragControlHorisontal { get { return barDragControlFillHorisontal; } }
            public static Brush BarDragControlVertical { get { return barDragControlFillVertical; } }

            /// <summary>
            /// Enabled menu text uses the system control-text brush; disabled text in both menus
            /// and popups resolves to the separator-colored brush.
            /// </summary>
            public static Brush MenuText { get { return SystemBrushes.ControlText; } }
            public static Brush DisabledPopupMenuText { get { return disabledPopupMenuText; } }
            public static Brush DisabledMenuText { get { return DisabledPopupMenuText; } }
        }


        /// <summary>
        /// Color table shared by the brushes, the pens and the Win2K controls; the private
        /// constructor prevents instances.
        /// </summary>
        internal class Colors
        {
            /// <summary>
            /// Fixed ARGB literals that do not depend on system colors.
            /// </summary>
            static private Color barItemFocusCoverBorder = Color.FromArgb(10, 36, 106);
            static private Color barItemFocusCoverBack = Color.FromArgb(182, 189, 210);
            static private Color barItemFocusCoverPressedBack = Color.FromArgb(133, 146, 181);

            /// <summary>
            /// Darkens each channel of ControlDark by one fifth using integer division; a channel
            /// of 128 becomes 128 - 128/5 = 128 - 25 = 103.
            /// </summary>
            static private Color floatingBarContainerBorder = Color.FromArgb(SystemColors.ControlDark.R - SystemColors.ControlDark.R / 5, SystemColors.ControlDark.G - SystemColors.ControlDark.G / 5, SystemColors.ControlDark.B - SystemColors.ControlDark.B / 5);
            /// <summary>
            /// Lightens each channel of Control by one twentieth; a channel of 200 becomes 200 + 10
            /// = 210.
            /// </summary>
            static private Color barControlBack = Color.FromArgb(SystemColors.Control.R + SystemColors.Control.R / 20, SystemColors.Control.G + SystemColors.Control.G / 20, SystemColors.Control.B + SystemColors.Control.B / 20);
            /// <summary>
            /// Darkens Control by one fifth; a channel of 200 becomes 200 - 40 = 160. This value
            /// also backs Separator and BarItemImageShadow.
            /// </summary>
            static private Color barControlFront = Color.FromArgb(SystemColors.Control.R - SystemColors.Control.R / 5, SystemColors.Control.G - SystemColors.Control.G / 5, SystemColors.Control.B - SystemColors.Control.B / 5);
            /// <summary>
            /// Dims each channel of Window by one twentieth; a channel of 255 becomes 255 - 12 =
            /// 243, since 255/20 truncates to 12.
            /// </summary>
            static private Color popupBarControlBack = Color.FromArgb(SystemColors.Window.R - SystemColors.Window.R / 20, SystemColors.Window.G - SystemColors.Window.G / 20, SystemColors.Window.B - SystemColors.Window.B / 20);

            private Colors()
            {
            }

            /// <summary>
            /// Recomputes every field from the same formulas, so the derived colors pick up the
            /// current SystemColors values. The three literal colors come out unchanged.
            /// </summary>
            internal static void Reset()
            {
                barItemFocusCoverBorder = Color.FromArgb(10, 36, 106);
                barItemFocusCoverBack = Color.FromArgb(182, 189, 210);
                barItemFocusCoverPressedBack = Color.FromArgb(133, 146, 181);

                floatingBarContainerBorder = Color.FromArgb(SystemColors.ControlDark.R - SystemColors.ControlDark.R / 5, SystemColors.ControlDark.G - SystemColors.ControlDark.G / 5, SystemColors.ControlDark.B - SystemColors.ControlDark.B / 5);
                barControlBack = Color.FromArgb(SystemColors.Control.R + SystemColors.Control.R / 20, SystemColors.Control.G + SystemColors.Control.G / 20, SystemColors.Control.B + SystemColors.Control.B / 20);
                barControlFront = Color.FromArgb(SystemColors.Control.R - SystemColors.Control.R / 5, SystemColors.Control.G - SystemColors.Control.G / 5, SystemColors.Control.B - SystemColors.Control.B / 5);
                popupBarControlBack = Color.FromArgb(SystemColors.Window.R - SystemColors.Window.R / 20, SystemColors.Window.G - SystemColors.Window.G / 20, SystemColors.Window.B - SystemColors.Window.B / 20);
            }


            public static Color BarItemFocusCoverBorder { get { return barItemFocusCoverBorder; } }
            public static Color BarItemFocusCoverBack { get { return barItemFocusCoverBack; } }
            public static Color BarItemPressedFocusCoverBack { get { return barItemFocusCoverPressedBack; } }
            /// <summary>
            /// The caption colors read SystemColors directly and need no Reset.
            /// </summary>
            public static Color FloatingBarContainerCaptionText { get { return SystemColors.ActiveCaptionText; } }
            public static Color FloatingBarContainerBorder { get { return floatingBarContainerBorder; } }
            public static Color FloatingBarContainerCaption { get { return SystemColors.ActiveCaption; } }
            public static Color BarControlBack { get { return barControlBack; } }
            public static Color BarControlFront { get { return barControlFront; } }
            public static Color PopupBarControlBack { get { return popupBarControlBack; } }

            // special colors that reference something once more
            public static Color Separator { get { return BarControlFront; } }
            /// <summary>
            /// Resolves through Separator to BarControlFront, so all three return one color and
            /// change together on Reset.
            /// </summary>
            public static Color BarItemImageShadow { get { return Separator; } }
        }


        /// <summary>
        /// Font table; the private constructor prevents instances.
        /// </summary>
        internal class Fonts
        {
            private Fonts()
            {
            }

            /// <summary>
            /// Returns null, so this skin supplies no caption font of its own.
            /// </summary>
            public static Font FloatingBarContainerCaption { get { return null; } }
            /// <summary>
            /// Read from SystemInformation on each access, so it follows the current system menu
            /// font.
            /// </summary>
            public static Font MenuFont { get { return SystemInformation.MenuFont; } }
        }

        internal class StringFormats
        {
            private StringFormats()
            {
            }


            // Set a hotkeyprefix so that the stringformat knows which hot-key flag sequence
            // we are operating with (This, will give us both the ability to paint underscores
            // and namely hide them) It also ensures that we will find accelerator characters
            // in the form of prefixed ampersand-signs and can render them accordingly.
            static StringFormat menuTextHorizontal = null;
            /// <summary>
            /// Every format below starts as null and is created on first access, then reused.
            /// LineLimit shows only whole lines, and HotkeyPrefix.Show draws the underline under
            /// the character that follows an ampersand.
            /// </summary>
            static StringFormat menuTextVertical = null;
            static StringFormat popupMenuText = null;
            static StringFormat toolbarTextHorizontal = null;
            static StringFormat toolbarTextVertical = null;
            static StringFormat shortcutText = null;

            public static StringFormat MenuTextHorizontal
            {
                get
                {
                    if (menuTextHorizontal == null)
                    {
                        // Horizontal menu captions: a single format with near line alignment,
                        // shared by every caller.
                        menuTextHorizontal = new StringFormat(StringFormatFlags.LineLimit);
                        menuTextHorizontal.HotkeyPrefix = System.Drawing.Text.HotkeyPrefix.Show;
                        menuTextHorizontal.LineAlignment = StringAlignment.Near;
                    }
                    return menuTextHorizontal;
                }
            }

            public static StringFormat MenuTextVertical
            {
                get
                {
                    if (menuTextVertical == null)
                    {
                        // DirectionVertical lays the text out top to bottom for menu bars docked
                        // vertically; the other settings match the horizontal format.
                        menuTextVertical = new StringFormat(StringFormatFlags.LineLimit | StringFormatFlags.DirectionVertical);
                        menuTextVertical.HotkeyPrefix = System.Drawing.Text.HotkeyPrefix.Show;
                        menuTextVertical.LineAlignment = StringAlignment.Near;
                    }
                    return menuTextVertical;
                }
            }

            public static StringFormat PopupMenuText
            {
                get
                {
                    if (popupMenuText == null)
                    {
                        // Matches the horizontal menu format and adds ellipsis trimming, so popup
                        // item text that does not fit ends in "..." and is not cut off
                        // mid-character.
                        popupMenuText = new StringFormat(StringFormatFlags.LineLimit);
                        popupMenuText.HotkeyPrefix = System.Drawing.Text.HotkeyPrefix.Show;
                        popupMenuText.LineAlignment = StringAlignment.Near;
                        popupMenuText.Trimming = StringTrimming.EllipsisCharacter;
                    }
                    return popupMenuText;
                }
            }

            public static StringFormat ToolbarTextHorizontal
            {
                get
                {
                    if (toolbarTextHorizontal == null)
                    {
                        // Toolbar text is configured the same as horizontal menu text but is kept
                        // as a separate instance.
                        toolbarTextHorizontal = new StringFormat(StringFormatFlags.LineLimit);
                        toolbarTextHorizontal.HotkeyPrefix = System.Drawing.Text.HotkeyPrefix.Show;
                        toolbarTextHorizontal.LineAlignment = StringAlignment.Near;
                    }
                    return toolbarTextHorizontal;
                }
            }

            public static StringFormat ToolbarTextVertical
            {
                get
                {
                    if (toolbarTextVertical == null)
                    {
                        // Vertical counterpart of the toolbar format, using DirectionVertical.
                        toolbarTextVertical = new StringFormat(StringFormatFlags.LineLimit | StringFormatFlags.DirectionVertical);
                        toolbarTextVertical.HotkeyPrefix = System.Drawing.Text.HotkeyPrefix.Show;
                        toolbarTextVertical.LineAlignment = StringAlignment.Near;
                    }
                    return toolbarTextVertical;
                }
            }

            public static StringFormat ShortcutText
            {
                get
                {
                    if (shortcutText == null)
                    {
                        // Shortcut text is aligned far so that it lines up against the
                        // right edge of the item. Hide strips any "&" without underlining, since
                        // shortcuts carry no accelerators.
                        shortcutText = new StringFormat(StringFormatFlags.LineLimit);
                        shortcutText.Alignment = StringAlignment.Far;
                        shortcutText.HotkeyPrefix = System.Drawing.Text.HotkeyPrefix.Hide;
                        shortcutText.LineAlignment = StringAlignment.Near;
                    }
                    return shortcutText;
                }
            }
        }

        /// <summary>
        /// Container skin for bars torn off into floating windows: a caption header above the bars,
        /// 3-pixel side and bottom margins, and a 1-pixel gap between bars.
        /// </summary>
        private class FloatingBarContainerSkin : IBarContainerSkin
        {
            Win2KSkin Win2KSkin;

            public FloatingBarContainerSkin(Win2KSkin parent)
            {
                this.Win2KSkin = parent;
            }

            /// <summary>
            /// Creates the floating container control that this skin then fills with borders and a
            /// header in InitializeNonBarControls.
            /// </summary>
            public Control CreateContainerControl() { return new Win2KFloatingBarContainerControl(); }
            public int BarsSeparatorHeight(IBarContainer container) { return 1; }

            /// <summary>
            /// Finds the header by scanning the container's child controls and returns the first
            /// Win2KFloatingBarContainerHeader. It returns null when the container has no control
            /// yet or when InitializeNonBarControls has not added a header.
            /// </summary>
            public Win2KFloatingBarContainerHeader CaptionControl(IBarContainer container)
            {
                Control container_control = container.Control;
                if (container_control == null)
                    return null;
                foreach (Control c in container_control.Controls)
                    if (c is Win2KFloatingBarContainerHeader)
                        return (Win2KFloatingBarContainerHeader)c;
                return null;
            }
            /// <summary>
            /// Starts from the header's MinimumSize, or 2x2 without a header, then widens it to
            /// fill the space between the side margins. With a 120-pixel container and a 50x18
            /// header, the width is max(50, 120 - 3 - 3) = 114 and the height stays 18.
            /// </summary>
            public Size CaptionControlSize(IBarContainer container)
            {
                Win2KFloatingBarContainerHeader caption_control = CaptionControl(container);
                Size ret;
                if (caption_control != null)
                    ret = caption_control.MinimumSize;
                else
                    ret = new Size(2, 2);
                Control container_control = container.Control;
                if (container_control != null)
                    ret.Width = Math.Max(ret.Width, container_control.Width - NonBarItemsLeftMargin(container) - NonBarItemsRightMargin(container));
                return ret;
            }
            /// <summary>
            /// Same as CaptionControlSize but without stretching to the container width, so it
            /// gives the smallest caption the layout may shrink to.
            /// </summary>
            public Size MinimumCaptionControlSize(IBarContainer container)
            {
                Win2KFloatingBarContainerHeader caption_control = CaptionControl(container);
                Size ret;
                if (caption_control != null)
                    ret = caption_control.MinimumSize;
                else
                    ret = new Size(2, 2);
                return ret;
            }
            /// <summary>
            /// The top margin is a 4-pixel frame plus the caption height; an 18-pixel header gives
            /// 22.
            /// </summary>
            public int NonBarItemsTopMargin(IBarContainer container) { return 4 + CaptionControlSize(container).Height; }
            /// <summary>
            /// Smallest caption width plus both side margins; a 50-pixel header needs 50 + 3 + 3 =
            /// 56.
            /// </summary>
            public int NonBarItemsMinimumWidth(IBarContainer container)
            {
                return MinimumCaptionControlSize(container).Width + NonBarItemsLeftMargin(container) + NonBarItemsRightMargin(container);
            }
            public int NonBarItemsLeftMargin(IBarContainer container) { return 3; }
            public int NonBarItemsRightMargin(IBarContainer container) { return 3; }
            public int NonBarItemsBottomMargin(IBarContainer container) { return 3; }
            /// <summary>
            /// Size used when the container holds no bars: the caption width and a fixed height of
            /// 30.
            /// </summary>
            public Size EmptyBarsBounds(IBarContainer container) { return new Size(CaptionControlSize(container).Width, 30); }

            /// <summary>
            /// Width is the two side margins (6). Height is the top and bottom margins plus one
            /// separator between each pair of bars; with an 18-pixel header and three bars that is
            /// 22 + 3 + 2 * 1 = 27. With no bars the count term is -1 and removes one separator
            /// height.
            /// </summary>
            public Size NonBarItemsSize(IBarContainer container)
            {
                return new Size(NonBarItemsRightMargin(container) + NonBarItemsLeftMargin(container), NonBarItemsTopMargin(container) + NonBarItemsBottomMargin(container)
                    + (container.BarControls.Count - 1) * BarsSeparatorHeight(container));
            }

            /// <summary>
            /// Adds the four border controls and the header to the container. CaptionControl later
            /// locates the header among these children, so sizing depends on this call having run
            /// first. Without a container control nothing is added.
            /// </summary>
            public void InitializeNonBarControls(IBarContainer container)
            {
                Control container_control = container.Control;
                if (container_control == null)
                    return;
                container_control.Controls.Add(new Win2KFloatingBarContainerTopBorder());
                container_control.Controls.Add(new Win2KFloatingBarContainerBottomBorder());
                container_control.Controls.Add(new Win2KFloatingBarContainerLeftBorder());
                container_control.Controls.Add(new Win2KFloatingBarContainerRightBorder());
                container_control.Controls.Add(new Win2KFloatingBarContainerHeader(container));
            }

            /// <summary>
            /// Only the header height is set here, taken from CaptionControlSize.
            /// </summary>
            public void LayoutNonBarControls(IBarContainer container)
            {
                Win2KFloatingBarContainerHeader caption_control = CaptionControl(container);
                if (caption_control != null)
                    caption_control.Height = CaptionControlSize(container).Height;
            }

            /// <summary>
            /// Nothing is painted here for floating containers.
            /// </summary>
            public void PaintNonBarItems(IBarContainer container, PaintEventArgs e) { }
        }

        /// <summary>
        /// Container skin for popup menus: a 1-pixel frame on every side, no caption and no gap
        /// between bars.
        /// </summary>
        private class PopupBarContainerSkin : IBarContainerSkin
        {
            Win2KSkin Win2KSkin;

            public PopupBarContainerSkin(Win2KSkin parent)
            {
                this.Win2KSkin = parent;
            }

            public Control CreateContainerControl() { return new Win2KPopupBarContainerControl(); }
            public int BarsSeparatorHeight(IBarContainer container) { return 0; }

            /// <summary>
            /// Popups have no caption, so the caption queries return null and an empty size.
            /// </summary>
            public Win2KFloatingBarContainerHeader CaptionControl(IBarContainer container) { return null; }
            public Size CaptionControlSize(IBarContainer container) { return Size.Empty; }
            public int NonBarItemsTopMargin(IBarContainer container) { return 1; }
            public int NonBarItemsMinimumWidth(IBarContainer container)
            {
                return 0;
            }
            public int NonBarItemsLeftMargin(IBarContainer container) { return 1; }
            public int NonBarItemsRightMargin(IBarContainer container) { return 1; }
            public int NonBarItemsBottomMargin(IBarContainer container) { return 1; }
            public Size EmptyBarsBounds(IBarContainer container) { return Size.Empty; }

            /// <summary>
            /// With a zero separator height the bar count drops out, so the result is always 2x2,
            /// the 1-pixel margins on each side.
            /// </summary>
            public Size NonBarItemsSize(IBarContainer container)
            {
                return new Size(NonBarItemsRightMargin(container) + NonBarItemsLeftMargin(container), NonBarItemsTopMargin(container) + NonBarItemsBottomMargin(container)
                    + (container.BarControls.Count - 1) * BarsSeparatorHeight(container));
            }

            public void InitializeNonBarControls(IBarContainer container) { }

            public void LayoutNonBarControls(IBarContainer container) { }

            /// <summary>
            /// Draws a 1-pixel raised frame inside the 1-pixel margins: ControlLight on the left
            /// and top, ControlDarkDark on the right and bottom. Shrinking by one keeps the Right
            /// and Bottom lines inside the client area, since GDI+ draws them inclusively.
            /// </summary>
            public void PaintNonBarItems(IBarContainer container, PaintEventArgs e)
            {
                Rectangle rect = container.Control.ClientRectangle;
                rect.Size -= new Size(1, 1);
                e.Graphics.DrawLine(SystemPens.ControlLight, rect.Left, rect.Bottom, rect.Left, rect.Top);
                e.Graphics.DrawLine(SystemPens.ControlLight, rect.Left, rect.Top, rect.Right, rect.Top);
                e.Graphics.DrawLine(SystemPens.ControlDarkDark, rect.Right, rect.Top, rect.Right, rect.Bottom);
                e.Graphics.DrawLine(SystemPens.ControlDarkDark, rect.Right, rect.Bottom, rect.Left, rect.Bottom);
            }
        }


        /// <summary>
        /// Shared base for the three bar skins: default 2-pixel margins, minimum sizes from the
        /// system menu height, a raised edge for docked movable bars, and factories for drag,
        /// customize, separator and MDI controls. Subclasses supply the control factories for bars,
        /// sub-bars and items.
        /// </summary>
        private abstract class BarSkin : IBarSkin
        {
            Win2KSkin Win2KSkin;

            public abstract Control CreateBarControl(IBar bar);
            public abstract Control CreateSubBarControl(Control bar, IBar item);
            public abstract Control CreateBarItemControl(Control bar, IBarItem item);

            public BarSkin(Win2KSkin parent)
            {
                this.Win2KSkin = parent;
            }

            /// <summary>
            /// A control that is not a BarControl gets a MenuHeight square. A BarControl is at
            /// least 26 pixels along its layout axis and MenuHeight across it; with MenuHeight 19 a
            /// horizontal bar gives 26x19 and a vertical one 19x26.
            /// </summary>
            public virtual Size MinimumBounds(Control bar)
            {
                if (!(bar is BarControl))
                    return new Size(SystemInformation.MenuHeight, SystemInformation.MenuHeight);
                if (((BarControl)bar).BarItemsLayout == BarItemsLayout.Horizontal)
                    return new Size(26, SystemInformation.MenuHeight);
                return new Size(SystemInformation.MenuHeight, 26);
            }
            /// <summary>
            /// Kept consistent with the per-side margins below: 2 + 2 = 4 in each direction.
            /// </summary>
            public virtual Size NonItemsSize(Control bar) { return new Size(4, 4); }
            public virtual int NonItemsLeftMargin(Control bar) { return 2; }
            public virtual int NonItemsTopMargin(Control bar) { return 2; }
            public virtual int NonItemsRightMargin(Control bar) { return 2; }
            public virtual int NonItemsBottomMargin(Control bar) { return 2; }

            /// <summary>
            /// Setting Parent adds the drag handle to the bar's Controls as it is created.
            /// </summary>
            public Control CreateBarDragControl(Control bar)
            {
                Control ret = new Win2KBarDragControl(); ret.Parent = bar; return ret;
            }
            /// <summary>
            /// Casts bar to BarControl to pass its Bar to the customize control, so bar must be a
            /// BarControl. The new control is parented to the bar.
            /// </summary>
            public virtual Control CreateCustomizeControl(Control bar)
            {
                Control ret = new Win2KBarCustomizeControl(((BarControl)bar).Bar); ret.Parent = bar; return ret;
            }
            /// <summary>
            /// Draws the raised edge only for a BarControl that has a Bar, whose Bar is Moveable
            /// and that is not hosted in a FloatingBarContainerControl; floating and fixed bars get
            /// no edge. Left and top use ControlLightLight, bottom and right use ControlDark,
            /// inside a rectangle shrunk by one pixel.
            /// </summary>
            public virtual void PaintNonBarItems(Control container, PaintEventArgs e)
            {
                BarControl the_bar = container as BarControl;
                if (the_bar != null)
                    if (the_bar.Bar != null)
                        if (the_bar.Bar.Moveable)
                            if (!(the_bar.Parent is FloatingBarContainerControl))
                            {
                                Graphics g = e.Graphics;
                                Rectangle rect = container.ClientRectangle;
                                rect.Size -= new Size(1, 1);
                                g.DrawLine(SystemPens.ControlLightLight, rect.Left, rect.Bottom, rect.Left, rect.Top);
                                g.DrawLine(SystemPens.ControlLightLight, rect.Left, rect.Top, rect.Right, rect.Top);
                                g.DrawLine(SystemPens.ControlDark, rect.Left, rect.Bottom, rect.Right, rect.Bottom);
                                g.DrawLine(SystemPens.ControlDark, rect.Right, rect.Bottom, rect.Right, rect.Top);
                            }
            }
            public virtual Control CreateSeparator(Control bar, IBarItem item)
            {
                return new Win2KBarItemSeparator(item);
            }

            /// <summary>
            /// Returns null unless the item has a BarManager that is in customize mode or design
            /// mode, so this separator appears only while the bars are being edited.
            /// </summary>
            public virtual Control CreateRASeparator(Control bar, IBarItem item)
            {
                if (item.BarManager == null || (!item.BarManager.InCustomizeMode && !item.BarManager.InDesignMode))
                    return null;
                return new Win2KBarItemRASeparator(item);
            }

            /// <summary>
            /// The item must also be an IBar, because it is cast directly to build the MDI system
            /// bar.
            /// </summary>
            public virtual Control CreateMDISysBar(Control bar, IBarItem item)
            {
                return new Win2KMDISysBar((IBar)item);
            }
            public virtual Control CreateMDICloseBarItem(Control bar, IBarItem item)
            {
                return new Win2KMDICloseBarItem(item);
            }
            public virtual Control CreateMDIMinimizeBarItem(Control bar, IBarItem item)
            {
                return new Win2KMDIMinimizeBarItem(item);
            }
            public virtual Control CreateMDIRestoreBarItem(Control bar, IBarItem item)
            {
                return new Win2KMDIRestoreBarItem(item);
            }

        }


        /// <summary>
        /// Skin for menu bars; it uses the Win2K menu controls and enforces a taller minimum than
        /// the base class.
        /// </summary>
        private class MenuBarSkin : BarSkin
        {
            public MenuBarSkin(Win2KSkin parent) : base(parent) { }

            public override Control CreateBarControl(IBar bar) { return new Win2KMenuBarControl(bar); }
            public override Control CreateSubBarControl(Control bar, IBar item) { return new Win2KMenuSubBarControl(item); }
            public override Control CreateBarItemControl(Control bar, IBarItem item) { return new Win2KMenuBarItemControl(item); }

            /// <summary>
            /// Non-BarControls keep the base square. A horizontal menu bar is at least 24 high, and
            /// a vertical one is at least max(MenuHeight, 24) wide; with MenuHeight 19 the sizes
            /// become 26x24 and 24x26.
            /// </summary>
            public override Size MinimumBounds(Control bar)
            {
                Size ret = base.MinimumBounds(bar);
                if (!(bar is BarControl))
                    return ret;
                if (((BarControl)bar).BarItemsLayout == BarItemsLayout.Horizontal)
                    return new Size(ret.Width, Math.Max(ret.Height, 24));
                return new Size(Math.Max(SystemInformation.MenuHeight, 24), ret.Height);
            }
        }
        /// <summary>
        /// Skin for toolbars; only the control factories differ from the base, so margins, sizes
        /// and edge painting are inherited.
        /// </summary>
        private class ToolBarSkin : BarSkin
        {
            public ToolBarSkin(Win2KSkin parent) : base(parent) { }

            public override Control CreateBarControl(IBar bar) { return new Win2KToolBarControl(bar); }
            public override Control CreateSubBarControl(Control bar, IBar item) { return new Win2KToolSubBarControl(item); }
            public override Control CreateBarItemControl(Control bar, IBarItem item) { return new Win2KToolBarItemControl(item); }
        }


        /// <summary>
        /// Skin for bars shown inside popup menus: no margins, no customize control, no edge
        /// painting, and MDI entries rendered as ordinary popup items.
        /// </summary>
        private class PopupBarSkin : BarSkin
        {
            public PopupBarSkin(Win2KSkin parent) : base(parent) { }

            public override Control CreateBarControl(IBar bar) { return new Win2KPopupBarControl(bar); }
            public override Control CreateSubBarControl(Control bar, IBar item) { return new Win2KPopupSubBarControl(item); }
            /// <summary>
            /// Popup separators use a dedicated control in place of the base Win2KBarItemSeparator.
            /// </summary>
            public override Control CreateSeparator(Control bar, IBarItem item) { return new Win2KPopupBarItemSeparator(item); }
            public override Control CreateBarItemControl(Control bar, IBarItem item) { return new Win2KPopupBarItemControl(item); }
            /// <summary>
            /// Returning null means popup bars get no customize control.
            /// </summary>
            public override Control CreateCustomizeControl(Control bar) { return null; }
            public override void PaintNonBarItems(Control container, PaintEventArgs e) { }
            /// <summary>
            /// Casts bar to BarControl without a check. A bar that has items reports no minimum and
            /// is sized by its items; an empty popup still reserves four menu heights by one, for
            /// example 76x19 when MenuHeight is 19.
            /// </summary>
            public override Size MinimumBounds(Control bar)
            {
                if (((BarControl)bar).Bar.BarItems.Count > 0)
                    return Size.Empty;
                return new Size(SystemInformation.MenuHeight * 4, SystemInformation.MenuHeight);
            }
            public override Size NonItemsSize(Control bar) { return Size.Empty; }
            public override int NonItemsLeftMargin(Control bar) { return 0; }
            public override int NonItemsTopMargin(Control bar) { return 0; }
            public override int NonItemsRightMargin(Control bar) { return 0; }
            public override int NonItemsBottomMargin(Control bar) { return 0; }

            /// <summary>
            /// MDI system entries are routed to the ordinary popup sub-bar and item factories, so
            /// inside a popup they appear as menu entries and not as the MDI button controls the
            /// base class creates.
            /// </summary>
            public override Control CreateMDISysBar(Control bar, IBarItem item) { return CreateSubBarControl(bar, (IBar)item); }
            public override Control CreateMDICloseBarItem(Control bar, IBarItem item) { return CreateBarItemControl(bar, item); }
            public override Control CreateMDIMinimizeBarItem(Control bar, IBarItem item) { return CreateBarItemControl(bar, item); }
            public override Control CreateMDIRestoreBarItem(Control bar, IBarItem item) { return CreateBarItemControl(bar, item); }
        }
    }
}
