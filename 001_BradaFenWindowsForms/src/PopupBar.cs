using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;

namespace BradaFen.Windows.Forms
{
	/// <summary>
	/// A bar shown as a popup menu: the prototype's items with the popup behaviour, in a popup
	/// container of the skin. It lives as long as its container.
	/// </summary>
	internal class PopupBar : MutantBar, IBarInternal
	{
		private IBarContainer container = null;

		public PopupBar(IBar bar) : base(bar)
		{
			Behavior = BarManager.DefaultPopupBarBehavior;
		}

		IBarContainer IBarInternal.BarContainer
		{
			get { return container; }
		}

		/// <summary>Opens the popup beside the item control that owns it.</summary>
		BarControl IBarInternal.Popup(BarItemControl parent)
		{
			return Show(parent, Point.Empty);
		}

		/// <summary>Opens the popup at a screen point, holding the input focus.</summary>
		public override Control Popup(Point point)
		{
			BarControl bar = Show(null, point);
			bar.FocusInput();
			return bar;
		}

		private BarControl Show(Control owner, Point point)
		{
			container = (IBarContainer)Skin.PopupBarContainer.CreateContainerControl();
			container.BarManager = BarManager;
			container.Parent = owner;
			container.Control.Location = point;
			container.Control.Disposed += new EventHandler(OnContainerDisposed);
			BarControl bar = (BarControl)CreateControl();
			bar.Parent = container.Control;
			Skin.CreateShadowWindow(container.Control);
			return bar;
		}

		private void OnContainerDisposed(object sender, EventArgs e)
		{
			Dispose();
		}
	}
}
