using System;
using System.Windows.Forms;
using System.Drawing;

namespace BradaFen.Windows.Forms
{
	internal abstract partial class CoolBarsControlBase : Control , IInputHandler
	{
		/// <summary>
		/// CS_PARENTDC is the Win32 window class style added in CreateParams; the other constants
		/// are Win32 message ids and virtual-key codes compared with raw values in WndProc and
		/// OnKeystroke.
		/// </summary>
		private const int CS_PARENTDC = 0x0080;
		private const int WM_SETFOCUS = 0x0007;
		private const int WM_KILLFOCUS = 0x0008;
		private const int VK_TAB = 0x09;
		private const int VK_RETURN = 0x0D;
		private const int VK_ESCAPE = 0x1B;
		private const int VK_LEFT = 0x25;
		private const int VK_UP = 0x26;
		private const int VK_RIGHT = 0x27;
		private const int VK_DOWN = 0x28;

		public CoolBarsControlBase()
		{
	        // The delegates are kept in fields so that Dispose can remove the same instances from
	        // the static CoolBarsCore events. A static event keeps every subscriber reachable
	        // until it is removed.
	        UIChainChangedHandler = new EventHandler(OnUIChainChanged);
			CoolBarsCore.UIChainChanged += UIChainChangedHandler;
            OnActivateUIHandler = new ActivateUIEventHandler(OnActivateUIEvent);
			CoolBarsCore.ActivateUI += OnActivateUIHandler;

			// Bars are left out of the tab order and never take the focus; keyboard movement
			// between items goes through OnKeystroke instead.
			TabStop = false;
			SetStyle(ControlStyles.Selectable, false);
		}

		protected override void Dispose( bool disposing )
		{
			// The default manager's input focus is cleared if it points at this control, so the
			// manager is not left holding a disposed control. Both static events are then
			// detached.
			if (disposing)
			{
                if (CoolBarsCore.DefaultManager.InputFocus == this)
                    CoolBarsCore.DefaultManager.InputFocus = null;
                CoolBarsCore.UIChainChanged -= UIChainChangedHandler;
				CoolBarsCore.ActivateUI -= OnActivateUIHandler;
			}
			base.Dispose( disposing );
		}
		
		protected override CreateParams CreateParams
		{
			get
			{
				// CS_PARENTDC sets the window's clipping rectangle to its parent's, which lets the
				// control draw over the parent's area.
				CreateParams result = base.CreateParams;
				result.ClassStyle |= CS_PARENTDC;
				return result;
			}
		}
        public ControlAlign ControlAlign
        {
            get { return this.controlAlign; }
            set { this.controlAlign = value; }
        }
        private ControlAlign controlAlign = ControlAlign.Left;

        public virtual object DesignTimeComponent
        {
            // The object comes from CoolBarsCore by way of this control's abstract CoolBarsItem.
            get { return CoolBarsCore.GetItemCodeBinding(this.CoolBarsItem); }
        }
		bool inputCapture = false;
		public bool InputCapture
		{
			get 
			{ 
				return inputCapture; 
			}
			set 
			{ 
				// Setting true asks the manager for input focus and then rechecks InputFocused, so
				// capture is recorded only if the focus really landed here. Setting false clears
				// the flag and leaves the manager's focus alone.
				if (value)
				{
					FocusInput();
					inputCapture = InputFocused;
					return;
				}
				inputCapture = false;
			}
		}

        protected virtual void OnActivateUIEvent(object sender, bool activate)
        {
            // Forwards the static CoolBarsCore.ActivateUI event to the overridable OnActivateUI
            // hook and ignores the sender.
            OnActivateUI(activate);
        }

        protected virtual void OnActivateUI(bool activate)
        {
        }

        public virtual bool CanControlUIChain
		{
			get 
			{
                // Defers to the Behavior of a parent BarControl; with no such parent or no
                // Behavior the answer is true. OnKeystroke skips items that answer false when it
                // moves between items.
                BarControl bc = this.Parent as BarControl;
                if (bc == null || bc.Behavior == null)
                    return true;
                else
                    return bc.Behavior.CanControlUIChain;
			}
		}

		public bool IsInActiveUIChain
		{
			get 
			{ 
				CoolBarsControlBase active = BarManager == null ? null : BarManager.ActiveControl as CoolBarsControlBase;
				// Unlike IsInUIChain, which counts "no active control" as in the chain, this
				// answers false in that case.
				if (active == null)
					return false;
				return IsInUIChain;
			}
		}

		public virtual CoolBarsControlBase UIParent
		{
			get 
			{ 
				// An item's UI parent is its direct parent. Any other control sits in an
				// IBarContainer, and its UI parent is that container's parent.
				if (this is BarItemControl)
				{
					return Parent as CoolBarsControlBase;
				}
				IBarContainer container = Parent as IBarContainer;
				if (container != null)
					return container.Parent as CoolBarsControlBase;
				return null; 
			}
		}

		public virtual bool IsInUIChain
		{
			get
			{
                // Because && binds before ||, the missing active form only matters outside design
                // mode.
                if (BarManager == null || !BarManager.InDesignMode && Form.ActiveForm == null) 
                    return false;
                CoolBarsControlBase uiParent, active = BarManager.ActiveControl as CoolBarsControlBase;
                if (active == null || active == this)
					return true;

                // The answer is cached per active control and reused for as long as the same
                // instance stays active.
                if (active == lastActiveControl)
					return lastIsInUIChain;
				lastActiveControl = active;

				// An item is judged by its bar, so all items on one bar get their bar's answer.
				CoolBarsControlBase start = (this is BarItemControl ? this.UIParent : this);
				if (start == null)
					return lastIsInUIChain = false;

                // This shortcut covers two cases: the active control is the bar's UI parent, or it
                // sits two levels up through an item control.
                if (start.UIParent == active || start.UIParent is BarItemControl && start.UIParent.UIParent == active)
					return lastIsInUIChain = true;

                // Otherwise the walk goes upward from the active control and succeeds if it
                // reaches start. For example, with active item A on bar B whose UI parent is C,
                // both B and C count as in the chain.
                for (uiParent = active; uiParent != null; uiParent = uiParent.UIParent)
                {
                    if (uiParent == start)
                        return lastIsInUIChain = true;
                }
                return lastIsInUIChain = false;
			}
		}
		bool lastIsInUIChain = false;
		CoolBarsControlBase lastActiveControl = null;

		public static Control CurrentFocus
		{
			get
			{
				// GetFocus returns the window that has focus on the calling thread. FromHandle
				// maps it to a managed Control, or to null when the handle is not one.
				return FromHandle(WINAPI.GetFocus());
			}
		}
		/// <summary>
		/// prevFocus is static and shared by every instance. It is written only while it is still
		/// zero, so the first recorded handle stays.
		/// </summary>
		private static IntPtr prevFocus = IntPtr.Zero;
		public static Control PrevFocus
		{
			get { return Control.FromHandle(prevFocus); }
		}
		public static IntPtr PrevFocusHandle
		{
			get { return prevFocus; }
		}
		protected override void WndProc(ref Message m)
		{
			if (m.Msg == WM_SETFOCUS)
			{
				// For WM_SETFOCUS, wParam is the window that is losing focus.
				if (prevFocus == IntPtr.Zero)
					prevFocus = m.WParam;
			}
            else if (m.Msg == WM_KILLFOCUS)
            {
                // For WM_KILLFOCUS, wParam is the window that gets focus. If that window is not a
                // control in the active UI chain (another kind of window, or none), the UI action
                // is cancelled. Every message still goes on to base.WndProc.
                CoolBarsControlBase ctrl = Control.FromHandle(m.WParam) as CoolBarsControlBase;
                if (ctrl == null || !ctrl.IsInActiveUIChain)
                    CancelUIAction();
            }
			base.WndProc(ref m);
		}

		public virtual bool StartUIAction()
        {
            FocusInput();

			return true;
		}

		/// <summary>
		/// Ends the running UI action: the input focus is dropped, which closes the popups. True
		/// when there was one.
		/// </summary>
		public virtual bool CancelUIAction()
		{
			if (BarManager == null || BarManager.InputFocus == null)
				return false;
			BarManager.InputFocus = null;
			return true;
		}
		ActivateUIEventHandler OnActivateUIHandler;
		EventHandler UIChainChangedHandler;
		protected virtual CoolBarsControlBase PrevInUIChain {get {return Parent as CoolBarsControlBase;}}
		public virtual bool InputFocused
		{
			get { return BarManager != null && BarManager.InputFocus == this; }
		}
		public virtual void FocusInput()
		{
			// BarManager must be set before this is called.
			BarManager.InputFocus = this;
		}
		public virtual void OnMouseEnter()
		{
		}
		public virtual void OnMouseLeave()
		{
		}
		public virtual void OnMouseMove(Point p)
		{
		}

		public virtual void OnMouseDown(Point p)
		{
		}

		public virtual void OnMouseUp(Point p)
		{
		}

		public virtual void OnRMouseDown(Point p)
		{
			// The right and middle buttons share this check; the left-button hooks do nothing
			// here.
			DefaultMouseClickBehavior(p);
		}

		public virtual void OnRMouseUp(Point p)
		{
			DefaultMouseClickBehavior(p);
		}

		public virtual void OnMMouseDown(Point p)
		{
			DefaultMouseClickBehavior(p);
		}
		
		public virtual void OnMMouseUp(Point p)
		{
			DefaultMouseClickBehavior(p);
		}

		protected virtual void DefaultMouseClickBehavior(Point p)
		{
			if (BarManager == null || BarManager.InDesignMode || BarManager.InCustomizeMode)
				return;
			// A press or release outside ClientRectangle drops the input focus and so ends the UI
			// action. The check is skipped when there is no manager or in design or customize
			// mode.
			if (!ClientRectangle.Contains(p))
				BarManager.InputFocus = null;
		}
		public virtual void OnGotInputFocus()
		{
		}

		public virtual void OnLostFocus()
		{
		}

		protected override void OnMouseLeave(EventArgs e)
		{
			base.OnMouseLeave (e);
			// Passes the WinForms event on to the parameterless hook that subclasses override.
			this.OnMouseLeave();
		}

		/// <summary>
		/// These keys are treated as navigation by OnKeystroke; any other key is forwarded or
		/// beeped.
		/// </summary>
		static IntPtr[] navKeys = new IntPtr[] {new IntPtr(VK_TAB), new IntPtr(VK_ESCAPE), new IntPtr(VK_RETURN), new IntPtr(VK_UP), new IntPtr(VK_DOWN), new IntPtr(VK_LEFT), new IntPtr(VK_RIGHT)};
		public static bool IsNavKey(IntPtr vkCode)
		{
			foreach (IntPtr key in navKeys)
			{
				if (key == vkCode)
					return true;
			}
			return false;
		}
		public virtual void OnKeystroke(IntPtr vkCode)
		{
			if (InCustomizeMode)
				return;
            // A control that is not a bar forwards non-navigation keys. A sub bar with an open
            // popup sends them to its popup bar; an item sends them to its parent BarControl.
            BarControl mainBar = this as BarControl;
            if (mainBar == null)
            {
                if (this is BarItemControl && Parent != null)
                    mainBar = Parent as BarControl;

                if (!IsNavKey(vkCode))
                {
                    SubBarControl subBar = this as SubBarControl;
                    if (subBar != null && subBar.IsInPopupLoop)
                        subBar.PopupBarControl.OnKeystroke(vkCode);
                    else if (mainBar != null)
                        mainBar.OnKeystroke(vkCode);
                    return;
                }

            }
            else if (!IsNavKey(vkCode))
            {
                int key = vkCode.ToInt32();
                // A bar that gets a non-navigation key beeps for codes Keys.D0 through Keys.Z
                // (0x30 to 0x5A) and does nothing else.
                if (key >= (int)System.Windows.Forms.Keys.D0 && key <= (int)System.Windows.Forms.Keys.Z)
                    WINAPI.MessageBeep(-1);
                return;
            }

            if (mainBar == null)
                return;

            IntPtr escape = new IntPtr(VK_ESCAPE);
            IntPtr enter = new IntPtr(VK_RETURN);
            IntPtr tab = new IntPtr(VK_TAB);

            IntPtr next;
            IntPtr prev;
            IntPtr forward;
            IntPtr backward;

            // The meaning of each arrow key follows the layout. On a horizontal bar Left/Right
            // move between items and Down/Up act as forward/backward; on a vertical bar the roles
            // rotate, so Right becomes forward.
            if (mainBar.BarItemsLayout == BarItemsLayout.Horizontal)
            {
                next = new IntPtr(VK_RIGHT);
                prev = new IntPtr(VK_LEFT);
                forward = new IntPtr(VK_DOWN);
                backward = new IntPtr(VK_UP);
            }
            else
            {
                next = new IntPtr(VK_DOWN);
                prev = new IntPtr(VK_UP);
                forward = new IntPtr(VK_RIGHT);
                backward = new IntPtr(VK_LEFT);
            }

            // The current item is the first item on the bar that holds input focus. It is null
            // when the focus is on the bar itself.
            BarItemControl ctrl = null;
            foreach (Control item in mainBar.Controls)
            {
                BarItemControl bic = item as BarItemControl;
                if (bic != null && bic.InputFocused)
                {
                    ctrl = bic;
                    break;
                }
            }

            // This applies only to nested bars. Forward climbs UIParent to the top control, which
            // is cast to BarControl; the control just below the top is cast to the current item,
            // and the key roles are recomputed for the top bar. Backward hands the key to a
            // navigable sub bar parent, which reinterprets it with its own bar's layout.
            if (mainBar.UIParent != null)
            {
                if (vkCode == forward)
                {
                    CoolBarsControlBase parent = mainBar.UIParent;
                    CoolBarsControlBase lastParent = null;
                    while (parent.UIParent != null)
                    {
                        lastParent = parent;
                        parent = parent.UIParent;
                    }
                    mainBar = (BarControl)parent;
                    ctrl = (BarItemControl)lastParent;
                    if (mainBar.BarItemsLayout == BarItemsLayout.Horizontal)
                    {
                        next = new IntPtr(VK_RIGHT);
                        prev = new IntPtr(VK_LEFT);
                        forward = new IntPtr(VK_DOWN);
                        backward = new IntPtr(VK_UP);
                    }
                    else
                    {
                        next = new IntPtr(VK_DOWN);
                        prev = new IntPtr(VK_UP);
                        forward = new IntPtr(VK_RIGHT);
                        backward = new IntPtr(VK_LEFT);
                    }
                }
                else if (vkCode == backward)
                {
                    SubBarControl parentBar = mainBar.UIParent as SubBarControl;
                    if (parentBar != null && parentBar.CanControlUIChain)
                    {
                        parentBar.FocusInput();
                        parentBar.OnKeystroke(vkCode);
                        return;
                    }
                }
            }

            // Next, Tab and forward move to the first navigable item after the current one,
            // wrapping to the first navigable item. For example, with items A, B and C and C
            // current, the first loop passes C and finds nothing, so the second loop picks A.
            if ((vkCode == next || vkCode == tab || vkCode == forward))
            {
                if (ctrl != null)
                {
                    foreach (Control item in mainBar.Controls)
                    {
                        BarItemControl bic = item as BarItemControl;
                        if (bic != null)
                        {
                            if (bic == ctrl)
                                ctrl = null;
                            else if (ctrl == null && bic.CanControlUIChain)
                            {
                                ctrl = bic;
                                break;
                            }
                        }
                    }
                }
                if (ctrl == null)
                {
                    foreach (Control item in mainBar.Controls)
                    {
                        ctrl = item as BarItemControl;
                        if (ctrl != null)
                        {
                            if (ctrl.CanControlUIChain)
                                break;
                            ctrl = null;
                        }
                    }
                }
            }
            else if (vkCode == prev || vkCode == backward)
            {
                // Prev and backward keep the last navigable item seen before the current one. If
                // the current item is first or is not found, the loop runs to the end and wraps.
                // For example, with items A, B and C, A current gives C and C current gives B.
                BarItemControl prevCtrl = null;
                foreach (Control item in mainBar.Controls)
                {
                    BarItemControl bic = item as BarItemControl;
                    if (bic != null && bic.CanControlUIChain)
                    {
                        if (bic == ctrl && prevCtrl != null)
                            break;
                        prevCtrl = bic;
                    }
                }
                ctrl = prevCtrl;
            }
            else if (vkCode == enter)
            {
            }
            else if (vkCode == escape)
            {
                // Escape on a bar opened from a navigable sub bar refocuses that sub bar and hides
                // its popup. Otherwise the input focus is dropped, which ends the action.
                SubBarControl mainSub = mainBar.UIParent as SubBarControl;
                if (mainSub != null && mainSub.CanControlUIChain)
                {
                    mainSub.FocusInput();
                    mainSub.HidePopup(false);
                }
                else
                    this.BarManager.InputFocus = null;
                ctrl = null;
            }
            else
                ctrl = null;

            // Enter leaves the current item chosen, so it is simply refocused. When the chosen
            // item is a sub bar whose popup is already open, focus goes on to the popup bar's
            // first item control, whether or not that item is navigable.
            if (ctrl != null)
            {
                ctrl.FocusInput();
                SubBarControl sbc = ctrl as SubBarControl;
                if (sbc != null && sbc.IsInPopupLoop)
                {
                    foreach (Control item in sbc.PopupBarControl.Controls)
                    {
                        BarItemControl bic = item as BarItemControl;
                        if (bic != null)
                        {
                            bic.FocusInput();
                            break;
                        }
                    }
                }
            }
		}

        Control IInputHandler.Control { get { return this; } }

        /// <summary>
        /// This reads the default manager through CoolBarsCore, not this control's own BarManager.
        /// </summary>
        public virtual bool InCustomizeMode { get { return CoolBarsCore.DefaultManager.InCustomizeMode || CoolBarsCore.DefaultManager.InDesignMode; } }
        public virtual bool InCustomizeModeRendering { get { return this.InCustomizeMode; } }
        public abstract ICoolBarsUIItem CoolBarsItem { get; }
        public abstract IBarManager BarManager { get; }

        /// <summary>
        /// This empty hook is the handler subscribed to CoolBarsCore.UIChainChanged in the
        /// constructor.
        /// </summary>
        protected virtual void OnUIChainChanged(object sender, EventArgs e)
		{
		}
	}
}
