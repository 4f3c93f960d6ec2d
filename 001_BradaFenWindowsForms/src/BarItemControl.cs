using System;
using System.ComponentModel;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;

namespace BradaFen.Windows.Forms
{
	/// <summary>
	/// Base of every control that shows one bar item. It tracks the pointer and the pressed state
	/// from the manager's input calls, clicks the item on release or Enter, shows the tooltip, and
	/// re-measures or repaints when a property of the item changes; skins draw it through
	/// DrawFocusRect and DrawContent.
	/// </summary>
	internal abstract class BarItemControl : CoolBarsControlBase
	{
		internal static BarItemControl dragDropItem = null;
		internal static bool inCustomizeDragDropLoop = false;

		internal enum ViewState
		{
			NORMAL,
			HIGHLIGHTED,
			PRESSED,
			DISABLED
		}

		private IBarItem barItem;
		private bool pressed = false;
		private bool mouseOver = false;
		private Control prevParent = null;
		private PropertyChangedEventHandler ItemPropertyChangedHandler;
		private EventHandler ParentSizeChangedHandler;

		public BarItemControl(IBarItem item)
		{
			barItem = item;
			SetStyle(ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint | ControlStyles.DoubleBuffer | ControlStyles.ResizeRedraw, true);
			ParentSizeChangedHandler = new EventHandler(OnParentSizeChangedEvent);
			ItemPropertyChangedHandler = new PropertyChangedEventHandler(OnItemPropertyChangedEvent);
			if(item != null)
				item.PropertyChanged += ItemPropertyChangedHandler;
		}

		protected override void Dispose(bool disposing)
		{
			if(disposing)
			{
				if(barItem != null)
				{
					barItem.PropertyChanged -= ItemPropertyChangedHandler;
					barItem.OnControlDisposed(this);
				}
				if(prevParent != null)
					prevParent.SizeChanged -= ParentSizeChangedHandler;
				prevParent = null;
				if(dragDropItem == this)
					dragDropItem = null;
			}
			base.Dispose(disposing);
		}

		public IBarItem BarItem
		{
			get { return barItem; }
		}

		public virtual BarControl BarControl
		{
			get { return Parent as BarControl; }
		}

		public IBar ParentBar
		{
			get { return BarControl == null ? null : BarControl.Bar; }
		}

		public override ICoolBarsUIItem CoolBarsItem
		{
			get { return barItem; }
		}

		public override IBarManager BarManager
		{
			get { return barItem == null || barItem.BarManager == null ? CoolBarsCore.DefaultManager : barItem.BarManager; }
		}

		/// <summary>The size the item needs; the bar starts each item at it.</summary>
		public new abstract Size MinimumSize { get; }

		#region State and painting
		public virtual bool IsPressed
		{
			get { return pressed; }
		}

		public virtual bool IsHighlighted
		{
			get { return mouseOver || InputFocused; }
		}

		public virtual bool IsMouseOver
		{
			get { return mouseOver; }
		}

		protected void SetPressed(bool value)
		{
			if(pressed == value)
				return;
			pressed = value;
			Invalidate();
		}

		protected virtual ViewState CurrentViewState
		{
			get
			{
				if(IsPressed && IsMouseOver)
					return ViewState.PRESSED;
				return IsHighlighted ? ViewState.HIGHLIGHTED : ViewState.NORMAL;
			}
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			base.OnPaint(e);
			ViewState state = CurrentViewState;
			if(state == ViewState.HIGHLIGHTED || state == ViewState.PRESSED)
				DrawFocusRect(e.Graphics);
			DrawContent(e.Graphics);
		}

		protected virtual void DrawFocusRect(Graphics graphics)
		{
		}

		protected virtual void DrawContent(Graphics graphics)
		{
		}

		protected override void OnParentChanged(EventArgs e)
		{
			if(prevParent != null)
				prevParent.SizeChanged -= ParentSizeChangedHandler;
			base.OnParentChanged(e);
			prevParent = Parent;
			if(prevParent != null)
				prevParent.SizeChanged += ParentSizeChangedHandler;
		}

		private void OnParentSizeChangedEvent(object sender, EventArgs e)
		{
			OnParentSizeChanged();
		}

		protected virtual void OnParentSizeChanged()
		{
		}

		private void OnItemPropertyChangedEvent(object sender, PropertyInfo prop)
		{
			if(!IsDisposed)
				OnItemPropertyChanged(sender, prop);
		}

		/// <summary>
		/// A change of what the item measures (text, shortcut, image) rebuilds the bar, as the
		/// item's size may change; any other change repaints the item.
		/// </summary>
		protected virtual void OnItemPropertyChanged(object sender, PropertyInfo prop)
		{
			BarControl bar = BarControl;
			if(bar != null && (prop.Name == "Label" || prop.Name == "Shortcut" || prop.Name == "ImageIndex" || prop.Name.StartsWith("AlwaysShow")))
				bar.RefreshBar();
			else
				Invalidate();
		}
		#endregion

		#region Input
		/// <summary>The item's tooltip text, with its shortcut when the manager asks for it.</summary>
		protected virtual string ToolTipText
		{
			get
			{
				string text = (BarItem.TooltipText ?? "").Replace("&", "");
				if(BarManager.ShowShortcutInToolTips && BarItem.Shortcut != Shortcut.None)
					text += " (" + ShortcutToString(BarItem.Shortcut) + ")";
				return text;
			}
		}

		/// <summary>
		/// Within a popup, or on a bar whose popups follow the pointer, the item under the pointer
		/// takes the input focus.
		/// </summary>
		public override void OnMouseEnter()
		{
			mouseOver = true;
			BarControl bar = BarControl;
			if(bar != null && !InCustomizeMode)
			{
				bar.ToolTip.SetToolTip(this, BarManager.ShowToolTips ? ToolTipText : null);
				if(CanControlUIChain && !InputFocused && (bar.Parent is PopupBarContainerControl || bar.ExpandChilds))
					FocusInput();
			}
			Invalidate();
		}

		public override void OnMouseLeave()
		{
			mouseOver = false;
			Invalidate();
		}

		public override void OnMouseMove(Point p)
		{
			bool over = ClientRectangle.Contains(p);
			if(over == mouseOver)
				return;
			mouseOver = over;
			Invalidate();
		}

		public override void OnMouseDown(Point p)
		{
			if(!ClientRectangle.Contains(p))
			{
				DefaultMouseClickBehavior(p);
				return;
			}
			if(InCustomizeMode)
			{
				FocusInput();
				if(ParentBar != null && ParentBar.IsDDSource && BarItem.Customizable)
					DoCustomizeDrag();
			}
			else if(!BarItem.Disabled)
			{
				FocusInput();
				SetPressed(true);
			}
		}

		/// <summary>
		/// Drags the item to another place, onto another bar (see BarControl.OnDragDrop) or, when its
		/// bar lets items move, off the bar, which takes it away. Escape ends the drag with no change.
		/// </summary>
		private void DoCustomizeDrag()
		{
			IBar bar = ParentBar;
			int index = 0;
			foreach(Control control in Parent.Controls)
				if(control == this)
					break;
				else if(control is BarItemControl)
					index++;
			dragDropItem = this;
			inCustomizeDragDropLoop = true;
			DragDropEffects effect;
			try
			{
				effect = DoDragDrop(BarItem, BarControl.AllowedItemDDEffects);
			}
			finally
			{
				inCustomizeDragDropLoop = false;
			}
			if(effect == DragDropEffects.None && dragDropItem == this && bar.AllowedDDEffects == DragDropEffects.Move)
			{
				if(index < bar.BarItems.Count && bar.BarItems[index] == BarItem)
					((System.Collections.IList)bar.BarItems).RemoveAt(index);
				else
					bar.BarItems.Remove(BarItem);
			}
			dragDropItem = null;
		}

		/// <summary>
		/// The press a customize drag started with reaches the control after the drag, which took
		/// its release: the control keeps no mouse capture, or the next press would go to it.
		/// </summary>
		protected override void OnMouseDown(MouseEventArgs e)
		{
			base.OnMouseDown(e);
			if(InCustomizeMode)
				Capture = false;
		}

		/// <summary>
		/// A release over the item clicks it when it was pressed there, or anywhere in a popup,
		/// where the press may have started on the item that opened it.
		/// </summary>
		public override void OnMouseUp(Point p)
		{
			bool click = IsPressed || BarControl != null && BarControl.Parent is PopupBarContainerControl;
			SetPressed(false);
			if(!ClientRectangle.Contains(p))
				DefaultMouseClickBehavior(p);
			else if(click)
				FireItemClick();
		}

		/// <summary>
		/// A click off the item ends the UI action, unless it lands on a control of the same chain
		/// of bars and popups, which handles it then.
		/// </summary>
		protected override void DefaultMouseClickBehavior(Point p)
		{
			WINAPI.POINT pt;
			Point screen = PointToScreen(p);
			pt.X = screen.X;
			pt.Y = screen.Y;
			Control under = Control.FromHandle(WINAPI.WindowFromPoint(pt));
			while(under != null && !(under is CoolBarsControlBase))
				under = under.Parent;
			if(under == null || ChainRoot((CoolBarsControlBase)under) != ChainRoot(this))
				base.DefaultMouseClickBehavior(p);
		}

		private static CoolBarsControlBase ChainRoot(CoolBarsControlBase control)
		{
			while(control.UIParent != null)
				control = control.UIParent;
			return control;
		}

		/// <summary>Closes the menus, then clicks the item.</summary>
		protected void FireItemClick()
		{
			if(BarItem.Disabled || InCustomizeMode)
				return;
			BarManager.InputFocus = null;
			BarItem.FireClick();
		}

		public override void OnKeystroke(IntPtr vkCode)
		{
			if(vkCode.ToInt32() == (int)Keys.Enter && InputFocused && !InCustomizeMode)
			{
				FireItemClick();
				return;
			}
			base.OnKeystroke(vkCode);
		}

		public override void OnGotInputFocus()
		{
			base.OnGotInputFocus();
			Invalidate();
		}

		public override void OnLostFocus()
		{
			base.OnLostFocus();
			Invalidate();
		}

		/// <summary>The item's access key was pressed on its bar.</summary>
		public virtual void OnHotkeyStroke()
		{
			FocusInput();
			FireItemClick();
		}
		#endregion

		public static string ShortcutToString(Shortcut shortcut)
		{
			if(shortcut == Shortcut.None)
				return "";
			return TypeDescriptor.GetConverter(typeof(Keys)).ConvertToString((Keys)shortcut);
		}
	}
}
