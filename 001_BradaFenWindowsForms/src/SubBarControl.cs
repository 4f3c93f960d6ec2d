using System;
using System.Drawing;
using System.Windows.Forms;

namespace BradaFen.Windows.Forms
{
	/// <summary>
	/// Item control of a bar placed in another bar: it opens the bar as a popup on a click, on the
	/// key that leads into it, on its access key, on hover inside a popup, or on focus while its
	/// bar already shows popups. The popup closes when the input focus leaves it.
	/// </summary>
	internal abstract class SubBarControl : BarItemControl
	{
		private BarControl popupBarControl = null;
		private EventHandler PopupDisposedHandler;

		public SubBarControl(IBar bar) : base(bar)
		{
			PopupDisposedHandler = new EventHandler(OnPopupDisposed);
		}

		protected override void Dispose(bool disposing)
		{
			if(disposing)
				HidePopup(false);
			base.Dispose(disposing);
		}

		public bool IsInPopupLoop
		{
			get { return popupBarControl != null; }
		}

		public BarControl PopupBarControl
		{
			get { return popupBarControl; }
		}

		/// <summary>Raised when the popup opens, so the bar opens its other popups on focus.</summary>
		public event EventHandler ShowChildPopup;
		public event EventHandler HideChildPopup;

		public void DoPopup()
		{
			if(IsInPopupLoop || BarControl != null && BarControl.PreventChildPopups)
				return;
			popupBarControl = Popup();
			if(popupBarControl == null)
				return;
			popupBarControl.Disposed += PopupDisposedHandler;
			if(ShowChildPopup != null)
				ShowChildPopup(this, EventArgs.Empty);
			Invalidate();
		}

		protected virtual BarControl Popup()
		{
			return ((IBarInternal)BarItem).Popup(this);
		}

		/// <summary>
		/// Closes the popup. keepExpanded leaves the bar opening popups on focus, as when the focus
		/// moves on to a neighbour item.
		/// </summary>
		public void HidePopup(bool keepExpanded)
		{
			if(!IsInPopupLoop)
				return;
			BarControl popup = popupBarControl;
			popupBarControl = null;
			popup.Disposed -= PopupDisposedHandler;
			(popup.Parent != null ? popup.Parent : popup).Dispose();
			if(!keepExpanded && HideChildPopup != null)
				HideChildPopup(this, EventArgs.Empty);
			if(!IsDisposed)
				Invalidate();
		}

		private void OnPopupDisposed(object sender, EventArgs e)
		{
			popupBarControl = null;
			Invalidate();
		}

		private void PopupAndFocus()
		{
			DoPopup();
			if(!IsInPopupLoop)
				return;
			foreach(Control control in PopupBarControl.Controls)
			{
				BarItemControl item = control as BarItemControl;
				if(item != null && item.CanControlUIChain)
				{
					item.FocusInput();
					return;
				}
			}
		}

		public override bool CancelUIAction()
		{
			bool open = IsInPopupLoop;
			HidePopup(false);
			return base.CancelUIAction() || open;
		}

		protected override void OnUIChainChanged(object sender, EventArgs e)
		{
			base.OnUIChainChanged(sender, e);
			if(!IsInPopupLoop)
				return;
			CoolBarsControlBase active = BarManager.InputFocus as CoolBarsControlBase;
			if(active == null)
			{
				HidePopup(false);
				return;
			}
			for(CoolBarsControlBase c = active; c != null; c = c.UIParent)
				if(c == this)
					return;
			HidePopup(true);
		}

		public override void OnGotInputFocus()
		{
			base.OnGotInputFocus();
			if(BarControl != null && BarControl.ExpandChilds && !InCustomizeMode && !BarItem.Disabled)
				DoPopup();
		}

		public override void OnMouseEnter()
		{
			base.OnMouseEnter();
			if(BarControl != null && BarControl.Parent is PopupBarContainerControl && !InCustomizeMode && !BarItem.Disabled)
				DoPopup();
		}

		/// <summary>A click opens the popup, or closes the menus when it is open already.</summary>
		public override void OnMouseDown(Point p)
		{
			if(!ClientRectangle.Contains(p) || InCustomizeMode || BarItem.Disabled)
			{
				base.OnMouseDown(p);
				return;
			}
			if(IsInPopupLoop)
			{
				if(!(BarControl != null && BarControl.Parent is PopupBarContainerControl))
					BarManager.InputFocus = null;
				return;
			}
			FocusInput();
			DoPopup();
		}

		public override void OnMouseUp(Point p)
		{
			SetPressed(false);
			if(!ClientRectangle.Contains(p))
				DefaultMouseClickBehavior(p);
		}

		/// <summary>
		/// Enter and the key pointing into the popup (down on a horizontal bar, right on a vertical
		/// one) open it on its first item; the opposite key closes it.
		/// </summary>
		public override void OnKeystroke(IntPtr vkCode)
		{
			BarControl bar = BarControl;
			if(InputFocused && !InCustomizeMode && bar != null && !BarItem.Disabled)
			{
				bool horizontal = bar.BarItemsLayout == BarItemsLayout.Horizontal;
				Keys key = (Keys)vkCode.ToInt32();
				if(key == Keys.Enter || key == (horizontal ? Keys.Down : Keys.Right))
				{
					PopupAndFocus();
					return;
				}
				if(key == (horizontal ? Keys.Up : Keys.Left) && IsInPopupLoop)
				{
					HidePopup(false);
					return;
				}
			}
			base.OnKeystroke(vkCode);
		}

		public override void OnHotkeyStroke()
		{
			FocusInput();
			if(!BarItem.Disabled)
				PopupAndFocus();
		}
	}

	/// <summary>
	/// The overflow button at the end of a docked toolbar (and the customize button of a floating
	/// one): its popup shows the bar's items hidden for want of room, then the customize command.
	/// </summary>
	internal abstract class BarCustomizeControl : SubBarControl, IUIInfrastructureSupport
	{
		public BarCustomizeControl(IBar bar) : base(bar)
		{
		}

		public override bool CanControlUIChain
		{
			get { return false; }
		}

		protected override BarControl Popup()
		{
			ItemsBar items = new ItemsBar();
			if(BarControl != null)
				foreach(Control control in BarControl.Controls)
					if(control is BarItemControl && !(control is IUIInfrastructureSupport) && !control.Visible)
						items.BarItems.Add(((BarItemControl)control).BarItem);
			if(!BarManager.DisableCustomization)
			{
				items.BarItems.Add((IBarItem)BarManager.BarItems.Find(Separator.predefinedGuid));
				items.BarItems.Add((IBarItem)BarManager.BarItems.Find(CustomizeBarItem.predefinedGuid));
			}
			BarControl popup = items.BarItems.Count == 0 ? null : ((IBarInternal)items).Popup(this);
			if(popup == null)
				items.Dispose();
			else
				popup.Disposed += delegate { items.Dispose(); };
			return popup;
		}

		private class ItemsBar : UIHiddenBar
		{
			protected override object MakeCoolBarsItemSnapshot()
			{
				return null;
			}
		}
	}
}
