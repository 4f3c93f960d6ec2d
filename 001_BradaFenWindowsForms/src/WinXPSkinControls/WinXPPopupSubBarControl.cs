/*
 * Adds the left-part and middle-part column widths of popup item layout to a sub-bar control by
 * forwarding both properties to its drawing core, which CreateCore always builds as a popup item
 * core.
 */
using System.Drawing.Imaging;
using System.Windows.Forms;

namespace BradaFen.Windows.Forms.WinXPSkinControls
{
	internal class WinXPPopupSubBarControl : WinXPSubBarControl
	{
		public WinXPPopupSubBarControl(IBar item) : base(item)
		{
		}

		protected override WinXPBarItemControl.WinXPBarItemControlCore CreateCore()
		{
			return new WinXPPopupSubBarControlCore(this);
		}

		public int LeftPartWidth
		{
			get
			{
				// The cast holds because CreateCore returns WinXPPopupSubBarControlCore, which
				// derives from WinXPPopupBarItemControlCore.
				return ((WinXPPopupBarItemControl.WinXPPopupBarItemControlCore)Core).LeftPartWidth;
			}
			set
			{
				((WinXPPopupBarItemControl.WinXPPopupBarItemControlCore)Core).LeftPartWidth = value;
			}
		}

		public int MiddlePartWidth
		{
			get
			{
				return ((WinXPPopupBarItemControl.WinXPPopupBarItemControlCore)Core).MiddlePartWidth;
			}
			set
			{
				((WinXPPopupBarItemControl.WinXPPopupBarItemControlCore)Core).MiddlePartWidth = value;
			}
		}

		internal class WinXPPopupSubBarControlCore : WinXPPopupBarItemControl.WinXPPopupBarItemControlCore
		{
			public WinXPPopupSubBarControlCore(BarItemControl impl) : base(impl)
			{
			}
		}
	}
}
