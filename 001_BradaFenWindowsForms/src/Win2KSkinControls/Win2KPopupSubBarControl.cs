/*
 * Popup sub bar control that uses the popup item core, so it lays out its column widths as popup
 * items do. LeftPartWidth and MiddlePartWidth only forward to that core; the casts depend on Core
 * being the Win2KPopupSubBarControlCore made by CreateCore, which derives from the popup item
 * core.
 */
using System.Windows.Forms;

namespace BradaFen.Windows.Forms.Win2KSkinControls
{
	internal class Win2KPopupSubBarControl : Win2KSubBarControl
	{
		public Win2KPopupSubBarControl(IBar item)
			: base(item)
		{
		}

		protected override Win2KBarItemControl.Win2KBarItemControlCore CreateCore()
		{
			return new Win2KPopupSubBarControlCore(this);
		}

		public int LeftPartWidth
		{
			get
			{
				return ((Win2KPopupBarItemControl.Win2KPopupBarItemControlCore)base.Core).LeftPartWidth;
			}
			set
			{
				((Win2KPopupBarItemControl.Win2KPopupBarItemControlCore)base.Core).LeftPartWidth = value;
			}
		}

		public int MiddlePartWidth
		{
			get
			{
				return ((Win2KPopupBarItemControl.Win2KPopupBarItemControlCore)base.Core).MiddlePartWidth;
			}
			set
			{
				((Win2KPopupBarItemControl.Win2KPopupBarItemControlCore)base.Core).MiddlePartWidth = value;
			}
		}

		internal class Win2KPopupSubBarControlCore : Win2KPopupBarItemControl.Win2KPopupBarItemControlCore
		{
			public Win2KPopupSubBarControlCore(BarItemControl impl)
				: base(impl)
			{
			}
		}
	}
}
