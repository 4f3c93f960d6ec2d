/*
 * Win2K-skinned bar controls for toolbars, menu bars and popup menus. Each picks its skin branch
 * from SkinRoot and resets its back colour on refresh: movable bars use the skin colour, and fixed
 * ones use the system control colour. Popup bars stack items vertically and share column widths
 * across all items, keeping each width cached until the items change or the bar is refreshed.
 */
using System;
using System.Windows.Forms;
using System.Drawing;

namespace BradaFen.Windows.Forms.Win2KSkinControls
{
	internal abstract class Win2KBarControl : BarControl
	{
		public Win2KBarControl(IBar bar) : base(bar) {
			this.BackColor = bar.Moveable ? Win2KSkin.Colors.BarControlBack : SystemColors.Control;
		}

		protected override Control CreateDropTargetControl() {
			return new DropTargetControlImpl(this);
		}

		/// <summary>
		/// Hidden 2-pixel marker that shows where a dragged item would drop. In a horizontal layout
		/// it is a thin vertical line as tall as the bar; otherwise it is a horizontal line as wide
		/// as the bar.
		/// </summary>
		internal class DropTargetControlImpl : Control
		{
			public DropTargetControlImpl(BarControl parent) : base() {
				this.Visible = false;

				this.Parent = parent;

				this.CreateControl();

				if (Parent.BarItemsLayout == BarItemsLayout.Horizontal)
					this.Size = new Size(2, Parent.Height);
				else
					this.Size = new Size(Parent.Width, 2);
				this.Location = Point.Empty;
				this.BackColor = Color.Red;

				// Index 0 puts the marker on top of the bar's item controls.
				Parent.Controls.SetChildIndex(this, 0);
			}

			public new BarControl Parent {
				get {
					return base.Parent as BarControl;
				}
				set {
					base.Parent = value;
				}
			}

			protected override void OnVisibleChanged(EventArgs e) {
				base.OnVisibleChanged(e);

				// Hiding the marker also releases its window handle.
				if (!this.Visible && this.IsHandleCreated)
					DestroyHandle();
			}
		}
	}

	internal class Win2KToolBarControl : Win2KBarControl
	{
		public Win2KToolBarControl(IBar bar) : base(bar) {}

		public override IBarSkin Skin {
			get {
				return SkinRoot == null ? null : SkinRoot.ToolBar;
			}
		}

		public override void RefreshBar() {
			this.BackColor = Bar == null || Bar.Moveable ? Win2KSkin.Colors.BarControlBack : SystemColors.Control;

			base.RefreshBar();
		}
	}

	internal class Win2KMenuBarControl : Win2KBarControl
	{
		public Win2KMenuBarControl(IBar bar) : base(bar) {}

		public override IBarSkin Skin {
			get {
				return SkinRoot == null ? null : SkinRoot.MenuBar;
			}
		}

		public override void RefreshBar() {
			this.BackColor = Bar == null || Bar.Moveable ? Win2KSkin.Colors.BarControlBack : SystemColors.Control;

			base.RefreshBar();
		}
	}

	internal class Win2KPopupBarControl : Win2KBarControl
	{
		private int leftPartWidth = -1;
		private int middlePartWidth = -1;

		public Win2KPopupBarControl(IBar bar) : base(bar) {
			this.BackColor = SystemColors.ControlLight;
		}

		protected override void CreateBarItemControls() {
			base.CreateBarItemControls();

			// The first and last items grow by 1 pixel, which gives the menu a margin at its top
			// and bottom.
			if (Controls.Count > 0) {
				Controls[Controls.Count - 1].Height += 1;
				Controls[0].Height += 1;
			}
		}

		/// <summary>
		/// Clears the cached widths before layout. The bar width then becomes left + middle + 18,
		/// and every child is stretched to it so all rows span the full menu.
		/// </summary>
		public override void LayoutItems() {
			leftPartWidth = middlePartWidth = -1;

			base.LayoutItems();

			if (Bar.BarItems.Count > 0) {
				this.Width = LeftPartWidth + MiddlePartWidth + RightPartWidth;
				foreach (Control bic in Controls) bic.Width = this.Width;
			}
		}

		protected override void OnBarItemsAtered(object collection, 
			BradaFen.Collections.CollectionAlteredAction action, object item) 
		{
			leftPartWidth = middlePartWidth = -1;
			base.OnBarItemsAtered(collection, action, item);
		}

		public override BarItemsLayout BarItemsLayout {
			get {
				return BarItemsLayout.Vertical;
			}
		}

		public override IBarSkin Skin {
			get {
				return SkinRoot == null ? null : SkinRoot.PopupBar;
			}
		}

		public override void RefreshBar() {
			this.BackColor = SystemColors.ControlLight;
			leftPartWidth = middlePartWidth = -1;

			base.RefreshBar();
		}

		/// <summary>
		/// A value of -1 means not yet computed. The widest LeftPartWidth among the items is cached
		/// and then written back to every item so their columns line up. Items reporting 20, 26 and
		/// 22 all receive 26.
		/// </summary>
		public int LeftPartWidth {
			get {
				if (leftPartWidth == -1) 
					SetPropValue("LeftPartWidth", leftPartWidth = CalcMaxPropValue("LeftPartWidth"));
				return leftPartWidth;
			}
		}

		public int MiddlePartWidth {
			get {
				if (middlePartWidth == -1) 
					SetPropValue("MiddlePartWidth", middlePartWidth = CalcMaxPropValue("MiddlePartWidth"));
				return middlePartWidth;
			}
		}

		public int RightPartWidth {
			get {
				return 18;
			}
		}

		/// <summary>
		/// Reads the named int property by reflection and skips controls that lack it. It returns 0
		/// when no item has the property.
		/// </summary>
		protected int CalcMaxPropValue(string name) {
			int nMaxValue = 0;

			foreach (Control ctrl in Controls) {
				BarItemControl bic = ctrl as BarItemControl;
				if (bic != null) {
					System.Reflection.PropertyInfo pi = bic.GetType().GetProperty(name);
					if (pi != null) {
						int nValue = (int)pi.GetValue(bic, null);
						if (nValue > nMaxValue) nMaxValue = nValue;
					}
				}
			}

			return nMaxValue;
		}

		protected void SetPropValue(string name, int val) {
			foreach (Control ctrl in Controls) {
				BarItemControl bic = ctrl as BarItemControl;
				if (bic != null) {
					System.Reflection.PropertyInfo pi = bic.GetType().GetProperty(name);
					if (pi != null) 
						pi.SetValue(bic, val, new object[0]);
				}
			}
		}

	}
}
