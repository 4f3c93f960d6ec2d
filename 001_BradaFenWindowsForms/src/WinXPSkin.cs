/*
 * Provides a Windows XP style skin for a bar and menu framework. WinXPSkin builds five role skins:
 * floating container, popup container, menu bar, toolbar and popup bar. These create the concrete
 * controls and supply layout margins and minimum sizes. Nested static classes share colors, pens,
 * brushes, fonts, string formats and images across all those controls. Colors are blended from
 * system colors by BuildXPColor, and Pens and Brushes are built from Colors when each type
 * initializes. WinXPSkin.Reset rebuilds them in the order Colors, Pens, Brushes, so the new pens
 * and brushes read the freshly computed colors.
 */
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.ComponentModel;
using System.Globalization;
using System.Reflection ;
using System.Resources ;
using System.Windows.Forms;
using BradaFen.Windows.Forms;
using BradaFen.Windows.Forms.Design;

using BradaFen.Windows.Forms.WinXPSkinControls;

namespace BradaFen.Windows.Forms
{
	/// <summary>
	/// Skin implementation hidden from designer toolboxes; it holds one instance of each role skin
	/// and hands them out through the SkinBase overrides below.
	/// </summary>
	[DesignTimeVisible(false)]
	class WinXPSkin : SkinBase, ISkinDesignTime
	{
		/// <summary>
		/// Use any other GUID for creating another skin!!!
		/// </summary>
		static Guid winXPSkinGuid = new Guid("244D9CC2-2B46-4a3c-B9C2-48DD7FE2052E");

	    /// <summary>
	    /// Each role skin is created once in the constructor with a back reference to this skin,
	    /// and the matching property returns the same instance every time.
	    /// </summary>
	    FloatingBarContainerSkin	floatingBarContainerSkin;
		PopupBarContainerSkin		popupBarContainerSkin	;

		MenuBarSkin menuBarSkin;
		ToolBarSkin toolBarSkin;
		PopupBarSkin popupBarSkin;

		/// <summary>
		/// Blends front over back with alpha from 0 to 255 and returns an opaque color; alpha 255
		/// yields front and 0 yields back. The front term uses integer division and the back term
		/// float, and the byte cast truncates. Example per channel: front 255, back 0, alpha 220
		/// gives 255*220/255 = 220; front 0, back 255, alpha 70 gives 0 + 255*(185/255f) = 185.
		/// </summary>
		public static Color BuildXPColor(Color front, Color back, int alpha)
		{
			return Color.FromArgb(255, 
				(byte)(front.R * alpha / 255 + back.R * ((255-alpha)/255f)),
				(byte)(front.G * alpha / 255 + back.G * ((255-alpha)/255f)),
				(byte)(front.B * alpha / 255 + back.B * ((255-alpha)/255f)));
		}

		/// <summary>
		/// Colors must be reset first: Pens.Reset and Brushes.Reset build their objects from the
		/// Colors properties, and in the other order they would keep the old system colors.
		/// </summary>
		internal static void Reset()
		{
			Colors.Reset();
			Pens.Reset();
			Brushes.Reset();
		}


		/// <summary>
		/// Only the four MDI system menu keys map to images, through the shared Images cache. Any
		/// other key, including null, falls through to null.
		/// </summary>
		public override Image GetDefaultImage(string index)
		{
			switch (index)
			{
				case "MDISysMenuClose" :
					return Images.MDISysMenuClose;
				case "MDISysMenuMinimize" :
					return Images.MDISysMenuMinimize;
				case "MDISysMenuMaximize" :
					return Images.MDISysMenuMaximize;
				case "MDISysMenuRestore" :
					 return Images.MDISysMenuRestore;
			}
			return null;
		}

		/// <summary>
		/// The GUID passed to the base identifies this skin. The role skins are built here so that
		/// every property getter below returns a non-null object.
		/// </summary>
		public WinXPSkin() : base(winXPSkinGuid)
		{
			floatingBarContainerSkin	= new FloatingBarContainerSkin(this);
			popupBarContainerSkin		= new PopupBarContainerSkin(this);
			menuBarSkin					= new MenuBarSkin(this);
			toolBarSkin					= new ToolBarSkin(this);
			popupBarSkin				= new PopupBarSkin(this);
		}

		/// <summary>
		/// Falls back to the localized "XPstyle" string while no name has been assigned; setting
		/// null brings the fallback back.
		/// </summary>
		public override string Name
		{
			get
			{
				if (base.Name != null)
				{
					return base.Name;
				}
				return CoolBarsCore.GetString("XPstyle");
			}
			set
			{
				base.Name = value;
			}
		}

		/// <summary>
		/// Reads the "PREVIEWIMAGE" entry from the "WindowsXPSkin" resources for the "en" culture.
		/// The two true arguments create the set if needed and allow parent-culture fallback. A new
		/// ResourceManager is built on every access.
		/// </summary>
		Image ISkinDesignTime.PreviewImage
		{
			get
			{
				ResourceManager rm = new ResourceManager("WindowsXPSkin", typeof(WinXPSkin).Assembly);
				ResourceSet resources = rm.GetResourceSet(new CultureInfo("en"), true, true);

				return (Image)resources.GetObject("PREVIEWIMAGE");
			}
		}

		public override IBarContainerSkin FloatingBarContainer
		{
			get
			{
				return floatingBarContainerSkin;
			}
		}
		public override IBarContainerSkin PopupBarContainer
		{
			get
			{
				return popupBarContainerSkin;
			}
		}
		public override IBarSkin MenuBar
		{
			get
			{
				return menuBarSkin;
			}
		}
		public override IBarSkin ToolBar
		{
			get
			{
				return toolBarSkin;
			}
		}
		public override IBarSkin PopupBar
		{
			get
			{
				return popupBarSkin;
			}
		}

		#region class Images
		/// <summary>
		/// Static bitmap cache. Every field is loaded when the type first initializes, so each
		/// named resource must exist as a Bitmap: loadImage uses the result directly.
		/// </summary>
		internal class Images
		{
			/// <summary>
			/// The two floating bar caption images use black as their transparent key; every other
			/// image below uses the white default of the one-argument overload.
			/// </summary>
			private static Bitmap customizeFloatingBar		= loadImage("CUSTOMIZEFLOATINGBAR", Color.Black);
			private static Bitmap closeFloatingBar			= loadImage("CLOSEFLOATINGBAR"	, Color.Black);

			private static Bitmap mDIClose					= loadImage("MDICLOSE")					;
			private static Bitmap mDIRestore				= loadImage("MDIRESTORE")				;
			private static Bitmap mDIMinimize				= loadImage("MDIMINIMIZE")				;

			private static Bitmap subMenuControlArrow		= loadImage("SUBBARCONTROLARROW")		;
			private static Bitmap expandBarHorizontal		= loadImage("EXPANDBARH")				;
			private static Bitmap expandBarVertical			= loadImage("EXPANDBARV")				;
			private static Bitmap customizeBarHorizontal	= loadImage("CUSTOMIZEBARH")			;
			private static Bitmap customizeBarVertical		= loadImage("CUSTOMIZEBARV")			;

			private static Bitmap popupCheckItem			= loadImage("POPUPCHECKITEM")			;

			private static Bitmap mDISysMenuMinimize		= loadImage("MDISYSMINIMIZE")			;
			private static Bitmap mDISysMenuMaximize		= loadImage("MDISYSMAXIMIZE")			;
			private static Bitmap mDISysMenuRestore		 	= loadImage("MDISYSRESTORE")			;
			private static Bitmap mDISysMenuClose			= loadImage("MDISYSCLOSE")				;

			private Images()
			{
			}
			/// <summary>
			/// Convenience overload that treats white pixels as transparent.
			/// </summary>
			public static Bitmap loadImage(string id)
			{
				return loadImage(id, Color.White);
			}
		
			/// <summary>
			/// Opens the "WindowsXPSkin" resource set for culture "en" and casts the entry to
			/// Bitmap. MakeTransparent then changes that bitmap in place so every pixel of the
			/// given color becomes fully transparent.
			/// </summary>
			public static Bitmap loadImage(string id, Color transparency)
			{
				ResourceManager rm = new ResourceManager("WindowsXPSkin", typeof(WinXPSkin).Assembly);
				ResourceSet resources = rm.GetResourceSet(new CultureInfo("en"), true, true);

				Bitmap image = (Bitmap)resources.GetObject(id);
				image.MakeTransparent(transparency);

				return image;
			}
			public static Image CustomizeFloatingBar
			{
				get
				{
					return customizeFloatingBar;
				}
			}
			public static Image CloseFloatingBar
			{
				get
				{
					return closeFloatingBar;
				}
			}
			public static Image MDIClose
			{
				get
				{
					return mDIClose;
				}
			}
			public static Image MDIRestore
			{
				get
				{
					return mDIRestore;
				}
			}
			public static Image MDIMinimize
			{
				get
				{
					return mDIMinimize;
				}
			}
			public static Image SubMenuControlArrow
			{
				get
				{
					return subMenuControlArrow;
				}
			}
			public static Image ExpandBarHorizontal
			{
				get
				{
					return expandBarHorizontal;
				}
			}
			public static Image ExpandBarVertical
			{
				get
				{
					return expandBarVertical;
				}
			}
			public static Image CustomizeBarHorizontal
			{
				get
				{
					return customizeBarHorizontal;
				}
			}
			public static Image CustomizeBarVertical
			{
				get
				{
					return customizeBarVertical;
				}
			}
			public static Image PopupCheckItem
			{
				get
				{
					return popupCheckItem;
				}
			}
			public static Image MDISysMenuMinimize
			{
				get
				{
					return mDISysMenuMinimize;
				}
			}
			public static Image MDISysMenuMaximize
			{
				get
				{
					return mDISysMenuMaximize;
				}
			}
			public static Image MDISysMenuRestore
			{
				get
				{
					return mDISysMenuRestore;
				}
			}
			public static Image MDISysMenuClose
			{
				get
				{
					return mDISysMenuClose;
				}
			}
		}
		#endregion class Images

		#region class Pens
		/// <summary>
		/// Shared pens derived from Colors. Reset disposes each pen before replacing it, so callers
		/// must read the properties each time and never keep a pen across a Reset.
		/// </summary>
		internal class Pens
		{
			private static Pen barItemFocusCoverBorder = 
				new Pen(Colors.BarItemFocusCoverBorder);
			/// <summary>
			/// The disabled border uses BarItemImageShadow, which resolves through Separator to
			/// BarControlFront.
			/// </summary>
			private static Pen barItemDisabledFocusCoverBorder =
				new Pen(Colors.BarItemImageShadow);

			private static Pen floatingBarContainerBorder =
				new Pen(Colors.FloatingBarContainerBorder);

			private static Pen separator =
				new Pen(Colors.Separator);
			private Pens()
			{
			}
			/// <summary>
			/// Each old pen is disposed before its field is reassigned. The new pen reads the
			/// current Colors value, so Colors.Reset must already have run.
			/// </summary>
			internal static void Reset()
			{
				barItemFocusCoverBorder.Dispose();
				barItemFocusCoverBorder = 
					new Pen(Colors.BarItemFocusCoverBorder);
				barItemDisabledFocusCoverBorder.Dispose();
				barItemDisabledFocusCoverBorder =
					new Pen(Colors.BarItemImageShadow);

				floatingBarContainerBorder.Dispose();
				floatingBarContainerBorder =
					new Pen(Colors.FloatingBarContainerBorder);

				separator.Dispose();
				separator = 
					new Pen(Colors.Separator);
			}
			public static Pen BarItemFocusCoverBorder
			{
				get
				{
					return barItemFocusCoverBorder;
				}
			}

			public static Pen BarItemDisabledFocusCoverBorder
			{
				get
				{
					return barItemDisabledFocusCoverBorder;
				}
			}
			public static Pen FloatingBarContainerBorder
			{
				get
				{
					return floatingBarContainerBorder;
				}
			}
			public static Pen Separator
			{
				get
				{
					return separator;
				}
			}
		}
		#endregion class Pens

		#region class Brushes
		/// <summary>
		/// Shared brushes derived from Colors. Like Pens, Reset disposes and recreates the owned
		/// brushes, so references must not be held across a Reset.
		/// </summary>
		internal class Brushes
		{
			private static Brush popupCheckItemHighlightedBackground =
				new SolidBrush(Colors.PopupCheckItemHighlightedBackground);

			private static Brush popupCheckItemBackground =
				new SolidBrush(Colors.PopupCheckItemBackground);

			/// <summary>
			/// The popup bar's left strip reuses the bar background color rather than the popup
			/// background.
			/// </summary>
			private static Brush popupBarLeftPart = 
				new SolidBrush(Colors.BarControlBack);

			private static Brush barItemFocusCover =
				new SolidBrush(Colors.BarItemFocusCoverBack);

			private static Brush barItemPressedFocusCover = 
				new SolidBrush(Colors.BarItemPressedFocusCoverBack);

			private static Brush floatingBarContainerBorder = 
				new SolidBrush(Colors.FloatingBarContainerBorder);

			private static Brush popupBarControlBack = 
				new SolidBrush(Colors.PopupBarControlBack);

			/// <summary>
			/// The two hatch brushes paint the drag grip in stripes of BarControlFront over
			/// BarControlBack, horizontal or vertical to match the bar orientation.
			/// </summary>
			private static Brush barDragControlFillHorisontal = 
				new HatchBrush(HatchStyle.NarrowHorizontal, Colors.BarControlFront, Colors.BarControlBack);
			private static Brush barDragControlFillVertical = 
				new HatchBrush(HatchStyle.NarrowVertical, Colors.BarControlFront, Colors.BarControlBack);
			/// <summary>
			/// Disabled popup text is drawn in the separator color, which is BarControlFront.
			/// </summary>
			private static Brush disabledPopupMenuText = 
				new SolidBrush(Colors.Separator);

			private Brushes()
			{
			}

			/// <summary>
			/// Disposes and rebuilds every owned brush from the current Colors. The system brushes
			/// returned by some properties are not owned here, so they are neither disposed nor
			/// rebuilt.
			/// </summary>
			internal static void Reset()
			{
				popupCheckItemHighlightedBackground.Dispose();
				popupCheckItemHighlightedBackground = new SolidBrush(Colors.PopupCheckItemHighlightedBackground);

				popupCheckItemBackground.Dispose();
				popupCheckItemBackground = new SolidBrush(Colors.PopupCheckItemBackground);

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
				barDragControlFillHorisontal = 
					new HatchBrush(HatchStyle.NarrowHorizontal, Colors.BarControlFront, Colors.BarControlBack);

				barDragControlFillVertical.Dispose();
				barDragControlFillVertical = 
					new HatchBrush(HatchStyle.NarrowVertical, Colors.BarControlFront, Colors.BarControlBack);

				disabledPopupMenuText.Dispose();
				disabledPopupMenuText = new SolidBrush(Colors.Separator);
			}

			public static Brush PopupCheckItemHighlightedBackground
			{
				get
				{
					return popupCheckItemHighlightedBackground;
				}
			}
			public static Brush PopupCheckItemBackground
			{
				get
				{
					return popupCheckItemBackground;
				}
			}
			public static Brush PopupBarLeftPart
			{
				get
				{
					return popupBarLeftPart;
				}
			}
			public static Brush BarItemFocusCover
			{
				get
				{
					return barItemFocusCover;
				}
			}
			/// <summary>
			/// Aliases the popup background brush, so a disabled focused item shows no highlight
			/// against the popup body.
			/// </summary>
			public static Brush DisabledBarItemFocusCover
			{
				get
				{
					return PopupBarControlBack;
				}
			}
			public static Brush BarItemPressedFocusCover
			{
				get
				{
					return barItemPressedFocusCover;
				}
			}
			/// <summary>
			/// System brush owned by the framework; it follows system color changes without Reset
			/// and must not be disposed.
			/// </summary>
			public static Brush FloatingBarContainerCaption
			{
				get
				{
					return SystemBrushes.InactiveCaption;
				}
			}
			public static Brush FloatingBarContainerBorder
			{
				get
				{
					return floatingBarContainerBorder;
				}
			}
			/// <summary>
			/// Popup containers share the floating container border brush instance.
			/// </summary>
			public static Brush PopupBarContainerBorder
			{
				get
				{
					return FloatingBarContainerBorder;
				}
			}
			public static Brush PopupBarControlBack
			{
				get
				{
					return popupBarControlBack;
				}
			}
			public static Brush BarDragControlHorisontal
			{
				get
				{
					return barDragControlFillHorisontal;
				}
			}
			public static Brush BarDragControlVertical
			{
				get
				{
					return barDragControlFillVertical;
				}
			}
			/// <summary>
			/// Normal and inverted menu text come straight from system brushes, not from the
			/// blended palette.
			/// </summary>
			public static Brush MenuText
			{
				get
				{
					return SystemBrushes.ControlText;
				}
			}
			public static Brush InvertedMenuText
			{
				get
				{
					return SystemBrushes.Window;
				}
			}
			public static Brush DisabledPopupMenuText
			{
				get
				{
					return disabledPopupMenuText;
				}
			}
			/// <summary>
			/// Disabled menu text on bars shares the popup disabled-text brush.
			/// </summary>
			public static Brush DisabledMenuText
			{
				get
				{
					return DisabledPopupMenuText;
				}
			}
		}
		#endregion class Brushes

		#region class Colors
		/// <summary>
		/// Blended palette built from system colors. Field order matters: popupBarControlBack is
		/// declared before the two check item colors because their initializers read it.
		/// </summary>
		internal class Colors
		{
			/// <summary>
			/// Window blended 220/255 over Control. Example per channel with Window 255 and Control
			/// 200: 220 + 200*35/255 gives about 247.
			/// </summary>
			private static Color popupBarControlBack =
				BuildXPColor(SystemColors.Window, SystemColors.Control, 220);

			/// <summary>
			/// Check item background: Highlight blended at 40/255 over the popup background. The
			/// highlighted variant at 100/255 is stronger.
			/// </summary>
			private static Color popupCheckItemBackground  =
				WinXPSkin.BuildXPColor(SystemColors.Highlight, popupBarControlBack, 40); 

			private static Color popupCheckItemHighlightedBackground  =
				WinXPSkin.BuildXPColor(SystemColors.Highlight, popupBarControlBack, 100); 

			private static Color barItemFocusCoverBorder = 
				SystemColors.Highlight;
			/// <summary>
			/// Focus cover back blends Highlight over Window at 70/255; the pressed variant uses
			/// 100/255, so the pressed state is darker.
			/// </summary>
			private static Color barItemFocusCoverBack = 
				WinXPSkin.BuildXPColor(SystemColors.Highlight, SystemColors.Window, 70);
			private static Color barItemFocusCoverPressedBack = 
				WinXPSkin.BuildXPColor(SystemColors.Highlight, SystemColors.Window, 100);

			/// <summary>
			/// ControlDark darkened by a fifth per channel using integer division, with full alpha.
			/// Example: 160 becomes 160 - 32 = 128.
			/// </summary>
			private static Color floatingBarContainerBorder = 
				Color.FromArgb(
					SystemColors.ControlDark.R-SystemColors.ControlDark.R/5, 
					SystemColors.ControlDark.G-SystemColors.ControlDark.G/5, 
					SystemColors.ControlDark.B-SystemColors.ControlDark.B/5);

			/// <summary>
			/// Bar background is mostly Control with 60/255 of Window. BarControlFront is
			/// ControlDark with 20/255 of Window; it is used for separators, grips and disabled
			/// text.
			/// </summary>
			private static Color barControlBack = 
				WinXPSkin.BuildXPColor(SystemColors.Window, SystemColors.Control, 60);
			private static Color barControlFront = 
				WinXPSkin.BuildXPColor(SystemColors.Window, SystemColors.ControlDark, 20);
			private Colors()
			{
			}
			/// <summary>
			/// Recomputes the cached colors from the current system colors. popupBarControlBack is
			/// assigned before the check item colors because they blend over it.
			/// </summary>
			internal static void Reset()
			{
				barItemFocusCoverBorder = SystemColors.Highlight;
				barItemFocusCoverBack = 
					WinXPSkin.BuildXPColor(SystemColors.Highlight, SystemColors.Window, 70);
				barItemFocusCoverPressedBack = 
					WinXPSkin.BuildXPColor(SystemColors.Highlight, SystemColors.Window, 100);

				floatingBarContainerBorder = 
					Color.FromArgb(
					SystemColors.ControlDark.R-SystemColors.ControlDark.R/5, 
					SystemColors.ControlDark.G-SystemColors.ControlDark.G/5, 
					SystemColors.ControlDark.B-SystemColors.ControlDark.B/5);

				barControlBack = 
					WinXPSkin.BuildXPColor(SystemColors.Window, SystemColors.Control, 60);

				barControlFront = 
					WinXPSkin.BuildXPColor(SystemColors.Window, SystemColors.ControlDark, 20);

				popupBarControlBack =
					BuildXPColor(SystemColors.Window, SystemColors.Control, 220);

				popupCheckItemBackground  =
					WinXPSkin.BuildXPColor(SystemColors.Highlight, popupBarControlBack, 40); 

				popupCheckItemHighlightedBackground  =
					WinXPSkin.BuildXPColor(SystemColors.Highlight, popupBarControlBack, 100); 
			}
			public static Color PopupBarControlBack
			{
				get
				{
					return popupBarControlBack;
				}
			}
			public static Color PopupCheckItemBackground
			{
				get
				{
					return popupCheckItemBackground;
				}
			}
			public static Color PopupCheckItemHighlightedBackground
			{
				get
				{
					return popupCheckItemHighlightedBackground;
				}
			}
			public static Color BarItemFocusCoverBorder
			{
				get
				{
					return barItemFocusCoverBorder;
				}
			}
			public static Color BarItemFocusCoverBack
			{
				get
				{
					return barItemFocusCoverBack;
				}
			}
			public static Color BarItemPressedFocusCoverBack
			{
				get
				{
					return barItemFocusCoverPressedBack;
				}
			}
			/// <summary>
			/// Caption text and caption colors are read from SystemColors on each call, so Reset
			/// does not need to touch them.
			/// </summary>
			public static Color FloatingBarContainerCaptionText
			{
				get
				{
					return SystemColors.ActiveCaptionText;
				}
			}
			public static Color FloatingBarContainerBorder
			{
				get
				{
					return floatingBarContainerBorder;
				}
			}
			public static Color FloatingBarContainerCaption
			{
				get
				{
					return SystemColors.InactiveCaption;
				}
			}
			public static Color BarControlBack
			{
				get
				{
					return barControlBack;
				}
			}
			public static Color BarControlFront
			{
				get
				{
					return barControlFront;
				}
			}
			/// <summary>
			/// Separator and BarItemImageShadow are aliases of BarControlFront, so they all change
			/// together after Reset.
			/// </summary>
			public static Color Separator
			{
				get
				{
					return BarControlFront;
				}
			}
		    public static Color BarItemImageShadow
		    {
		        get
		        {
		            return Separator;
		        }
		    }
		}
		#endregion class Colors

		#region class Fonts
		/// <summary>
		/// Font lookup for the skin. The caption font is null, and the menu font comes from
		/// SystemInformation on each access.
		/// </summary>
		internal class Fonts
		{
			private Fonts()
			{
			}
			public static Font FloatingBarContainerCaption
			{
				get
				{
					return null;
				}
			}
			public static Font MenuFont
			{
				get
				{
					return SystemInformation.MenuFont;
				}
			}
		}
		#endregion class Fonts

		#region class StringFormats
		/// <summary>
		/// Lazily created StringFormat cache. Each format is built on first access and kept; Reset
		/// does not rebuild it. All callers share one instance, so changing its properties affects
		/// every text drawn with it.
		/// </summary>
		internal class StringFormats
		{
			private static StringFormat menuTextHorizontal = null;
			private static StringFormat menuTextVertical = null;
			private static StringFormat popupMenuText = null;
			private static StringFormat toolbarTextHorizontal = null;
			private static StringFormat toolbarTextVertical = null;
			private static StringFormat shortcutText = null;

			private StringFormats()
			{
			}
			public static StringFormat MenuTextHorizontal
			{
				get
				{
					if (menuTextHorizontal == null)
					{
						menuTextHorizontal = 
							new StringFormat(StringFormatFlags.LineLimit);
						// HotkeyPrefix.Show draws an '&' before a character as an underline under
						// that character.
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
						// DirectionVertical draws the text top to bottom for bars laid out
						// vertically.
						menuTextVertical = 
							new StringFormat(StringFormatFlags.LineLimit | StringFormatFlags.DirectionVertical);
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
						popupMenuText = 
							new StringFormat(StringFormatFlags.LineLimit);
						popupMenuText.HotkeyPrefix = System.Drawing.Text.HotkeyPrefix.Show;
						popupMenuText.LineAlignment = StringAlignment.Near;
						// Popup item text that does not fit is cut off with an ellipsis character
						// instead of wrapping.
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
						toolbarTextHorizontal = 
							new StringFormat(StringFormatFlags.LineLimit);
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
						toolbarTextVertical =
							new StringFormat(StringFormatFlags.LineLimit | StringFormatFlags.DirectionVertical);						
						toolbarTextVertical.HotkeyPrefix = System.Drawing.Text.HotkeyPrefix.Show;
						toolbarTextVertical.LineAlignment = StringAlignment.Near;
					}
					return toolbarTextVertical;
				}
			}
			/// <summary>
			/// Far alignment lays out shortcut text from the right edge. The hotkey
			/// prefix is hidden, so an '&amp;' in a shortcut is not drawn as an underline.
			/// </summary>
			public static StringFormat ShortcutText
			{
				get
				{
					if (shortcutText == null)
					{
						shortcutText = 
							new StringFormat(StringFormatFlags.LineLimit);
						shortcutText.Alignment = StringAlignment.Far;
						shortcutText.HotkeyPrefix = System.Drawing.Text.HotkeyPrefix.Hide;
						shortcutText.LineAlignment = StringAlignment.Near;
					}
					return shortcutText;
				}
			}
		}
		#endregion class StringFormats

		#region class FloatingBarContainerSkin
		/// <summary>
		/// Layout rules for a floating bar container. The container has a caption header and border
		/// strips as child controls, 3 pixel side and bottom margins, and 1 pixel separators
		/// between bars.
		/// </summary>
		private class FloatingBarContainerSkin : IBarContainerSkin
		{
			private WinXPSkin WinXPSkin;

			public Control CreateContainerControl()
			{
				return new WinXPFloatingBarContainerControl();
			}

			public FloatingBarContainerSkin(WinXPSkin parent)
			{
				WinXPSkin = parent;
			}
			//returns height of separator between bars
			public int BarsSeparatorHeight(IBarContainer container)
			{
				return 1;
			}
			//returns caption control from container control
			public WinXPFloatingBarContainerHeader CaptionControl(IBarContainer container)
			{
				Control containerControl = container.Control;
				if (containerControl != null)
				{
					// Returns the first header child found. The result is null when the container
					// has no control yet or when InitializeNonBarControls has not added the
					// header.
					foreach (Control child in containerControl.Controls)
					{
						if (child is WinXPFloatingBarContainerHeader)
						{
							return (WinXPFloatingBarContainerHeader)child;
						}
					}
				}
				return null;
			}
			//Gets CaptionControl's size
			public Size CaptionControlSize(IBarContainer container)
			{
				WinXPFloatingBarContainerHeader headerControl = 
					CaptionControl(container);

				Size headerSize;

				if (headerControl != null)
				{
					headerSize = headerControl.MinimumSize;
				}
				else
				{
					// With no header the caption falls back to 2x2, which keeps the margin math
					// below non-zero.
					headerSize = new Size(2, 2);
				}

				Control containerControl = container.Control;
				if (containerControl != null)
				{
					// Stretches the caption across the container's inner width, but never below
					// the header's minimum. Example: container 120 wide gives 120 - 3 - 3 = 114; a
					// header with minimum width 130 keeps 130.
					headerSize.Width = Math.Max(headerSize.Width, containerControl.Width - NonBarItemsLeftMargin(container) - NonBarItemsRightMargin(container)); 
				}
				
				return headerSize;
			}
			/// <summary>
			/// Unlike CaptionControlSize, this does not stretch to the current width, so
			/// NonBarItemsMinimumWidth does not depend on the container's present size.
			/// </summary>
			public Size MinimumCaptionControlSize(IBarContainer container)
			{
				WinXPFloatingBarContainerHeader headerControl = 
					CaptionControl(container);

				Size headerSize;

				if (headerControl != null)
				{
					headerSize = headerControl.MinimumSize;
				}
				else
				{
					headerSize = new Size(2, 2);
				}
				
				return headerSize;
			}
			//height of top margin between container and items
			public int NonBarItemsTopMargin(IBarContainer container)
			{
				// The caption sits inside the top margin. Example: a 16 pixel header gives a 20
				// pixel top margin.
				return 4 + CaptionControlSize(container).Height;
			}
			//container's minimum width
			public int NonBarItemsMinimumWidth(IBarContainer container)
			{
				// Example: a header with minimum width 80 gives a container minimum width of 80 +
				// 3 + 3 = 86.
				return 
					MinimumCaptionControlSize(container).Width +
						NonBarItemsLeftMargin(container) +
							NonBarItemsRightMargin(container);
			}
			//width of left margin between container and items
			public int NonBarItemsLeftMargin(IBarContainer container)
			{
				return 3;
			}
			//width of right margin between container and items
			public int NonBarItemsRightMargin(IBarContainer container)
			{
				return 3;
			}
			//height of bottom margin between container and items
			public int NonBarItemsBottomMargin(IBarContainer container)
			{
				return 3;
			}
			//if container hasn't bars this is minimum bounds
			public Size EmptyBarsBounds(IBarContainer container)
			{
				return new Size(CaptionControlSize(container).Width, 30);
			}
			//returns size of all non item controls
			public Size NonBarItemsSize(IBarContainer container)
			{
				// Width is the two side margins (6). Height adds top and bottom margins plus one 1
				// pixel separator per gap between bars. Example: a 16 pixel header and 3 bars give
				// 20 + 3 + 2 = 25.
				return new Size(
					NonBarItemsRightMargin(container) + NonBarItemsLeftMargin(container),
					NonBarItemsTopMargin(container) + NonBarItemsBottomMargin(container) +
					(container.BarControls.Count - 1) * BarsSeparatorHeight(container) );
			}
			//Initialize non item controls in container
			public void InitializeNonBarControls(IBarContainer container)
			{
					// Does nothing until the container has a control. Otherwise it adds the four
					// border strips and the caption header, which CaptionControl later finds by
					// type.
					Control containerControl = container.Control;
					if (containerControl == null)
						return;
					containerControl.Controls.Add(new WinXPFloatingBarContainerTopBorder());
					containerControl.Controls.Add(new WinXPFloatingBarContainerBottomBorder());
					containerControl.Controls.Add(new WinXPFloatingBarContainerLeftBorder());
					containerControl.Controls.Add(new WinXPFloatingBarContainerRightBorder());
					containerControl.Controls.Add(new WinXPFloatingBarContainerHeader(container));
			}
			//Layout those controls
			public void LayoutNonBarControls(IBarContainer container)
			{
				// Only the header height is set here, taken from CaptionControlSize.
				WinXPFloatingBarContainerHeader headerControl = 
					CaptionControl(container);
				if (headerControl != null)
				{
					headerControl.Height = CaptionControlSize(container).Height;
				}
			}

			/// <summary>
			/// Draws nothing; the visible frame and caption are the child controls added in
			/// InitializeNonBarControls.
			/// </summary>
			public void PaintNonBarItems(IBarContainer container, PaintEventArgs e)
			{
			}
		}
		#endregion class FloatingBarContainerSkin

		#region class PopupBarContainerSkin
		/// <summary>
		/// Layout rules for popup containers. There is no caption and no separator between bars,
		/// the sides are 1 pixel and top and bottom are 2 pixels, so NonBarItemsSize is always 2 by
		/// 4 whatever the bar count.
		/// </summary>
		private class PopupBarContainerSkin : IBarContainerSkin
		{
			private WinXPSkin WinXPSkin;
			public PopupBarContainerSkin(WinXPSkin parent)
			{
				WinXPSkin = parent;
			}
			public Control CreateContainerControl()
			{
				return new WinXPPopupBarContainerControl();
			}
			//returns height of separator between bars
			public int BarsSeparatorHeight(IBarContainer container)
			{
				return 0;
			}
			//returns caption control from container control
			public WinXPFloatingBarContainerHeader CaptionControl(IBarContainer container)
			{
				return null;
			}
			//Gets CaptionControl's size
			public Size CaptionControlSize(IBarContainer container)
			{
				return Size.Empty;
			}
			//height of top margin between container and items
			public int NonBarItemsTopMargin(IBarContainer container)
			{
				return 2;
			}
			//container's minimum width
			public int NonBarItemsMinimumWidth(IBarContainer container)
			{
				return 0;
			}
			//width of left margin between container and items
			public int NonBarItemsLeftMargin(IBarContainer container)
			{
				return 1;
			}
			//width of right margin between container and items
			public int NonBarItemsRightMargin(IBarContainer container)
			{
				return 1;
			}
			//height of bottom margin between container and items
			public int NonBarItemsBottomMargin(IBarContainer container)
			{
				return 2;
			}
			//if container hasn't bars this is minimum bounds
			public Size EmptyBarsBounds(IBarContainer container)
			{
				return Size.Empty;
			}
			//returns size of all non item controls
			public Size NonBarItemsSize(IBarContainer container)
			{
				return new Size(
					NonBarItemsRightMargin(container) + NonBarItemsLeftMargin(container),
					NonBarItemsTopMargin(container) + NonBarItemsBottomMargin(container) +
					(container.BarControls.Count - 1) * BarsSeparatorHeight(container) );
			}
			//Initialize non item controls in container
			public void InitializeNonBarControls(IBarContainer container)
			{
				// Adds the four popup border strips as child controls, but only once the container
				// has a control.
				Control containerControl = container.Control;
				if (containerControl == null)
					return;
				containerControl.Controls.Add(new WinXPPopupBarContainerTopBorder());
				containerControl.Controls.Add(new WinXPPopupBarContainerBottomBorder());
				containerControl.Controls.Add(new WinXPPopupBarContainerLeftBorder());
				containerControl.Controls.Add(new WinXPPopupBarContainerRightBorder());
			}
			//Layout those controls
			public void LayoutNonBarControls(IBarContainer container)
			{
			}

			public void PaintNonBarItems(IBarContainer container, PaintEventArgs e)
			{
			}
		}
		#endregion class PopupBarContainerSkin

		#region class BarSkin
		/// <summary>
		/// Shared base for the menu, tool and popup bar skins. It gives 2 pixel margins on each
		/// side, which match the 4x4 NonItemsSize total, and paints a one pixel frame. Subclasses
		/// supply the role-specific control factories.
		/// </summary>
		private abstract class BarSkin : IBarSkin
		{
			private WinXPSkin WinXPSkin;
			public BarSkin(WinXPSkin parent)
			{
				WinXPSkin = parent;
			}

			/// <summary>
			/// A control that is not a BarControl gets a MenuHeight square. A horizontal bar is at
			/// least 26 wide and MenuHeight tall, and a vertical bar swaps the two.
			/// </summary>
			public virtual Size MinimumBounds(Control bar)
			{
				BarControl barControl = bar as BarControl;
				if (barControl == null)
				{
					return new Size(SystemInformation.MenuHeight, SystemInformation.MenuHeight);
				}
				if (barControl.BarItemsLayout == BarItemsLayout.Horizontal)
				{
					return new Size(26, SystemInformation.MenuHeight);
				}
				else
				{
					return new Size(SystemInformation.MenuHeight, 26);
				}
			}
			public virtual Size NonItemsSize(Control bar)
			{
				return new Size(4, 4);
			}
			public virtual int NonItemsLeftMargin(Control bar)
			{
				return 2;
			}
			public virtual int NonItemsTopMargin(Control bar)
			{
				return 2;
			}
			public virtual int NonItemsRightMargin(Control bar)
			{
				return 2;
			}
			public virtual int NonItemsBottomMargin(Control bar)
			{
				return 2;
			}
			public Control CreateBarDragControl(Control bar)
			{
				// The drag grip is parented to the bar as soon as it is created.
				Control control = new WinXPBarDragControl();
				control.Parent = bar;
				return control;
			}
			public virtual Control CreateCustomizeControl(Control bar)
			{
				// The bar passed in must be a BarControl, since its Bar is handed to the customize
				// control.
				Control control = new WinXPBarCustomizeControl(((BarControl)bar).Bar);
				control.Parent = bar ;
				return control ;
			}
			public abstract Control CreateBarControl(IBar bar);
			public abstract Control CreateSubBarControl(Control bar, IBar item);
			public abstract Control CreateBarItemControl(Control bar, IBarItem item);
			public virtual void PaintNonBarItems(Control container, PaintEventArgs e)
			{
				// Fills the outer one pixel ring with the Control color. The right and bottom
				// rectangles reach past the edge, and drawing beyond the surface is clipped.
				Graphics graphics_ = e.Graphics;
				Size size_ = container.Size;
				graphics_.FillRectangle(SystemBrushes.Control, new Rectangle(0, 0, size_.Width, 1));
				graphics_.FillRectangle(SystemBrushes.Control, new Rectangle(0, 0, 1, size_.Height));
				graphics_.FillRectangle(SystemBrushes.Control, new Rectangle(0, size_.Height-1, size_.Width, size_.Height));
				graphics_.FillRectangle(SystemBrushes.Control, new Rectangle(size_.Width-1, 0, size_.Width, size_.Height));

				// After shrinking by 2, the width and height are the inner corner coordinates. The
				// four single pixels round off the frame's corners. Example: 100x30 gives corners
				// at (1,1), (1,28), (98,1) and (98,28).
				size_ -= new Size(2, 2);
				graphics_.FillRectangle(SystemBrushes.Control, new Rectangle(1, 1, 1, 1));
				graphics_.FillRectangle(SystemBrushes.Control, new Rectangle(1, size_.Height, 1, 1));
				graphics_.FillRectangle(SystemBrushes.Control, new Rectangle(size_.Width, 1, 1, 1));
				graphics_.FillRectangle(SystemBrushes.Control, new Rectangle(size_.Width, size_.Height, 1, 1));
			}
			public virtual Control CreateSeparator(Control bar, IBarItem item)
			{
				return new WinXPBarItemSeparator(item);
			}
			public virtual Control CreateRASeparator(Control bar, IBarItem item)
			{
				// The right-aligned separator control exists only while the bar manager is in
				// customize or design mode. Without a bar manager it is never created.
				if (item.BarManager == null || 
					(!item.BarManager.InCustomizeMode &&
					!item.BarManager.InDesignMode))
					return null;

				return new WinXPBarItemRASeparator(item);
			}
			public virtual Control CreateMDISysBar(Control bar, IBarItem item)
			{
				// The item must also implement IBar for this cast.
				return new WinXPMDISysBar((IBar)item);
			}
			public virtual Control CreateMDICloseBarItem(Control bar, IBarItem item)
			{
				return new WinXPMDICloseBarItem(item);
			}
			public virtual Control CreateMDIMinimizeBarItem(Control bar, IBarItem item)
			{
				return new WinXPMDIMinimizeBarItem(item);
			}
			public virtual Control CreateMDIRestoreBarItem(Control bar, IBarItem item)
			{
				return new WinXPMDIRestoreBarItem(item);
			}
		}
		#endregion class BarSkin

		#region class MenuBarSkin
		/// <summary>
		/// Menu bars use menu item controls and are never thinner than 24 pixels across their
		/// items.
		/// </summary>
		private class MenuBarSkin : BarSkin
		{
			public MenuBarSkin(WinXPSkin parent) : base(parent)
			{
			}
			public override Control CreateBarControl(IBar bar)
			{
				return new WinXPMenuBarControl(bar);
			}
			public override Control CreateSubBarControl(Control bar, IBar item)
			{
				return new WinXPMenuSubBarControl(item);
			}
			public override Control CreateBarItemControl(Control bar, IBarItem item)
			{
				return new WinXPMenuBarItemControl(item);
			}
			public override Size MinimumBounds(Control bar)
			{
				Size basic_ = base.MinimumBounds(bar);
				BarControl barControl = bar as BarControl;
				if (barControl == null)
					return basic_;

				if (barControl.BarItemsLayout == BarItemsLayout.Horizontal)
				{
					return new Size(basic_.Width, Math.Max(basic_.Height, 24));
				}
				else
				{
					// The base vertical width is MenuHeight, so this equals the base width raised
					// to at least 24. Example: a MenuHeight of 19 gives 24.
					return new Size(Math.Max(SystemInformation.MenuHeight, 24), basic_.Height);
				}
			}
		}
		#endregion class MenuBarSkin

		#region class ToolBarSkin
		/// <summary>
		/// Toolbars take every layout rule from BarSkin and only choose the toolbar control types.
		/// </summary>
		private class ToolBarSkin : BarSkin
		{
			public ToolBarSkin(WinXPSkin parent) : base(parent)
			{
			}
			public override Control CreateBarControl(IBar bar)
			{
				return new WinXPToolBarControl(bar);
			}
			public override Control CreateSubBarControl(Control bar, IBar item)
			{
				return new WinXPToolSubBarControl(item);
			}
			public override Control CreateBarItemControl(Control bar, IBarItem item)
			{
				return new WinXPToolBarItemControl(item);
			}
		}
		#endregion class ToolBarSkin

		#region class PopupBarSkin
		/// <summary>
		/// Popup bars have no margins, frame painting or customize control. Their MDI system
		/// entries become ordinary popup sub bars and popup items.
		/// </summary>
		private class PopupBarSkin : BarSkin
		{
			public PopupBarSkin(WinXPSkin parent) : base(parent)
			{
			}
			public override Control CreateBarControl(IBar bar)
			{
				return new WinXPPopupBarControl(bar);
			}
			public override Control CreateSubBarControl(Control bar, IBar item)
			{
				return new WinXPPopupSubBarControl(item);
			}
			public override Control CreateSeparator(Control bar, IBarItem item)
			{
				return new WinXPPopupBarItemSeparator(item);
			}
			public override Control CreateBarItemControl(Control bar, IBarItem item)
			{
				return new WinXPPopupBarItemControl(item);
			}
			public override Control CreateCustomizeControl(Control bar)
			{
				return null;
			}
			public override void PaintNonBarItems(Control container, PaintEventArgs e)
			{
			}
			public override Size MinimumBounds(Control bar)
			{
				// A popup with items imposes no minimum. An empty popup is 4 menu heights wide and
				// one tall, for example 76x19 when MenuHeight is 19. The bar must be a BarControl.
				if (((BarControl)bar).Bar.BarItems.Count > 0)
					return Size.Empty;
				
				return new Size(SystemInformation.MenuHeight*4, SystemInformation.MenuHeight);
			}
			public override Size NonItemsSize(Control bar)
			{
				return Size.Empty;
			}
			public override int NonItemsLeftMargin(Control bar)
			{
				return 0;
			}
			public override int NonItemsTopMargin(Control bar)
			{
				return 0;
			}
			public override int NonItemsRightMargin(Control bar)
			{
				return 0;
			}
			public override int NonItemsBottomMargin(Control bar)
			{
				return 0;
			}
			//Create MDI System bar for popup menu
			public override Control CreateMDISysBar(Control bar, IBarItem item)
			{
				// In a popup the MDI system bar is a plain popup sub bar, so the item must
				// implement IBar.
				return CreateSubBarControl(bar, (IBar)item);
			}
			//Create bar item contorols for MDISys Popup bar
			public override Control CreateMDICloseBarItem(Control bar, IBarItem item)
			{
				// The MDI close, minimize and restore items become normal popup item controls, not
				// the dedicated MDI buttons that BarSkin creates.
				return CreateBarItemControl(bar, item);
			}
			public override Control CreateMDIMinimizeBarItem(Control bar, IBarItem item)
			{
				return CreateBarItemControl(bar, item);
			}
			public override Control CreateMDIRestoreBarItem(Control bar, IBarItem item)
			{
				return CreateBarItemControl(bar, item);
			}
		}
		#endregion class PopupBarSkin
	}
}
