/*
 * Acts as the single bar manager for the process. It owns the collections of behaviors, skins,
 * item categories, bar items and bars, and it installs thread-wide keyboard, mouse and
 * call-window-procedure hooks plus an application message filter. These route input to the current
 * InputFocus handler, fire item shortcuts, open the main menu on Alt or F10, and merge MDI child
 * buttons into the main menu. State is captured by the nested Snapshot and serialized with
 * BinaryFormatter into the user app-data registry on exit. It is restored in four ordered steps:
 * Init, Values, References and Runtime. Hooks and helpers reach the manager through the static
 * DefaultManager, and design and customize mode are static flags shared by all code.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.ComponentModel.Design.Serialization;
using System.Drawing;
using System.Drawing.Design;
using System.IO;
using System.Resources;
using System.Security.Permissions;
using System.Windows.Forms;
using BradaFen.Collections;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Formatters.Binary;

namespace BradaFen.Windows.Forms
{
	/// <summary>
	/// Nested helpers never hold their own manager reference. They all go through DefaultManager,
	/// so the object that was constructed last, or set by PreCoreInit, is the one that receives
	/// hook traffic.
	/// </summary>
	internal class CoolBarsCore : CoolBarsComponent, IBarManager, IMessageFilter
	{
		/// <summary>
		/// When this is set and has a Site, its designer services are used to find or create
		/// code-binding components and to select the focused component. In design mode,
		/// FireActivateUI does nothing unless this is set.
		/// </summary>
		internal static CoolBarsCodeBindBase activeDesignTimeCodeBind = null;
		/// <summary>
		/// Created on first read of DesignTimeDummy and then kept for the life of the process.
		/// </summary>
		private static Bar designTimeDummy = null;
		/// <summary>
		/// Both mode flags are static, so every reader sees the same values. They are changed only
		/// through SetDesignMode and SetCustomizeMode.
		/// </summary>
		private static bool inDesignMode = false;
		private static bool inCustomizeMode = false;
		/// <summary>
		/// Holds the screen point from the last mouse-driven WM_CONTEXTMENU. Reading ContextPoint
		/// returns the point and resets it to (-1,-1), so each point is consumed once.
		/// </summary>
		private static Point contextPoint = Point.Empty;
		/// <summary>
		/// Assigned in the constructor and in PreCoreInit, and cleared in Dispose so that the next
		/// DefaultManager read builds a fresh manager.
		/// </summary>
		private static CoolBarsCore defaultManager = null;

		/// <summary>
		/// These are Windows message codes tested by CallWndProcHook and PreFilterMessage. The VK_
		/// codes below let BuildShortcut test the generic, left and right variants of each modifier
		/// key.
		/// </summary>
		private const int WM_SETTINGCHANGE	= 0x001A;
		private const int WM_ACTIVATEAPP	= 0x001C;
		private const int WM_SYSKEYDOWN		= 0x0104;
		private const int WM_SYSKEYUP		= 0x0105;
		private const int VK_SHIFT			= 0x10;
		private const int VK_CONTROL		= 0x11;
		private const int VK_LSHIFT			= 0xA0;
		private const int VK_RSHIFT			= 0xA1;
		private const int VK_LCONTROL		= 0xA2;
		private const int VK_RCONTROL		= 0xA3;
		private const int VK_LMENU			= 0xA4;
		private const int VK_RMENU			= 0xA5;

		/// <summary>
		/// A hidden bar whose snapshot factory returns null. It is handed out through
		/// DesignTimeDummy.
		/// </summary>
		private class DesignTimeDummyClass : UIHiddenBar
		{
			protected override object MakeCoolBarsItemSnapshot() {return null;}
		}

		[Serializable]
		internal class Snapshot : CoolBarsItemSnapshot
		{
			public Guid defaultPopupBarBehavior;
			public Guid defaultToolBarBehavior;
			public Guid defaultMenuBarBehavior;
			public Guid defaultSkin;
			public Guid skin;
			public bool showLargeImages;
			public bool showTooltips;
			public bool showShortcutInTooltips;

			[Serializable]
				internal class SkinSnapshots : CoolBarsItemSnapshots
			{
				public override Type ItemType {get {return typeof(SkinBase.Snapshot);}}
			}
			[Serializable]
				internal class BehaviorSnapshots : CoolBarsItemSnapshots
			{
				public override Type ItemType {get {return typeof(Behavior.Snapshot);}}
			}
			[Serializable]
				internal class CategorySnapshots : CoolBarsItemSnapshots
			{
				public override Type ItemType {get {return typeof(BarItem.Snapshot);}}
			}
			[Serializable]
				internal class BarItemSnapshots : CoolBarsItemSnapshots
			{
				public override Type ItemType {get {return typeof(BarItem.Snapshot);}}
			}
			[Serializable]
				internal class BarSnapshots : CoolBarsItemSnapshots
			{
				public override Type ItemType {get {return typeof(Bar.Snapshot);}}
			}
			public SkinSnapshots skins = new SkinSnapshots();
			public BehaviorSnapshots behaviors = new BehaviorSnapshots();
			public CategorySnapshots categories = new CategorySnapshots();
			public BarItemSnapshots items = new BarItemSnapshots();
			public BarSnapshots bars = new BarSnapshots();

			/// <summary>
			/// The collections are captured first and the default and active items are captured
			/// afterwards as Guids. RestoreFromCoolBarsItemSnapshot later turns those Guids back
			/// into live objects with Find(Guid), so the referenced items must be present in the
			/// manager's collections.
			/// </summary>
			public Snapshot(IBarManager manager)
				:base(manager)
			{
				MakeCollectionSnapshot(skins, manager.Skins);
				MakeCollectionSnapshot(behaviors, manager.Behaviors);
				MakeCollectionSnapshot(categories, manager.BarItemCategories);
				MakeCollectionSnapshot(items, manager.BarItems);
				MakeCollectionSnapshot(bars, manager.Bars);

				defaultPopupBarBehavior	= MakeCoolBarsItemReference(manager.DefaultPopupBarBehavior);
				defaultToolBarBehavior	= MakeCoolBarsItemReference(manager.DefaultToolBarBehavior);
				defaultMenuBarBehavior	= MakeCoolBarsItemReference(manager.DefaultMenuBarBehavior);
				defaultSkin						= MakeCoolBarsItemReference(manager.DefaultSkin);
				skin								= MakeCoolBarsItemReference(manager.Skin);
				showLargeImages			= manager.ShowLargeImages;
				showTooltips				= manager.ShowToolTips;
				showShortcutInTooltips		= manager.ShowShortcutInToolTips;

				// The base constructor may leave extensions null. It is created here so the two
				// image-list entries always have somewhere to go.
				if(extensions == null)
					extensions = new System.Collections.Specialized.ListDictionary();

				// The keys "NormalImages" and "LargeImages" must match the keys read back in the
				// Values step of RestoreFromCoolBarsItemSnapshot.
				extensions["NormalImages"]	= PackImageList(manager.NormalImages);
				extensions["LargeImages"]	= PackImageList(manager.LargeImages);
			}
			/// <summary>
			/// A null list packs to null. Otherwise the result is a ListDictionary holding the
			/// color depth, image size, transparent color and an Image array copied from the list,
			/// so every part is a plain serializable value.
			/// </summary>
			public static System.Collections.Specialized.ListDictionary PackImageList(ImageList list)
			{
				if(list == null)
					return null;
				System.Collections.Specialized.ListDictionary packed = new System.Collections.Specialized.ListDictionary();
				packed["ColorDepth"]			= list.ColorDepth;
				packed["ImageSize"]				= list.ImageSize;
				packed["TransparentColor"]		= list.TransparentColor;
				// The images themselves: Mono cannot serialize an ImageListStreamer.
				Image[] images = new Image[list.Images.Count];
				((ICollection)list.Images).CopyTo(images, 0);
				packed["Images"]				= images;
				return packed;
			}
			/// <summary>
			/// This is the inverse of PackImageList. Each property is applied only when its key
			/// holds a value, so any missing entry leaves the new ImageList at its default. Null
			/// input returns null, and the restore code handles that case.
			/// </summary>
			public static ImageList UnpackImageList(System.Collections.Specialized.ListDictionary props)
			{
				if(props == null)
					return null;
				ImageList list = new System.Windows.Forms.ImageList();
				if(props[ "ColorDepth"		]	!= null)
					list.ColorDepth			= (ColorDepth)props[ "ColorDepth"		];
				if(props[ "ImageSize"		]	!= null)
					list.ImageSize			= (Size)props[ "ImageSize"		];
				if(props[ "TransparentColor"	]	!= null)
					list.TransparentColor	= (Color)props[ "TransparentColor"	];
				if(props[ "Images"			]	!= null)
					list.Images.AddRange((Image[])props[ "Images"			]);
				return list;
			}
		}
		/// <summary>
		/// Common base for the three hooks. BarManager always returns the static DefaultManager;
		/// the manager argument passed to the constructor is not stored.
		/// </summary>
		private class Hook : WINAPI.WindowsHook
		{
			public IBarManager BarManager {get{return DefaultManager;}}
			public Hook(IBarManager manager, IntPtr type, bool install)
				:base(type, install)
			{
			}
		}
		/// <summary>
		/// On HC_ACTION the manager first tries the key as a shortcut or drag cancel. Only if the
		/// manager does not consume it does the current input handler get OnKeystroke. The call
		/// always chains to base.OnCall, so the key still reaches its window.
		/// </summary>
		private class KeyboardHook : Hook
		{
			public KeyboardHook()
				:base(DefaultManager, WINAPI.WindowsHook.WH_KEYBOARD, true)
			{
			}
			protected override IntPtr OnCall(IntPtr nCode, IntPtr wParam, IntPtr lParam)
			{
				if(nCode == WINAPI.WindowsHook.HC_ACTION)
				{
					IInputHandler focus	= BarManager != null ? BarManager.InputFocus : null;
					ProcessKeystroke(focus, nCode, wParam, lParam);
				}
				return base.OnCall (nCode, wParam, lParam);
			}
			protected virtual void ProcessKeystroke(IInputHandler focus, IntPtr nCode, IntPtr wParam, IntPtr lParam)
			{
				// A non-negative lParam means bit 31, the transition flag, is clear, so only key
				// presses are handled and key releases are ignored.
				if(lParam.ToInt32() >= 0 && !DefaultManager.ProcessKeystroke(wParam) && focus != null)
					focus.OnKeystroke(wParam);
			}
		}
		/// <summary>
		/// prevPoint drops repeated move messages at an unchanged position. prev is the handler
		/// that last received OnMouseEnter and is used to send it OnMouseLeave.
		/// </summary>
		private class MouseHook : Hook
		{
			private WINAPI.POINT prevPoint;
			private IInputHandler prev;
			public MouseHook()
				:base(DefaultManager, WINAPI.WindowsHook.WH_MOUSE, true)
			{
			}
			protected override IntPtr OnCall(IntPtr nCode, IntPtr wParam, IntPtr lParam)
			{
				if(nCode == WINAPI.WindowsHook.HC_ACTION)
				{
					WINAPI.MOUSEHOOKSTRUCT mhs = (WINAPI.MOUSEHOOKSTRUCT)System.Runtime.InteropServices.Marshal.PtrToStructure(lParam, typeof(WINAPI.MOUSEHOOKSTRUCT));
					// Because && binds tighter than ||, every non-move message passes, while a
					// move message passes only if the cursor position differs from prevPoint.
					if(wParam != (IntPtr)WINAPI.WM_MOUSEMOVE && wParam != (IntPtr)WINAPI.WM_NCMOUSEMOVE || (prevPoint.X != mhs.pt.X || prevPoint.Y != mhs.pt.Y))
					{
						prevPoint = mhs.pt;

						IInputHandler focus	= BarManager != null ? BarManager.InputFocus : null;
						IInputHandler other	= null;
						IntPtr hwndUnderMouse = WINAPI.WindowFromPoint(mhs.pt);
						Control controlUnderMouse;
						// Walks up the parent chain from the window under the cursor to the first
						// control that implements IInputHandler. The result is null when none is
						// found or the window is not a .NET control.
						for(controlUnderMouse = Control.FromHandle(hwndUnderMouse) ;
							!(controlUnderMouse is IInputHandler) && controlUnderMouse != null ;
							controlUnderMouse = controlUnderMouse.Parent);

						other = controlUnderMouse as IInputHandler;
					
						// In customize or design mode the control under the mouse takes the event,
						// and focus gets it only when nothing is under the mouse. The exception is
						// a drag control or floating container holding focus, which keeps the
						// normal routing below.
						if((BarManager.InCustomizeMode || BarManager.InDesignMode) && !(focus is BarDragControl || focus is FloatingBarContainerControl))
						{
							if(other != null)
								CallInputHandler(other, nCode, wParam, ref mhs, true);
							else if(focus != null)
								CallInputHandler(focus, nCode, wParam, ref mhs, true);
						}
						else
						{
							// are we leaving focus handler
							if(focus != null)
							{
								// In normal mode focus sees every mouse message. It is passed as
								// current only while it is also the control under the mouse, so
								// enter and leave follow where the cursor actually is.
								CallInputHandler(focus, nCode, wParam, ref mhs, focus == other);
								// is focus handler captures input
								if(focus.InputCapture)
								{
									// A capturing focus handler keeps the event to itself.
									// Clearing other stops the second call, and clearing prev
									// drops hover tracking without a leave call.
									other = null;
									prev = null;
								}
							}

							// call second handler if that exist
							if(other != null ? other != focus : prev != null)
								CallInputHandler(other, nCode, wParam, ref mhs, true);
						}

						// While the customize form is open outside design mode, and no drag loop
						// or form capture is active, mouse messages other than left-button-up that
						// target any window outside the customize form are swallowed. A non-zero
						// return from a mouse hook stops the message reaching its window.
						if(wParam != (IntPtr)WINAPI.WM_NCLBUTTONUP && wParam != (IntPtr)WINAPI.WM_LBUTTONUP && BarManager.InCustomizeMode && !(BarManager.InDesignMode || BarItemControl.inCustomizeDragDropLoop || BarManager.CustomizeForm.Capture))
						{
							if(hwndUnderMouse == IntPtr.Zero || hwndUnderMouse != BarManager.CustomizeForm.Handle && !WINAPI.IsChild(BarManager.CustomizeForm.Handle, hwndUnderMouse))
							{
								return (IntPtr)1;
							}
						}
					}
				}
				return base.OnCall (nCode, wParam, lParam);
			}
			/// <summary>
			/// In customize mode, infrastructure handlers other than BarDragControl are treated as
			/// null, so they get no events but still cause a leave on prev. When the handler
			/// differs from prev, prev gets OnMouseLeave. Only a current handler gets OnMouseEnter
			/// and becomes prev. The screen point is then made client-relative, and client and
			/// non-client variants of each button message go to the same callback.
			/// </summary>
			private void CallInputHandler(IInputHandler handler, IntPtr nCode, IntPtr wParam, ref WINAPI.MOUSEHOOKSTRUCT mhs, bool current)
			{
				if(handler != null && BarManager.InCustomizeMode && handler is IUIInfrastructureSupport && !(handler is BarDragControl))
					handler = null;
				if(prev != handler)
				{
					if(prev != null)
						prev.OnMouseLeave();
					if(current)
					{
						if(handler != null)
							handler.OnMouseEnter();
						prev = handler;
					}
				}
				if(handler == null)
					return;
				Point p;
				try {
					p = handler.Control.PointToClient(new Point(mhs.pt.X, mhs.pt.Y));
				} catch	{ return; /* location is out of control's window */}
				if(wParam == (IntPtr)WINAPI.WM_MOUSEMOVE || wParam == (IntPtr)WINAPI.WM_NCMOUSEMOVE)
					handler.OnMouseMove(p);
				else if(wParam == (IntPtr)WINAPI.WM_LBUTTONDOWN || wParam == (IntPtr)WINAPI.WM_NCLBUTTONDOWN)
					handler.OnMouseDown(p);
				else if(wParam == (IntPtr)WINAPI.WM_LBUTTONUP || wParam == (IntPtr)WINAPI.WM_NCLBUTTONUP)
					handler.OnMouseUp(p);
				else if(wParam == (IntPtr)WINAPI.WM_RBUTTONDOWN || wParam == (IntPtr)WINAPI.WM_NCRBUTTONDOWN)
					handler.OnRMouseDown(p);
				else if(wParam == (IntPtr)WINAPI.WM_RBUTTONUP || wParam == (IntPtr)WINAPI.WM_NCRBUTTONUP)
					handler.OnRMouseUp(p);
				else if(wParam == (IntPtr)WINAPI.WM_MBUTTONDOWN || wParam == (IntPtr)WINAPI.WM_NCMBUTTONDOWN)
					handler.OnMMouseDown(p);
				else if(wParam == (IntPtr)WINAPI.WM_MBUTTONUP || wParam == (IntPtr)WINAPI.WM_NCMBUTTONUP)
					handler.OnMMouseUp(p);
			}
		}
		/// <summary>
		/// Watches sent messages on the thread. App activation drives FireActivateUI, mouse context
		/// menus record a point, WM_MDISETMENU subclasses the MDI client, and WM_SIZE checks the
		/// MDI merge. A settings change reloads skins, and WM_KILLFOCUS raises KillFocus.
		/// </summary>
		private class CallWndProcHook : Hook
		{
			public CallWndProcHook()
				:base(DefaultManager, WINAPI.WindowsHook.WH_CALLWNDPROC, true)
			{
			}
			protected override IntPtr OnCall(IntPtr nCode, IntPtr wParam, IntPtr lParam)
			{
				WINAPI.CWPSTRUCT msg = (WINAPI.CWPSTRUCT)System.Runtime.InteropServices.Marshal.PtrToStructure(lParam, typeof(WINAPI.CWPSTRUCT));
				if(nCode == WINAPI.WindowsHook.HC_ACTION)
				{
					if(msg.message == WM_ACTIVATEAPP)
						FireActivateUI(msg.wParam != IntPtr.Zero);
					else if(msg.message == WINAPI.WM_CONTEXTMENU)
						OnContext(msg);
					else if(msg.message == WINAPI.WM_MDISETMENU)
						DefaultManager.SubclassMDIClient(msg.hwnd);
					else if(msg.message == WINAPI.WM_SIZE)
						DefaultManager.OnUpdateMDIMenu(msg.hwnd);
					else if(msg.message == WM_SETTINGCHANGE)
						DefaultManager.ResetSkins();
					else if(msg.message == WINAPI.WM_KILLFOCUS)
						DefaultManager.OnKillFocus();
				}
				return base.OnCall (nCode, wParam, lParam);
			}
			/// <summary>
			/// The low word of lParam is x and the high word is y, both sign-extended;
			/// &lt;&lt;16&gt;&gt;16 keeps the sign of the low word. For example, 0x00640032 gives
			/// (50,100). A keyboard-invoked menu sends x = -1, so no point is recorded for it.
			/// </summary>
			private void OnContext(WINAPI.CWPSTRUCT msg)
			{
				Point p = new Point(
					((int)msg.lParam<<16>>16),
					((int)msg.lParam>>16));
				if(p.X == -1)
					return;
				CoolBarsCore.OnContext(p);
			}
		}
		/// <summary>
		/// Base for the typed collections. It passes the manager and the BarManager properties of
		/// ICoolBarsItem and ICoolBarsItemInternal to UniqueCrossLinkedCollection. Every lookup is
		/// a linear scan that returns the first match or null.
		/// </summary>
		private class InternalCollectionBase : UniqueCrossLinkedCollection
		{
			public InternalCollectionBase(CoolBarsCore manager, Type itemType)
				:base(manager, itemType, typeof(ICoolBarsItem).GetProperty("BarManager"), typeof(ICoolBarsItemInternal).GetProperty("BarManager"))
			{
			}
			public object this[string name]
			{
				// The foreach casts each entry to INamedItem, so every entry must implement it.
				get
				{
					foreach(INamedItem item in List)
						if(item != null && item.Name == name)
							return item;
					return null;
				}
			}
			public object Find(Guid guid)
			{
				foreach(object item in List)
				{
					ICoolBarsItem cbItem = item as ICoolBarsItem;
					if(cbItem != null && cbItem.Guid == guid)
						return cbItem;
				}
				return null;
			}
			public object Find(string name)
			{
				foreach(object item in List)
				{
					ICoolBarsItem cbItem = item as ICoolBarsItem;
					if(cbItem != null && cbItem.Name == name)
						return cbItem;
				}
				return null;
			}
			/// <summary>
			/// A Guid pattern searches by Guid. Any other pattern is cast to string, so a value of
			/// another type fails the cast.
			/// </summary>
			public object Find(object pattern)
			{
				if(pattern is Guid)
					return Find((Guid)pattern);
				return Find((string)pattern);
			}
		}
		/// <summary>
		/// Typed wrappers over the shared base. The indexers hide the untyped ones with casts, and
		/// Add and Remove go through List so the base collection sees every change. The other
		/// wrappers below follow the same pattern.
		/// </summary>
		private class InternalBehaviorCollection : InternalCollectionBase, IBehaviorCollection, ISearchable
		{
			public InternalBehaviorCollection(CoolBarsCore owner)
				:base(owner, typeof(IBehavior))
			{
			}
			public new IBehavior this[int index]
			{
				get { return (IBehavior)List[index]; }
			}
			public new IBehavior this[string name]
			{
				get { return (IBehavior)base[name]; }
			}
			public int Add(IBehavior value)
			{
				return List.Add(value);
			}
			public void Remove(IBehavior value)
			{
				List.Remove(value);
			}
		}
		private class InternalBarCollection : InternalCollectionBase, IBarCollection, ISearchable
		{
			public InternalBarCollection(CoolBarsCore owner)
				:base(owner, typeof(IBar))
			{
			}
			public new IBar this[int index]
			{
				get { return (IBar)List[index]; }
			}
			public new IBar this[string name]
			{
				get { return (IBar)base[name]; }
			}
			public int Add(IBar value)
			{
				return List.Add(value);
			}
			public void Remove(IBar value)
			{
				List.Remove(value);
			}
		}
		private class InternalBarItemCollection : InternalCollectionBase, IBarItemCollection, ISearchable
		{
			public InternalBarItemCollection(CoolBarsCore owner)
				:base(owner, typeof(IBarItem))
			{
			}
			public new IBarItem this[int index]
			{
				get { return (IBarItem)List[index]; }
			}
			public new IBarItem this[string name]
			{
				get { return (IBarItem)base[name]; }
			}
			public int Add(IBarItem value)
			{
				return List.Add(value);
			}
			public void Remove(IBarItem value)
			{
				List.Remove(value);
			}
		}
		private class InternalBarItemCategoryCollection : InternalCollectionBase, IBarItemCategoryCollection, ISearchable
		{
			public InternalBarItemCategoryCollection(CoolBarsCore owner)
				:base(owner, typeof(IBarItemCategory))
			{
			}
			public new IBarItemCategory this[int index]
			{
				get { return (IBarItemCategory)List[index]; }
			}
			public new IBarItemCategory this[string name]
			{
				get { return (IBarItemCategory)base[name]; }
			}
			public int Add(IBarItemCategory value)
			{
				return List.Add(value);
			}
			public void Remove(IBarItemCategory value)
			{
				List.Remove(value);
			}
		}
		/// <summary>
		/// Unlike the other wrappers this one is not ISearchable. Skins are looked up through Find
		/// on the collection field directly.
		/// </summary>
		private class InternalSkinCollection : InternalCollectionBase, ISkinCollection
		{
			public InternalSkinCollection(CoolBarsCore owner)
				:base(owner, typeof(ISkin))
			{
			}
			public new ISkin this[int index]
			{
				get { return (ISkin)List[index]; }
			}
			public new ISkin this[string name]
			{
				get { return (ISkin)base[name]; }
			}
			public int Add(ISkin value)
			{
				return List.Add(value);
			}
			public void Remove(ISkin value)
			{
				List.Remove(value);
			}
		}
		/// <summary>
		/// Ignores the assembly name and resolves only by type name. Type.GetType with an
		/// unqualified name searches the calling assembly and the core library, so the snapshot
		/// classes here resolve regardless of the assembly identity that was recorded.
		/// </summary>
		private class CoolBarsSnapshotTypeBinder : System.Runtime.Serialization.SerializationBinder
		{
			public override Type BindToType(string assemblyName, string typeName)
			{
				return System.Type.GetType(typeName);
			}
		}
		/// <summary>
		/// A zero-size control at (-1,-1) parented to the main form. It takes the real keyboard
		/// focus while a bar handler holds InputFocus and remembers the window it took focus from.
		/// ProcessDialogKey swallows the navigation keys so the form does not move focus, while the
		/// keyboard hook delivers those keys to the handler.
		/// </summary>
		private class FocusHolder : UserControl
		{
			public FocusHolder()
			{
				Bounds = new System.Drawing.Rectangle(new Point(-1, -1), new Size(0, 0));
				Enabled = true;
			}
			IntPtr prevFocusOwner = IntPtr.Zero;
			/// <summary>
			/// prevFocusOwner is cleared before InputFocus is set to null. The RestoreFocus that
			/// then runs through OnInputFocusChaged finds nothing to restore, so focus is not
			/// pulled back from the window that just took it.
			/// </summary>
			protected override void OnLostFocus(EventArgs e)
			{
				base.OnLostFocus (e);
				prevFocusOwner = IntPtr.Zero;
				if(CoolBarsCore.DefaultManager.InputFocus != null)
					CoolBarsCore.DefaultManager.InputFocus = null;
			}
			protected override void OnGotFocus(EventArgs e)
			{
				base.OnGotFocus (e);
			}
			internal IntPtr PrevFocusOwner
			{
				get{return prevFocusOwner;}
			}
			/// <summary>
			/// Does nothing in customize or design mode. Otherwise, if the holder is not already
			/// focused, it records the current focus window and takes focus.
			/// </summary>
			public void CatchFocus()
			{
				if(CoolBarsCore.DefaultManager.InCustomizeMode || CoolBarsCore.DefaultManager.InDesignMode)
					return;
				IntPtr hwndFocusOwner = WINAPI.GetFocus();
				if(Handle != hwndFocusOwner)
				{
					prevFocusOwner = hwndFocusOwner;
					Focus();
				}
			}
			/// <summary>
			/// With nothing recorded this does nothing. If the recorded window is the holder itself
			/// it only clears the record. Otherwise focus goes back to the recorded window and the
			/// record is cleared.
			/// </summary>
			public void RestoreFocus()
			{
				if(prevFocusOwner == IntPtr.Zero)
					return;
				if(prevFocusOwner == Handle)
				{
					prevFocusOwner = IntPtr.Zero;
					return;
				}
				WINAPI.SetFocus(prevFocusOwner);
				prevFocusOwner = IntPtr.Zero;
			}
			protected override void OnParentChanged(EventArgs e)
			{
				base.OnParentChanged (e);
				// Forces the window to exist once it has a parent, so CatchFocus can compare
				// Handle with GetFocus and call Focus.
				if(Parent != null && !IsHandleCreated)
					CreateControl();
			}

			protected override bool ProcessDialogKey(Keys keyData)
			{
				switch(keyData)
				{
					case Keys.Left:
					case Keys.Right:
					case Keys.Up:
					case Keys.Down:
					case Keys.Tab:
					case Keys.Escape:
					case Keys.Enter:
						return true;
				}

				return base.ProcessDialogKey (keyData);
			}
		}

		/// <summary>
		/// Reads the "strings" resources of this assembly. ResetSkins recreates it when system
		/// settings change.
		/// </summary>
		static private ResourceManager stringResources = new ResourceManager("strings", typeof(CoolBarsCore).Assembly);
		public static string GetString(string name)
		{
			return stringResources.GetString(name);
		}

		private bool disableCustomization = false;
		public bool DisableCustomization
		{
			set{disableCustomization = value;}
			get{return disableCustomization;}
		}

		public void RemoveCoolContext(Control control)
		{
			control.ContextMenu = null;
		}
		/// <summary>
		/// Returns null whenever the control's ContextMenu is absent or is not a CoolContextBinder.
		/// </summary>
		public CoolContext GetCoolContext(Control control)
		{
			CoolContextBinder binder = control.ContextMenu as CoolContextBinder;
			if(binder != null)
				return binder.CoolContext;
			return null;
		}
		/// <summary>
		/// Both overloads wrap the target in a new CoolContextBinder, and a null argument removes
		/// the context menu entirely.
		/// </summary>
		public void SetCoolContext(Control control, CoolContext context)
		{
			if(context != null)
				control.ContextMenu = new CoolContextBinder(context);
			else
				control.ContextMenu = null;
		}
		public void SetCoolContext(Control control, IBar bar)
		{
			if(bar != null)
				control.ContextMenu = new CoolContextBinder(bar);
			else
				control.ContextMenu = null;
		}

		public event EventHandler UIModeChanged;
		public event EventHandler DefaultSnapshotRestored;
		internal void FireUIModeChanged()
		{
			if(UIModeChanged != null)
				UIModeChanged(this, EventArgs.Empty);
		}
		private void FireDefaultSnapshotRestored()
		{
			if(DefaultSnapshotRestored != null)
				DefaultSnapshotRestored(this, EventArgs.Empty);
		}
		/// <summary>
		/// In design mode the default snapshot is always used. Otherwise the registry snapshot is
		/// tried first, and any exception from it falls back to the default.
		/// DefaultSnapshotRestored fires only when the default was applied.
		/// </summary>
		public void Restore()
		{
			if(InDesignMode)
			{
				RestoreFromSnapshot(DefaultSnapshot);
				FireDefaultSnapshotRestored();
				return;
			}
			object registrySnapshot = RegistrySnapshot;
			if(registrySnapshot != null)
			{
				try
				{
					RestoreFromSnapshot(registrySnapshot);
					return;
				}
				catch{}
			}
			RestoreFromSnapshot(DefaultSnapshot);
			FireDefaultSnapshotRestored();
		}
		/// <summary>
		/// Reads the byte value "CoolBars" and deserializes it into the MemoryStream that
		/// SerializeToTheRegistry stored. ToCoolBarsSnapshot then unwraps the inner
		/// CoolBarsSnapshot. On any failure the value is deleted, so bad data fails only once.
		/// </summary>
		private object RegistrySnapshot
		{
			get
			{
				Microsoft.Win32.RegistryKey regKey = Application.UserAppDataRegistry;
				if(regKey == null)
					return null;
				try
				{
					object value = regKey.GetValue("CoolBars");
					if(value == null)
						return null;
					MemoryStream regStream = new MemoryStream((byte[])value);
					BinaryFormatter formatter = new BinaryFormatter();
					return formatter.Deserialize(regStream);
				}
				catch
				{
					regKey.DeleteValue("CoolBars", false);
					return null;
				}
			}
		}

		public event CoolBarsItemSyncHandler ItemCreated;
		public event CoolBarsItemSyncHandler ItemRestored;
		public void FireItemRestored(ICoolBarsItem item)
		{
			if(ItemRestored != null)
				ItemRestored(this, item);
		}
		/// <summary>
		/// Only additions raise ItemCreated, and the added object is cast to ICoolBarsItem.
		/// Removals are ignored.
		/// </summary>
		private void OnItemsCollectionAltered(object collection, CollectionAlteredAction action, object item)
		{
			if(action == CollectionAlteredAction.ItemAdded && ItemCreated != null)
				ItemCreated(this, (ICoolBarsItem)item);
		}

		internal static Bar DesignTimeDummy
		{
			get
			{
				if(designTimeDummy == null)
					designTimeDummy = new DesignTimeDummyClass();
				return designTimeDummy;
			}
		}
		/// <summary>
		/// Returns null without an active code bind that has a Site, or for items that are not
		/// ICoolBarsSerializable or whose snapshot is null. An existing BarItemCodeBind with a
		/// matching BindingGuid is reused. Otherwise a new binding component is created through the
		/// designer host, with its type chosen by item kind, and bound to the item.
		/// </summary>
		internal static object GetItemCodeBinding(ICoolBarsItem item)
		{
			if(item == null || activeDesignTimeCodeBind == null || activeDesignTimeCodeBind.Site == null)
				return null;
			if(!(item is ICoolBarsSerializable) || ((ICoolBarsSerializable)item).MakeSnapshot() == null)
				return null;
			IReferenceService referenceService = (IReferenceService)activeDesignTimeCodeBind.Site.GetService(typeof(IReferenceService));
			foreach(BarItemCodeBind codeBind in referenceService.GetReferences(typeof(BarItemCodeBind)))
				if(codeBind.BindingGuid == item.Guid)
					return codeBind;
			IDesignerHost host = (IDesignerHost)activeDesignTimeCodeBind.Site.GetService(typeof(IDesignerHost));
			Type bindingType = item is IBarItemCategory ? typeof(BarItemCategoryCodeBind) :
				item is IBar ? typeof(BarCodeBind) :
				item is ISkin ? typeof(SkinCodeBind) : typeof(BarItemCodeBind);
			CoolBarsItemCodeBind binding = (CoolBarsItemCodeBind)host.CreateComponent(bindingType);
			binding.Bind(item);
			return binding;
		}
		internal static void SetDesignMode(bool val)
		{
			inDesignMode = val;
		}
		/// <summary>
		/// UIModeChanged fires only on a real change and is raised on DefaultManager, which creates
		/// the manager if none exists yet.
		/// </summary>
		internal static void SetCustomizeMode(bool val)
		{
			if(inCustomizeMode == val)
				return;
			inCustomizeMode = val;
			DefaultManager.FireUIModeChanged();
		}
		public bool InDesignMode
		{
			get{return inDesignMode;}
		}
		public bool InCustomizeMode
		{
			get{return inCustomizeMode;}
		}

		/// <summary>
		/// Escape during an item drag cancels the drag by clearing dragDropItem and is consumed. A
		/// matching shortcut is consumed whether or not it clicks. It clicks only when no handler
		/// holds captured input, and it clears InputFocus first.
		/// </summary>
		private bool ProcessKeystroke(IntPtr vkCode)
		{
			if(BarItemControl.dragDropItem != null && vkCode == (IntPtr)(int)Keys.Escape)
			{
				BarItemControl.dragDropItem = null;
				return true;
			}
			ICoolBarsUIItem item = FindShortcut(vkCode);
			if(item != null)
			{
				if(DefaultManager.InputFocus == null || !DefaultManager.InputFocus.InputCapture)
				{
					DefaultManager.InputFocus = null;
					item.FireClick();
				}
				return true;
			}
			return false;
		}
		/// <summary>
		/// Bar items are searched before bars and disabled entries are skipped, so the first
		/// enabled item with an equal code wins.
		/// </summary>
		private ICoolBarsUIItem FindShortcut(IntPtr vkCode)
		{
			IntPtr shortcut = BuildShortcut(vkCode);
			if(shortcut != IntPtr.Zero)
			{
				foreach(IBarItem item in BarItems)
					if((IntPtr)(int)item.Shortcut == shortcut && !item.Disabled)
						return item;
				foreach(IBar bar in Bars)
					if((IntPtr)(int)bar.Shortcut == shortcut && !bar.Disabled)
						return bar;
			}
			return null;
		}
		/// <summary>
		/// GetKeyState returns a negative value while a key is down. Modifiers are packed into bits
		/// 16 to 18 (Shift 1, Control 2, Alt 4), the same layout as the Keys modifier flags. For
		/// example, Ctrl with S (0x53) gives 0x20053.
		/// </summary>
		private IntPtr BuildShortcut(IntPtr vkCode)
		{
			bool shift		= WINAPI.GetKeyState((IntPtr)VK_SHIFT) < 0 || WINAPI.GetKeyState((IntPtr)VK_RSHIFT) < 0 || WINAPI.GetKeyState((IntPtr)VK_LSHIFT) < 0;
			bool control	= WINAPI.GetKeyState((IntPtr)VK_CONTROL) < 0 || WINAPI.GetKeyState((IntPtr)VK_LCONTROL) < 0 || WINAPI.GetKeyState((IntPtr)VK_RCONTROL) < 0;
			bool alt		= WINAPI.GetKeyState((IntPtr)WINAPI.VK_MENU) < 0 || WINAPI.GetKeyState((IntPtr)VK_LMENU) < 0 || WINAPI.GetKeyState((IntPtr)VK_RMENU) < 0;
			int modifiers = (shift ? 1 : 0) | (control ? 2 : 0) | (alt ? 4 : 0);
			return (IntPtr)((modifiers << 16) | vkCode.ToInt32());
		}

		internal static Point ContextPoint
		{
			get
			{
				Point point = contextPoint;
				contextPoint.X = -1;
				contextPoint.Y = -1;
				return point;
			}
		}
		private static void OnContext(Point p)
		{
			contextPoint = p;
		}

		/// <summary>
		/// The constructor assigns defaultManager itself, so the unassigned new here is enough to
		/// fill it.
		/// </summary>
		internal static CoolBarsCore DefaultManager
		{
			get
			{
				if(defaultManager == null)
					new CoolBarsCore();
				return defaultManager;
			}
		}
		/// <summary>
		/// Registers this instance before base initialization runs.
		/// </summary>
		protected override void PreCoreInit()
		{
			defaultManager = this;
			base.PreCoreInit();
		}

		private InternalBehaviorCollection behaviorCollection;
		private InternalBarCollection barCollecion;
		private InternalBarItemCategoryCollection barItemCategoryCollection;
		private InternalBarItemCollection barItemCollection;
		private InternalSkinCollection skinCollection;

		private ISkin defaultSkin = null;
		private ISkin activeSkin = null;
		private Form mainForm = null;
		private ImageList normalImages = null;
		private ImageList largeImages = null;
		private EventHandler OnDesignerActivatedHandler = null;
		private EventHandler OnDesignerDeactivatedHandler = null;

		private KeyboardHook keyboardHook = null;
		private MouseHook mouseHook = null;
		private CallWndProcHook callWndProcHook = null;

		private EventHandler OnIdleHandler = null;
		private EventHandler OnApplicationExitHandler = null;

		private object defaultSnapshot = null;

		private bool showLargeImages = false;
		private bool showToolTips = true;
		private bool showShortcutInToolTips = true;

		private IBar mainMenu = null;

		private EventHandler OnMainFormSizeChangedHandler = null;
		private LayoutEventHandler OnMainFormLayoutHandler = null;

		/// <summary>
		/// Set after WM_MDISETMENU has rebuilt the merged menu. It is cleared by main-form layout
		/// or consumed once by OnUpdateMDIMenu.
		/// </summary>
		private bool	skipNextOnSizeMDIMenuUpdate = false;
		/// <summary>
		/// wndProc keeps the delegate reachable while the native window procedure points at it, and
		/// a non-null value marks the MDI client as already subclassed.
		/// </summary>
		private IntPtr	prevMDIContainerProc = IntPtr.Zero;
		private WINAPI.WndProc wndProc = null;

		private IBarBehavior defaultPopupBarBehavior = null;
		private IBarBehavior defaultToolBarBehavior = null;
		private IBarBehavior defaultMenuBarBehavior = null;

		/// <summary>
		/// Set when Alt or F10 down cancelled an open UI action, so the matching key-up does not
		/// reopen the main menu.
		/// </summary>
		bool skipActivation = false;

		/// <summary>
		/// mergedMDISysMenu is true while the MDI system buttons are in the main menu.
		/// mergedMDIChild is the child they belong to.
		/// </summary>
		bool mergedMDISysMenu = false;
		Form mergedMDIChild = null;

		IntPtr mdiFrameChildHandle = IntPtr.Zero;
    	FormWindowState prevMDIChildState = FormWindowState.Normal;

		/// <summary>
		/// defaultManager is set before the hooks are built, because their constructors read
		/// DefaultManager, and a null field there would construct another manager. The collections
		/// exist and their Altered handlers are attached before any skin is added. ApplicationExit
		/// is subscribed only if design mode was not already set.
		/// </summary>
		private CoolBarsCore()
			:base(null, null, null)
		{
			defaultManager = this;
			keyboardHook = new KeyboardHook();
			mouseHook = new MouseHook();
			callWndProcHook = new CallWndProcHook();

			behaviorCollection = new InternalBehaviorCollection(this);
			skinCollection = new InternalSkinCollection(this);
			barItemCollection = new InternalBarItemCollection(this);
			barCollecion = new InternalBarCollection(this);
			barItemCategoryCollection = new InternalBarItemCategoryCollection(this);

			behaviorCollection.Altered += new CollectionAlteredEventHandler(OnItemsCollectionAltered);
			skinCollection.Altered += new CollectionAlteredEventHandler(OnItemsCollectionAltered);
			barItemCollection.Altered += new CollectionAlteredEventHandler(OnItemsCollectionAltered);
			barCollecion.Altered += new CollectionAlteredEventHandler(OnItemsCollectionAltered);
			barItemCategoryCollection.Altered += new CollectionAlteredEventHandler(OnItemsCollectionAltered);

			UIVisible = false;
			BarManager = this;

			Application.AddMessageFilter(this);
			Application.Idle += OnIdleHandler = new EventHandler(OnIdle);
			if(!InDesignMode)
				Application.ApplicationExit += OnApplicationExitHandler = new EventHandler(OnApplicationExit);

			defaultPopupBarBehavior = new PopupBarBehavior();
			defaultToolBarBehavior = new ToolBarBehavior();
			defaultMenuBarBehavior = new MenuBarBehavior();

			// At this point there is no previous active skin, so the Skin setter does not call
			// OnSkinChanged during construction.
			DefaultSkin = new WinXPSkin();
			Skin = DefaultSkin;
			new Win2KSkin();

			// The default sizes, 16 for normal and 24 for large images, match those set by the
			// Values step of a null restore.
			ImageList images = new ImageList();
			images.ImageSize = new Size(16, 16);
			NormalImages = images;
			images = new ImageList();
			images.ImageSize = new Size(24, 24);
			LargeImages = images;

			RestoreDefaultItems();
		}

		public object DefaultSnapshot
		{
			set{defaultSnapshot = value;}
			get{return defaultSnapshot;}
		}

		public bool ShowLargeImages
		{
			set
			{
				if(showLargeImages == value)
					return;
				showLargeImages = value;
				RaisePropertyChanged(typeof(IBarManager).GetProperty("ShowLargeImages"));
			}
			get
			{
				// Reports false whenever LargeImages is null, whatever the stored flag is.
				return LargeImages == null ? false : showLargeImages;
			}
		}
		public bool ShowToolTips
		{
			set
			{
				if(showToolTips == value)
					return;
				showToolTips = value;
				RaisePropertyChanged(typeof(IBarManager).GetProperty("ShowToolTips"));
			}
			get
			{
				return showToolTips;
			}
		}
		public bool ShowShortcutInToolTips
		{
			set
			{
				if(showShortcutInToolTips == value)
					return;
				showShortcutInToolTips = value;
				RaisePropertyChanged(typeof(IBarManager).GetProperty("ShowShortcutInToolTips"));
			}
			get
			{
				return showShortcutInToolTips;
			}
		}
		public ImageList Images
		{
			// Chooses by the raw field, not by the ShowLargeImages getter.
			get{return showLargeImages == false ? NormalImages : LargeImages;}
		}
		public ImageList NormalImages
		{
			set
			{
				if(normalImages == value)
					return;
				normalImages = value;
				RaisePropertyChanged(typeof(IBarManager).GetProperty("NormalImages"));
			}
			get
			{
				return normalImages;
			}
		}
		public ImageList LargeImages
		{
			set
			{
				if(largeImages == value)
					return;
				largeImages = value;
				RaisePropertyChanged(typeof(IBarManager).GetProperty("LargeImages"));
			}
			get
			{
				return largeImages;
			}
		}
		/// <summary>
		/// On first read with nothing set, the getter searches the main form for a menu bar control
		/// and adopts its Bar through the setter, which raises the change event.
		/// </summary>
		public IBar MainMenu
		{
			get
			{
				if(mainMenu == null)
				{
					BarControl control = FindMainMenuControl() as BarControl;
					if(control != null)
						MainMenu = control.Bar;
				}
				return mainMenu;
			}
			set
			{
				if(mainMenu == value)
					return;
				mainMenu = value;
				RaisePropertyChanged(typeof(IBarManager).GetProperty("MainMenu"));
			}
		}
		/// <summary>
		/// The handlers are created once and reused, so the -= calls remove the same delegates that
		/// were added. Outside design mode the focus holder moves to the new form, and a null form
		/// leaves it without a parent.
		/// </summary>
		public Form MainForm
		{
			set
			{
				if(mainForm == value)
					return;
				if(OnMainFormSizeChangedHandler == null)
					OnMainFormSizeChangedHandler = new EventHandler(OnMainFormSizeChanged);
				if(OnMainFormLayoutHandler == null)
					OnMainFormLayoutHandler = new LayoutEventHandler(OnMainFormLayout);
				if(mainForm != null)
				{
					mainForm.SizeChanged -= OnMainFormSizeChangedHandler;
					mainForm.Layout -= OnMainFormLayoutHandler;
				}
				mainForm = value;
				
				if(!InDesignMode)
					focusHandler.Parent = mainForm;

				if(mainForm != null)
				{
					mainForm.SizeChanged += OnMainFormSizeChangedHandler;
					mainForm.Layout += OnMainFormLayoutHandler;
				}
				RaisePropertyChanged(typeof(IBarManager).GetProperty("MainForm"));
			}
			get
			{
				return mainForm;
			}
		}
		/// <summary>
		/// WM_MDISETMENU is answered with zero and never reaches the original procedure, so the
		/// merged bar menu is rebuilt instead of a native menu. It also marks the next size-driven
		/// update as skippable. WM_MDIREFRESHMENU is swallowed for the same reason, and everything
		/// else chains to the saved procedure.
		/// </summary>
		private IntPtr MDIContainerProc(IntPtr hwnd, IntPtr msg, IntPtr wParam, IntPtr lParam)
		{
			if(msg == (IntPtr)WINAPI.WM_MDISETMENU)
			{
				skipNextOnSizeMDIMenuUpdate = true;
				DefaultManager.UpdateMDIMenu();
				return IntPtr.Zero;
			}
			if(msg == (IntPtr)WINAPI.WM_MDIREFRESHMENU)
				return IntPtr.Zero;
			return WINAPI.CallWindowProc(prevMDIContainerProc, hwnd, msg, wParam, lParam);
		}
		/// <summary>
		/// Called from the hook when WM_MDISETMENU is sent to the MDI client. It subclasses the
		/// client once and does nothing after that, or in design mode.
		/// </summary>
		private void SubclassMDIClient(IntPtr hwnd)
		{
			if(InDesignMode || wndProc != null)
				return;
			mdiFrameChildHandle = hwnd;
			// subclass MDI Client
			wndProc = new WINAPI.WndProc(MDIContainerProc);
			prevMDIContainerProc = WINAPI.SetWindowProc(hwnd, wndProc);
		}

		public override string Name {set{base.Name = value;} get{return base.Name == null ? "Default Bar Manager" : base.Name;}}

		public IBehaviorCollection Behaviors {get{return behaviorCollection;}}
		public IBarCollection Bars {get{return barCollecion;}}
		public IBarItemCollection BarItems {get{return barItemCollection;}}
		public IBarItemCategoryCollection BarItemCategories {get{return barItemCategoryCollection;}}
		public ISkinCollection Skins {get{return skinCollection;}}

		/// <summary>
		/// Recreates only the predefined items whose predefined Guid is missing. The first three
		/// are looked up in BarItems and the last three in Bars.
		/// </summary>
		protected virtual void RestoreDefaultItems()
		{
			if(((ISearchable)BarItems).Find(CustomizeBarItem.predefinedGuid) == null)
				new CustomizeBarItem();
			if(((ISearchable)BarItems).Find(Separator.predefinedGuid) == null)
				new Separator();
			if(((ISearchable)BarItems).Find(RightAlignSeparator.predefinedGuid) == null)
				new RightAlignSeparator();
			if(((ISearchable)Bars).Find(MdiChildsListItem.predefinedGuid) == null)
				new MdiChildsListItem();
			if(((ISearchable)Bars).Find(BarListItem.predefinedGuid) == null)
				new BarListItem();
			if(((ISearchable)Bars).Find(BarContainerContext.predefinedGuid) == null)
				new BarContainerContext();
		}
		/// <summary>
		/// Runs on every idle pass and refreshes the state of every item and bar. Every entry must
		/// be a CoolBarsUIComponent. Exceptions are swallowed so one failure does not break the
		/// idle loop.
		/// </summary>
		private void OnIdle(object sender, EventArgs e)
		{
			try {
				UpdateItemsState();} catch {}
		}
		private void OnApplicationExit(object sender, EventArgs e)
		{
			try {
				SerializeToTheRegistry();
				base.Dispose();}catch{}
		}
		/// <summary>
		/// MakeSnapshot already returns a MemoryStream holding the serialized CoolBarsSnapshot.
		/// That stream is serialized again, so the registry value is two layers deep, and
		/// RegistrySnapshot plus ToCoolBarsSnapshot undo both layers. Any failure leaves the
		/// registry untouched.
		/// </summary>
		private void SerializeToTheRegistry()
		{
			if(InDesignMode)
				return;
			try
			{
				object snapshot = MakeSnapshot();
				if(snapshot == null)
					return;
				Microsoft.Win32.RegistryKey regKey = Application.UserAppDataRegistry;
				if(regKey == null)
					return;
				BinaryFormatter formatter = new BinaryFormatter();
				MemoryStream regStream = new MemoryStream();
				formatter.Serialize(regStream, snapshot);
				regKey.SetValue("CoolBars", regStream.ToArray());
			}
			catch{}
		}
		private void UpdateItemsState()
		{
			foreach(CoolBarsUIComponent  item in BarItems)
				item.UpdateState();
			foreach(CoolBarsUIComponent  item in Bars)
				item.UpdateState();
		}
		/// <summary>
		/// Hides every bar and removes the three hooks. It detaches the main form and the designer,
		/// idle and exit handlers, then disposes the collections and removes the message filter.
		/// Clearing defaultManager lets a later DefaultManager read build a new instance.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if(disposing)
			{
				foreach(IBar bar in Bars)
					bar.Visible = false;

				if(mouseHook != null)
				{
					mouseHook.Dispose();
					mouseHook = null;
				}
				if(keyboardHook != null)
				{
					keyboardHook.Dispose();
					keyboardHook = null;
				}
				if(callWndProcHook != null)
				{
					callWndProcHook.Dispose();
					callWndProcHook = null;
				}

				MainForm = null;
			
				if(DesignMode)
				{
					IDesignerHost host = (IDesignerHost)Site.GetService(typeof(IDesignerHost));
					host.Activated -= OnDesignerActivatedHandler;
					host.Deactivated -= OnDesignerDeactivatedHandler;
				}
				if(OnIdleHandler != null)
				{
					Application.Idle -= OnIdleHandler;
					OnIdleHandler = null;
				}
				if(OnApplicationExitHandler != null)
				{
					Application.ApplicationExit -= OnApplicationExitHandler;
					OnApplicationExitHandler = null;
				}

				barItemCollection.Dispose();
				barItemCategoryCollection.Dispose();
				barCollecion.Dispose();
				behaviorCollection.Dispose();
				skinCollection.Dispose();

				Application.RemoveMessageFilter(this);
				defaultManager = null;
				NormalImages = null;
				LargeImages = null;
			}
			base.Dispose(disposing);
		}
		/// <summary>
		/// The returned stream is left positioned at its end. ToCoolBarsSnapshot seeks to 0 before
		/// reading, so the same stream can be restored more than once.
		/// </summary>
		public object MakeSnapshot()
		{
			BinaryFormatter formatter = new BinaryFormatter();
			MemoryStream buffer = new MemoryStream();
			formatter.Serialize(buffer, new CoolBarsSnapshot(this));
			return buffer;
		}
		/// <summary>
		/// Accepts null, a CoolBarsSnapshot, or a MemoryStream made by MakeSnapshot. Any other type
		/// fails the cast. The binder resolves types by name only.
		/// </summary>
		internal static CoolBarsSnapshot ToCoolBarsSnapshot(object snapshot)
		{
			if(snapshot == null)
				return null;
			CoolBarsSnapshot coolSnapshot = snapshot as CoolBarsSnapshot;
			if(coolSnapshot != null)
				return coolSnapshot;
			MemoryStream buffer = (MemoryStream)snapshot;
			BinaryFormatter formatter = new BinaryFormatter();
			buffer.Seek(0, SeekOrigin.Begin);
			formatter.Binder = new CoolBarsSnapshotTypeBinder();
			return (CoolBarsSnapshot)formatter.Deserialize(buffer);
		}
		/// <summary>
		/// A null snapshot runs only the Init step, which clears the collections. Otherwise all
		/// four steps run in order, each over the whole tree, so every item exists before
		/// references are resolved. Predefined items are then put back in both cases.
		/// </summary>
		public void RestoreFromSnapshot(object _snapshot)
		{
			if(_snapshot == null)
				RestoreFromCoolBarsItemSnapshot(null, SnapshotRestoreStep.Init);
			else
			{
				CoolBarsSnapshot coolSnapshot = ToCoolBarsSnapshot(_snapshot);
				RestoreFromCoolBarsItemSnapshot(coolSnapshot.BarManagerSnapshot, SnapshotRestoreStep.Init);
				RestoreFromCoolBarsItemSnapshot(coolSnapshot.BarManagerSnapshot, SnapshotRestoreStep.Values);
				RestoreFromCoolBarsItemSnapshot(coolSnapshot.BarManagerSnapshot, SnapshotRestoreStep.References);
				RestoreFromCoolBarsItemSnapshot(coolSnapshot.BarManagerSnapshot, SnapshotRestoreStep.Runtime);
			}
			RestoreDefaultItems();
		}
		protected override object MakeCoolBarsItemSnapshot()
		{
			return new Snapshot(this);
		}
		/// <summary>
		/// Runs once per step. Bars are hidden on every step. The default behaviors and skins are
		/// re-resolved by Guid on every step, and the saved skin Guids must match skins already in
		/// Skins because both skin setters reject null. The Values step writes the flags directly,
		/// without change events. Only categories, items and bars are restored, in that order,
		/// while skins and behaviors stay as they are.
		/// </summary>
		protected override void RestoreFromCoolBarsItemSnapshot(object _snapshot, SnapshotRestoreStep step)
		{
			Snapshot snapshot = (Snapshot)_snapshot;

			base.RestoreFromCoolBarsItemSnapshot(_snapshot, step);
			// hide bars
			// first hide all
			foreach(IBar bar in Bars)
				bar.Visible = false;

			if(snapshot != null)
			{
				defaultPopupBarBehavior = (IBarBehavior)behaviorCollection.Find(snapshot.defaultPopupBarBehavior);
				defaultToolBarBehavior = (IBarBehavior)behaviorCollection.Find(snapshot.defaultToolBarBehavior);
				defaultMenuBarBehavior = (IBarBehavior)behaviorCollection.Find(snapshot.defaultMenuBarBehavior);
				DefaultSkin	= (ISkin)skinCollection.Find(snapshot.defaultSkin);
				Skin		= (ISkin)skinCollection.Find(snapshot.skin);

				if(step == SnapshotRestoreStep.Values)
				{
					showLargeImages			= snapshot.showLargeImages;
					showToolTips				= snapshot.showTooltips;
					showShortcutInToolTips		= snapshot.showShortcutInTooltips;

					NormalImages				= Snapshot.UnpackImageList((System.Collections.Specialized.ListDictionary)snapshot.extensions["NormalImages"]);
					// A missing normal list is replaced by an empty 16x16 one. The large list may
					// stay null, which makes ShowLargeImages report false.
					if(NormalImages == null)
					{
						ImageList normal = new ImageList();
						normal.ImageSize = new Size(16, 16);
						NormalImages = normal;
					}
					LargeImages					= Snapshot.UnpackImageList((System.Collections.Specialized.ListDictionary)snapshot.extensions["LargeImages"]);
				}
				RestoreCollectionFromSnapshot((InternalCollectionBase)BarItemCategories,	snapshot.categories,	step);
				RestoreCollectionFromSnapshot((InternalCollectionBase)BarItems,			snapshot.items,		step);
				RestoreCollectionFromSnapshot((InternalCollectionBase)Bars,				snapshot.bars,		step);
			}
			else
			{

				// With no snapshot, Init disposes every category, item and bar and creates a
				// customize item and a separator. Values resets both image lists to their empty
				// defaults.
				if(step == SnapshotRestoreStep.Init)
				{
					RestoreCollectionFromSnapshot((InternalCollectionBase)BarItemCategories,	null,	step);
					RestoreCollectionFromSnapshot((InternalCollectionBase)BarItems,			null,		step);
					RestoreCollectionFromSnapshot((InternalCollectionBase)Bars,				null,		step);
				
					new CustomizeBarItem();
					new Separator();
				}
				else if(step == SnapshotRestoreStep.Values)
				{
					ImageList normal				= new ImageList();
					normal.ImageSize				= new Size(16, 16);
					NormalImages					= normal;
					ImageList large					= new ImageList();
					large.ImageSize					= new Size(24, 24);
					LargeImages						= large;
				}
			}
		}
		/// <summary>
		/// Each live item either restores from the snapshot entry with its Guid or is disposed. The
		/// i-- re-reads the same index, relying on Dispose taking the item out of the collection.
		/// Snapshot entries with no live item are then restored as new items. For example, live
		/// [A,B] with snapshot [B,C] disposes A, restores B in place and creates C. Items created
		/// in the Init step receive the later steps through the first loop.
		/// </summary>
		private void RestoreCollectionFromSnapshot(InternalCollectionBase collection, CoolBarsItemSnapshot.CoolBarsItemSnapshots snapshot, SnapshotRestoreStep step)
		{
			System.Collections.IList items = (System.Collections.IList)collection;

			for(int i = 0 ; i < collection.Count ; i++)
			{
				ICoolBarsItem item = (ICoolBarsItem)items[i];
				CoolBarsItemSnapshot itemSnapshot = snapshot == null ? null : snapshot.Find(item.Guid);
				if( itemSnapshot == null)
				{
					((IDisposable)item).Dispose();
					i--;
				}
				else
					((ICoolBarsSerializable)item).RestoreFromSnapshot(itemSnapshot, step);
			}
			if(snapshot != null)
				foreach(CoolBarsItemSnapshot item in snapshot)
					if(collection.Find(item.Guid) == null)
						item.Restore();
		}

		public IBarBehavior DefaultPopupBarBehavior {get{return defaultPopupBarBehavior;}}
		[Browsable(false)]
		public IBarBehavior DefaultToolBarBehavior {get{return defaultToolBarBehavior;}}
		[Browsable(false)]
		public IBarBehavior DefaultMenuBarBehavior {get{return defaultMenuBarBehavior;}}

		/// <summary>
		/// Assigning the same object does nothing and null throws. A skin not yet in Skins is
		/// added. Both the new and the previous default raise a "Default" property change.
		/// </summary>
		public ISkin DefaultSkin
		{
			get {return defaultSkin;}
			set
			{ 
				if(object.ReferenceEquals(value, defaultSkin))
					return;
				if(value == null)
					throw new Exception("Default skin can't be set to null object");
				if(!Skins.Contains(value))Skins.Add(value);
				ISkin defaultOfPrev = defaultSkin;
				defaultSkin = value;
				((ICoolBarsItemInternal)defaultSkin).RaisePropertyChanged(typeof(ISkin).GetProperty("Default"));
				if(defaultOfPrev != null) ((ICoolBarsItemInternal)defaultOfPrev).RaisePropertyChanged(typeof(ISkin).GetProperty("Default"));
			}
		}
		/// <summary>
		/// Null is rejected before the identity check. The skin is added to Skins if needed, and
		/// both the new and the old skin raise "Active". OnSkinChanged runs only when there was a
		/// previous active skin.
		/// </summary>
		public ISkin Skin 
		{
			get {return activeSkin;}
			set
			{ 
				if(value == null)
					throw new Exception("Active skin can't be set to null object");
				if(object.ReferenceEquals(value, activeSkin))
					return;
				if(!Skins.Contains(value)) Skins.Add(value);
				ISkin activeOfPrev = activeSkin;
				activeSkin = value;
				((ICoolBarsItemInternal)activeSkin).RaisePropertyChanged(typeof(ISkin).GetProperty("Active"));
				if(activeOfPrev != null)
				{
					((ICoolBarsItemInternal)activeOfPrev).RaisePropertyChanged(typeof(ISkin).GetProperty("Active"));
					OnSkinChanged();
				}
			}
		}
		public Form CustomizeForm
		{
			get{return BradaFen.Windows.Forms.CustomizeForm.GetDefaultForm(this);}
		}

		/// <summary>
		/// Re-applies the complete current state through a snapshot round trip, then rebuilds the
		/// MDI merge. The restore sets Skin to the same object again, which returns early, so this
		/// does not recurse.
		/// </summary>
		public event EventHandler SkinChanged;
		protected virtual void OnSkinChanged()
		{
			RestoreFromSnapshot(MakeSnapshot());
			ClieanMDIMenu();
			UpdateMDIMenu();
			if(SkinChanged != null)
				SkinChanged(this, EventArgs.Empty);
		}

		/// <summary>
		/// Only Alt and F10 system keys are handled, and both down and up are always consumed, so
		/// the default window-menu activation never runs. In customize or design mode nothing else
		/// happens. On key-down an open UI action is cancelled. On key-up the main menu opens
		/// unless that key-down cancelled something; for example, Alt pressed with a menu open
		/// closes it and Alt released does not reopen it.
		/// </summary>
		bool System.Windows.Forms.IMessageFilter.PreFilterMessage(ref System.Windows.Forms.Message m)
		{
			if(m.Msg == WM_SYSKEYDOWN)
			{
				if(m.WParam.ToInt32() == WINAPI.VK_MENU || m.WParam.ToInt32() == WINAPI.VK_F10)
				{
					if(InCustomizeMode || InDesignMode)
						return true;
					skipActivation = DeactivateMainMenu();
					return true;
				}
			}
			if(m.Msg == WM_SYSKEYUP)
			{
				if(m.WParam.ToInt32() == WINAPI.VK_MENU || m.WParam.ToInt32() == WINAPI.VK_F10)
				{
					if(InCustomizeMode || InDesignMode)
						return true;
					if(!skipActivation)
						ActivateMainMenu();
					else
						skipActivation = false;
					return true;
				}
			}
			return false;
		}

		internal event EventHandler KillFocus;
		private void OnKillFocus()
		{
			if(KillFocus != null)
				KillFocus(this, EventArgs.Empty);
		}

		/// <summary>
		/// Triggered by WM_SETTINGCHANGE. It reloads strings, resets both built-in skin classes,
		/// drops input focus and redraws every visible bar that has a BarControl.
		/// </summary>
		private void ResetSkins()
		{
			// reload bar manager resources
			stringResources = new ResourceManager("strings", typeof(CoolBarsCore).Assembly);
			// reset winxp and win2k skins
			WinXPSkin.Reset();
			Win2KSkin.Reset();

			// reset input focus
			InputFocus = null;

			// refresh all visible bars
			BarControl control;
			foreach(IBar bar in Bars)
				if(bar.Visible)
					if((control = (bar.BarControl as BarControl)) != null)
						control.RefreshBar();
		}

		/// <summary>
		/// Needs an MDI-container main form and a main menu. A change of active child first removes
		/// items merged for the old child. With no active child the saved state resets to Normal.
		/// Otherwise the child's state is recorded and merged.
		/// </summary>
		internal void UpdateMDIMenu()
		{
			if(MainForm == null || !MainForm.IsMdiContainer || MainMenu == null)
				return;
			if(mergedMDIChild != null && MainForm.ActiveMdiChild != mergedMDIChild)
				ClieanMDIMenu();
			if(MainForm.ActiveMdiChild == null)
			{
				this.prevMDIChildState = FormWindowState.Normal;
				return;
			}

			prevMDIChildState = MainForm.ActiveMdiChild.WindowState;
			MergeMDIMenu(MainForm.ActiveMdiChild);
		}
		private void OnMainFormLayout(object sender, LayoutEventArgs e)
		{
			skipNextOnSizeMDIMenuUpdate = false;
		}
		/// <summary>
		/// Called on WM_SIZE for any window, and it acts only for the active MDI child. An
		/// unchanged state is ignored unless the child is maximized. The skip flag from
		/// WM_MDISETMENU suppresses a single update unless the child is maximized; for example, a
		/// child going from Normal to Maximized always reaches UpdateMDIMenu.
		/// </summary>
		internal void OnUpdateMDIMenu(IntPtr hwnd)
		{
			if(InDesignMode)
            	return;
			Form child = Control.FromHandle(hwnd) as Form;
			if(MainForm == null || child == null || child != MainForm.ActiveMdiChild)
            	return;
			if(child.WindowState == prevMDIChildState && prevMDIChildState != FormWindowState.Maximized)
            	return;
			if(skipNextOnSizeMDIMenuUpdate)
			{
				skipNextOnSizeMDIMenuUpdate = false;
				if(child.WindowState != FormWindowState.Maximized)
					return;
            }
			UpdateMDIMenu();
        }
		/// <summary>
		/// Disposes every IMergedItem in the main menu, and i-- relies on disposal removing the
		/// item. It then resets the merge state. In design mode it returns before touching that
		/// state.
		/// </summary>
		internal void ClieanMDIMenu()
		{
			if(InDesignMode)
				return;
			if(MainMenu != null)
			{
				for(int i = 0 ; i < MainMenu.BarItems.Count ; i++)
				{
					IBarItem item = MainMenu.BarItems[i];
					if(item is IMergedItem)
					{
						((IDisposable)item).Dispose();
						i--;
					}
				}
			}
			mergedMDIChild = null;
			mergedMDISysMenu = false;
		}
		/// <summary>
		/// The first call fixes mergedMDIChild, and later checks use that child's state. If the
		/// buttons are merged but the child is no longer maximized, the menu is cleared and the
		/// merge rerun; after the clean the flag is false, so the rerun adds nothing unless the
		/// child is maximized again. If nothing is merged and the child is maximized, the buttons
		/// are added.
		/// </summary>
		private void MergeMDIMenu(Form child)
		{
			if(mergedMDIChild == null)
				mergedMDIChild = child;
			if(mergedMDISysMenu)
			{
				if(mergedMDIChild.WindowState != FormWindowState.Maximized)
				{
					ClieanMDIMenu();
					MergeMDIMenu(child);
				}
			}
			else if(mergedMDIChild.WindowState == FormWindowState.Maximized)
				MergeMDISysMenu();
		}
		/// <summary>
		/// The system bar goes first. A right-align separator follows the existing items, then
		/// minimize, restore and close, all bound to the merged child.
		/// </summary>
		private void MergeMDISysMenu()
		{
			mergedMDISysMenu = true;
			MainMenu.BarItems.Insert(0, new MDISysBar(mergedMDIChild));
			MainMenu.BarItems.Add(new MergedRightAlignSeparator());
			MainMenu.BarItems.Add(new MDIMinimizeBarItem(mergedMDIChild));
			MainMenu.BarItems.Add(new MDIRestoreBarItem(mergedMDIChild));
			MainMenu.BarItems.Add(new MDICloseBarItem(mergedMDIChild));
		}

		/// <summary>
		/// The input handler's control when one holds focus, otherwise
		/// CoolBarsControlBase.CurrentFocus.
		/// </summary>
		public Control ActiveControl
		{
			get
			{
				if(InputFocus != null)
					return InputFocus.Control;
				return CoolBarsControlBase.CurrentFocus;
			}
		}
		/// <summary>
		/// True only when the active control is a CoolBarsControlBase whose CancelUIAction reports
		/// that it cancelled something.
		/// </summary>
		private bool DeactivateMainMenu()
		{
			CoolBarsControlBase control = ActiveControl as CoolBarsControlBase;
			return control != null && control.CancelUIAction();
		}
		/// <summary>
		/// If an action was cancelled, that counts as handled. Otherwise the first enabled, visible
		/// item control in the main menu that can drive the UI chain starts its action, skipping
		/// the MDI system bar. It returns false when the menu is missing or hidden, or when no such
		/// control exists.
		/// </summary>
		private bool ActivateMainMenu()
		{
			if(DeactivateMainMenu())
				return true;
			if(MainMenu == null || !MainMenu.Visible)
				return false;
			CoolBarsControlBase control = MainMenu.BarControl as CoolBarsControlBase;
			BarItemControl chain;
			if(control != null) foreach(Control c in control.Controls)
				if((chain = c as BarItemControl) != null && chain.CanControlUIChain && chain.Enabled && chain.Visible && !(chain.BarItem is MDISysBar))
				{
					chain.StartUIAction();
					return true;
				}
			return false;
		}

		/// <summary>
		/// Visible bar containers on the main form are searched first for a control whose behavior
		/// is MenuBarBehavior or a subclass. Failing that, it falls back to the first visible bar
		/// using DefaultMenuBarBehavior. It returns null when there is no main form or no match.
		/// </summary>
		protected CoolBarsControlBase FindMainMenuControl()
		{
			if(MainForm == null)
				return null;
			foreach(Control ctrl in MainForm.Controls)
				if(ctrl.Visible)
				{
					IBarContainer container = ctrl as IBarContainer;
					if(container != null)
					{
						Type menuBehaviorType = typeof(MenuBarBehavior);
						foreach(BarControl control in container.BarControls)
						{
							Type controlBehaviorType = control.Behavior.GetType();
							if(controlBehaviorType == menuBehaviorType || controlBehaviorType.IsSubclassOf(menuBehaviorType))
								return control;
						}
					}
				}
			foreach(IBar bar in Bars)
				if(bar.Visible && bar.Behavior == DefaultMenuBarBehavior)
					return bar.BarControl as CoolBarsControlBase;
			return null;
		}

		/// <summary>
		/// A static event with explicit accessors over a private static delegate. It is raised
		/// after every InputFocus change.
		/// </summary>
		private static event EventHandler OnUIChainChangedHandler = null;
		public static event EventHandler UIChainChanged
		{
			add{OnUIChainChangedHandler += value;} remove{OnUIChainChangedHandler -= value;}
		}
		protected static void OnUIChainChanged(object sender)
		{
			if(OnUIChainChangedHandler == null)
				return;
			OnUIChainChangedHandler(sender, EventArgs.Empty);
		}

		/// <summary>
		/// prevActive is static and suppresses repeats, so handlers see only real transitions.
		/// Deactivation also clears InputFocus before the handlers run.
		/// </summary>
		static bool prevActive = false;
		private static ActivateUIEventHandler OnActivateUIHandler = null;
		public static event ActivateUIEventHandler ActivateUI
		{
			add{OnActivateUIHandler += value;} remove{OnActivateUIHandler -= value;}
		}
		protected virtual void OnActivateUI(bool activate)
		{
			if(prevActive == activate)
				return;
			prevActive = activate;
			if(!activate)
				InputFocus = null;
			if(OnActivateUIHandler != null)
				OnActivateUIHandler(this, activate);
		}
		internal static void FireActivateUI(bool activate)
		{
			if(inDesignMode && activeDesignTimeCodeBind == null)
				return;
			DefaultManager.OnActivateUI(activate);
		}

		/// <summary>
		/// Minimizing the main form counts as deactivation, and any other state counts as
		/// activation.
		/// </summary>
		private void OnMainFormSizeChanged(object sender, EventArgs e)
		{
			OnActivateUI(MainForm.WindowState != FormWindowState.Minimized);
		}

		private IInputHandler focusInput = null;
		/// <summary>
		/// Created by the field initializer before the constructor body runs, so MainForm can
		/// reparent it.
		/// </summary>
		private FocusHolder  focusHandler = new FocusHolder();
		public IInputHandler InputFocus
		{
			get{return focusInput;}
			set
			{
				if(focusInput == value)
					return;
				IInputHandler oldFocus = focusInput;
				focusInput = value;
				OnInputFocusChaged(oldFocus);
			}
		}
		/// <summary>
		/// The real window focus moves first, caught by the holder or restored from it. Then the
		/// old handler loses focus, the new handler gains it and the chain event fires. In design
		/// mode the new handler's design-time component is also selected in the designer.
		/// </summary>
		protected virtual void OnInputFocusChaged(IInputHandler prev)
		{
			if(!InDesignMode)
				if(InputFocus != null)
					focusHandler.CatchFocus();
				else
					focusHandler.RestoreFocus();
			if(prev != null)
				prev.OnLostFocus();
			if(InputFocus != null)
				InputFocus.OnGotInputFocus();
			OnUIChainChanged(this);

			if(InDesignMode && InputFocus != null && activeDesignTimeCodeBind != null && activeDesignTimeCodeBind.Site != null)
			{
				ISelectionService selectionService = (ISelectionService)activeDesignTimeCodeBind.Site.GetService(typeof(ISelectionService));
				if(selectionService != null)
					selectionService.SetSelectedComponents(new object[]{InputFocus.DesignTimeComponent});
			}
		}
		/// <summary>
		/// The window the focus holder took focus from, or zero when nothing is remembered.
		/// </summary>
		internal IntPtr PrevFocusOwner
		{
			get{return focusHandler.PrevFocusOwner;}
		}
	}
}
