/*
 * Declares the shared contracts for a bar and menu framework: enums, event delegates and
 * interfaces, with no state or logic of its own. IBarManager is the hub, holding collections of
 * bars, items, categories, behaviors and skins, plus the current input focus. An IBar is itself an
 * IBarItem and owns an item collection, so bars can nest. Behaviors turn an ISkin into an IBarSkin
 * through ExtractBarSkin, and bar skins and container skins create and measure the actual
 * controls. Snapshots pass as plain objects, and ICoolBarsSerializable restores them step by step
 * using SnapshotRestoreStep.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;

using BradaFen.Collections;
using BradaFen.Windows.Forms.Design;

namespace BradaFen.Windows.Forms {
	#region enum BarItemsLayout enum ControlAlign enum SnapshotRestoreStep
	public enum BarItemsLayout {
		Horizontal,
		Vertical
	}

	/// <summary>
	/// Right comes first, so it is value 0 and the default for an unassigned field of this type.
	/// </summary>
	public enum ControlAlign {
		Right,
		Left
	}

	/// <summary>
	/// Reset and Clearance are aliases of Init, all value 0, so a switch cannot use them as
	/// separate case labels, and ToString on 0 may return any of the three names. The remaining
	/// values rise in order: Values 1, References 2, Runtime 3.
	/// </summary>
	public enum SnapshotRestoreStep {
		Init,
		Values,
		References,
		Runtime,
		Reset = Init,
		Clearance = Init
	}
	#endregion

	#region event handlers
	public delegate void CodeBindDoneEventHandler( object sender, ICoolBarsItem prev );
	public delegate void ActivateUIEventHandler( object sender, bool activate );
	/// <summary>
	/// This delegate passes the PropertyInfo of the changed member, not a name string. It shares
	/// its name with System.ComponentModel.PropertyChangedEventHandler, so a file that imports both
	/// namespaces must qualify it.
	/// </summary>
	public delegate void PropertyChangedEventHandler( object sender, PropertyInfo propertyInfo );
	public delegate void ItemsCollectionChangedHandler( object sender, IBarItemCollection prev );
	public delegate void ItemClickEventHandler( object sender, IBarItem item );
	public delegate void CoolBarsItemSyncHandler( object sender, ICoolBarsItem item );
	#endregion

	#region interface IInputHandler
	/// <summary>
	/// IBarManager.InputFocus holds one IInputHandler at a time, and keystrokes are routed to it.
	/// Mouse callbacks receive a Point, and the left, right and middle buttons each have separate
	/// down and up methods.
	/// </summary>
	public interface IInputHandler {
		ICoolBarsUIItem CoolBarsItem { get; }
		object DesignTimeComponent { get; }
		Control Control { get; }

		void OnMouseEnter();
		void OnMouseLeave();
		void OnMouseMove( Point p );
		void OnMouseDown( Point p );
		void OnMouseUp( Point p );
		void OnRMouseDown( Point p );
		void OnRMouseUp( Point p );
		void OnMMouseDown( Point p );
		void OnMMouseUp( Point p );
		void OnGotInputFocus();
		void OnLostFocus();
		/// <summary>
		/// The virtual-key code arrives as a pointer-sized IntPtr, as in Win32 message parameters,
		/// so it must be converted before it is compared with Keys values.
		/// </summary>
		void OnKeystroke( IntPtr vkCode );

		/// <summary>
		/// Capture can be set directly, but focus is read-only and is requested through FocusInput.
		/// </summary>
		bool InputCapture { get; set; }
		void FocusInput();
		bool InputFocused { get; }

		bool CanControlUIChain { get; }

	}
	#endregion

	#region Common Items Interfaces
	/// <summary>
	/// BarManager is settable, so an item's link to its manager can be assigned or replaced after
	/// the item is created.
	/// </summary>
	public interface ICoolBarsItem : INamedItem {
		IBarManager BarManager { get; set; }

		bool UIVisible {
			get;
			set;
		}

		// registered property change event
		event PropertyChangedEventHandler PropertyChanged;
	}

	// forbids guid changing
	public interface INamedItem {
		string Name {
			get; set;
		}

		/// <summary>
		/// The setter is absent only on this interface; an implementing class could still expose
		/// one of its own.
		/// </summary>
		Guid Guid {
			get;
		}
	}

	/// <summary>
	/// Pattern and result are both untyped, so each implementer decides what it matches on and what
	/// it returns.
	/// </summary>
	public interface ISearchable {
		object Find( object pattern );
	}
	#endregion

	#region interface ISkinBase
	public interface ISkinBase {
	}
	#endregion

	#region interface ISkinDesignTime (in middle)
	namespace Design {
		/// <summary>
		/// Because it is declared inside a nested namespace block, its full name is
		/// BradaFen.Windows.Forms.Design.ISkinDesignTime, and the using directive above brings it
		/// into scope here.
		/// </summary>
		internal interface ISkinDesignTime {
			System.Drawing.Image PreviewImage { get; }
		}
	}
	#endregion

	#region interface IBarManager
	public interface IBarManager : ICoolBarsItem {
		event EventHandler UIModeChanged;
		event EventHandler DefaultSnapshotRestored;
		event EventHandler SkinChanged;

		event CoolBarsItemSyncHandler ItemCreated;
		event CoolBarsItemSyncHandler ItemRestored;

		bool DisableCustomization {
			get ;
			set ;
		}

		void RemoveCoolContext( Control control );

		/// <summary>
		/// Each Control maps to a CoolContext. One overload takes a ready context and the other
		/// takes an IBar, and RemoveCoolContext drops the mapping.
		/// </summary>
		CoolContext GetCoolContext( Control control );
		void SetCoolContext( Control control, CoolContext context );
		void SetCoolContext( Control control, IBar bar );

		// currently active environment
		bool InDesignMode { get; }
		bool InCustomizeMode { get; }

		// make a snapshot of the current state
		object MakeSnapshot();
		/// <summary>
		/// DefaultSnapshot is settable and uses the same untyped object form that MakeSnapshot
		/// returns and RestoreFromSnapshot accepts.
		/// </summary>
		object DefaultSnapshot { get; set; }

		IBar MainMenu { get; set; }

		Form MainForm { get; set; }

		Form CustomizeForm { get; }

		// all behaviors
		IBehaviorCollection Behaviors {
			get;
		}

		/// <summary>
		/// These three defaults are typed as IBarBehavior, while the Behaviors collection holds the
		/// broader IBehavior.
		/// </summary>
		IBarBehavior DefaultPopupBarBehavior {
			get;
		}
		IBarBehavior DefaultToolBarBehavior {
			get;
		}
		IBarBehavior DefaultMenuBarBehavior {
			get;
		}

		// all skins
		ISkinCollection Skins {
			get;
		}

		ISkin DefaultSkin {
			get; set;
		}

		ISkin Skin { 
			get; set; 
		}

		// all bars
		IBarCollection Bars {
			get ; 
		}

		// all bar items
		IBarItemCollection BarItems {
			get; 
		}

		// bar item categories
		IBarItemCategoryCollection BarItemCategories {
			get ;
		}

		// images
		bool ShowLargeImages {
			get; set;
		}
		bool ShowToolTips {
			get; set;
		}
		bool ShowShortcutInToolTips {
			get; set;
		}

		/// <summary>
		/// Images is read-only, but NormalImages and LargeImages can be replaced.
		/// </summary>
		ImageList Images {
			get;
		}
		ImageList NormalImages {
			get; set;
		}
		ImageList LargeImages {
			get; set;
		}

		// Used for routing Keystroke messages
		IInputHandler InputFocus { get; set; }

		// get active control
		Control ActiveControl {
			get;
		}

		void RestoreFromSnapshot( object snapshot );
		void Restore();

		/// <summary>
		/// ItemRestored can be raised from outside through this public method; ItemCreated has no
		/// matching Fire method in this contract.
		/// </summary>
		void FireItemRestored( ICoolBarsItem item );
	}
	#endregion

	#region ICoolBarsItemInternal (in middle)
	/// <summary>
	/// Its BarManager signature matches ICoolBarsItem's, so one public property can satisfy both.
	/// Being internal, RaisePropertyChanged is reachable only within the assembly.
	/// </summary>
	internal interface ICoolBarsItemInternal {
		IBarManager BarManager { get; set; }
		void RaisePropertyChanged( PropertyInfo propertyInfo );
	}
	#endregion

	#region BarItemCategories
	/// <summary>
	/// This collection pattern recurs for items, bars, skins and behaviors. The int indexer is
	/// redeclared with `new` to return the typed element, a string indexer looks up by name, and
	/// calls made through a plain IList reference still reach the object-typed members.
	/// </summary>
	public interface IBarItemCategoryCollection : IList, IActiveCollection, ISearchable {
		IBarItemCategory this [ string name ] { get;}
		new IBarItemCategory this [ int index ] { get;}
		new int Add( IBarItemCategory value );
		new void Remove( IBarItemCategory value );
	}

	public interface IBarItemCategory : ICoolBarsItem {
		IBarItemCollection BarItems {
			get;
		}
	}
	#endregion

	#region interface IBarItemCollection
	public interface IBarItemCollection: IList, IActiveCollection, ISearchable  {
		IBarItem this [ string name ] { get;}
		new IBarItem this [ int index ] { get;}
		new int Add( IBarItem value );
		new void Remove( IBarItem value );
	}
	#endregion

	#region interface IBarItem
	/// <summary>
	/// CreateControl returns an array, so one item may produce several controls on a bar.
	/// OnControlDisposed lets the item hear when one of them goes away.
	/// </summary>
	public interface IBarItem : ICoolBarsUIItem {
		Control[] CreateControl( Control bar, IBarItem topInterface );
		void OnControlDisposed( Control ctrl );
	}
	#endregion

	#region interface IBarCollection
	public interface IBarCollection: IList, IActiveCollection, ISearchable {
		IBar this [ string name ] { get;}
		new IBar this [ int index ] { get;}
		new int Add( IBar value );
		new void Remove( IBar value );
	}
	#endregion

	#region interface IBarCheckItem
	public interface IBarCheckItem : ICoolBarsUIItem {

		bool Checked {
			get;
			set;
		}
	}
	#endregion

	#region interface IBar
	/// <summary>
	/// Because IBar derives from IBarItem, a bar can sit in another bar's BarItems collection.
	/// </summary>
	public interface IBar: IBarItem {
		DragDropEffects AllowedDDEffects {
			get;
		}

		bool IsDDSource {
			get;
		}

		IBarItemCollection BarItems {
			get;
		}

		bool Visible {
			get;
			set;
		}
		bool Mondatory {
			get;
			set;
		}
		bool Combined {
			get;
			set;
		}
		bool Fixed {
			get;
			set;
		}
		bool Moveable {
			get;
			set;
		}
		bool Floatable {
			get;
			set;
		}
		bool Floating {
			get;
			set;
		}
		bool Dockable {
			get;
			set;
		}
		DockStyle DockStyle {
			get;
			set;
		}
		Point DockPoint {
			get;
			set;
		}
		Point ScreenDockPoint {
			get;
			set;
		}
		Control DockAfter {
			get;
			set;
		}
		Control DockBefore {
			get;
			set;
		}
		Control DockOn {
			get;
			set;
		}
		/// <summary>
		/// The value is exchanged with IBarContainer.UpdateLayoutDomination, which receives the
		/// dominant bar.
		/// </summary>
		int LayoutDomination {
			get;
			set;
		}
		int DockOrder {
			get;
			set;
		}
		Rectangle FloatingBounds {
			get;
			set;
		}

		Control Popup( Point point );

		Control BarControl {
			get;
		}
		Control DragControl {
			get;
		}

		void OnItemClick( IBarItem item );

		IBarItem DefaultItem {
			get;
			set;
		}

		IBarSkin BarSkin {
			get;
		}

		event ItemClickEventHandler ItemClick;
		event EventHandler VisibleChanged;
		event ItemsCollectionChangedHandler ItemsCollectionChanged;
	}
	#endregion

	#region IBarContainer
	/// <summary>
	/// BarControls is an untyped IList. LayoutBars arranges those controls, and CaptionChanged
	/// reports changes to the read-only Caption.
	/// </summary>
	public interface IBarContainer {
		IBarManager BarManager {
			get;set;
		}

		Control Control {
			get;
		}

		Control Parent {
			get; set;
		}

		string Caption {
			get;
		}
		event EventHandler CaptionChanged;

		IList BarControls {
			get;
		}

		void LayoutBars();

		void UpdateLayoutDomination( IBar dominant );
	}
	#endregion

	#region interface IBarContainerSkin
	/// <summary>
	/// Every measurement takes the container as an argument, so one skin instance can serve many
	/// containers.
	/// </summary>
	public interface IBarContainerSkin: ISkinBase {
		Control CreateContainerControl();

		int BarsSeparatorHeight( IBarContainer container );

		int NonBarItemsTopMargin( IBarContainer container );
		int NonBarItemsLeftMargin( IBarContainer container );
		int NonBarItemsRightMargin( IBarContainer container );
		int NonBarItemsBottomMargin( IBarContainer container );

		int NonBarItemsMinimumWidth( IBarContainer container );

		Size EmptyBarsBounds( IBarContainer container );
		Size NonBarItemsSize( IBarContainer container );

		void InitializeNonBarControls( IBarContainer container );
		void LayoutNonBarControls( IBarContainer container );
		void PaintNonBarItems( IBarContainer container, PaintEventArgs e );
	}
	#endregion

	#region interface ISkinCollection
	public interface ISkinCollection : IList, IActiveCollection {
		ISkin this [ string name ] { get;}
		new ISkin this [ int index ] { get;}
		new int Add( ISkin value );
		new void Remove( ISkin value );
	}
	#endregion

	#region interface ISkin
	/// <summary>
	/// A skin groups five parts: two container skins (floating and popup) and three bar skins
	/// (menu, tool and popup).
	/// </summary>
	public interface ISkin: ICoolBarsItem, ISkinBase {
		Image GetDefaultImage( string index );

		bool Active {
			get;
			set;
		}
		bool Default {
			get;
			set;
		}

		IBarContainerSkin FloatingBarContainer {
			get;
		}
		IBarContainerSkin PopupBarContainer {
			get;
		}

		IBarSkin MenuBar {
			get;
		}
		IBarSkin ToolBar {
			get;
		}
		IBarSkin PopupBar {
			get;
		}

		Size DefaultItemImageSize {
			get;
		}

		Control CreateShadowWindow( Control target );
	}
	#endregion

	#region interface IBarSkin
	/// <summary>
	/// Only CreateBarControl takes an IBar. The other factories take a Control bar, such as the one
	/// CreateBarControl returns, and MinimumBounds and the margin queries measure that same
	/// control.
	/// </summary>
	public interface IBarSkin: ISkinBase {
		Size MinimumBounds( Control bar );
		Size NonItemsSize( Control bar );
		int NonItemsLeftMargin( Control bar );
		int NonItemsTopMargin( Control bar );
		int NonItemsRightMargin( Control bar );
		int NonItemsBottomMargin( Control bar );

		Control CreateBarControl( IBar bar );
		Control CreateBarDragControl( Control bar );
		Control CreateCustomizeControl( Control bar );
		Control CreateSubBarControl( Control bar, IBar item );
		Control CreateBarItemControl( Control bar, IBarItem item );

		// Generic
		Control CreateSeparator( Control bar, IBarItem item );
		Control CreateRASeparator( Control bar, IBarItem item );

		Control CreateMDISysBar( Control bar, IBarItem item );
		Control CreateMDICloseBarItem( Control bar, IBarItem item );
		Control CreateMDIMinimizeBarItem( Control bar, IBarItem item );
		Control CreateMDIRestoreBarItem( Control bar, IBarItem item );

		void PaintNonBarItems( Control container, PaintEventArgs e );
	}
	#endregion

	#region interface IBehaviorCollection
	public interface IBehaviorCollection: IList, IActiveCollection, ISearchable {
		IBehavior this [ string name ] { get; }
		new IBehavior this [ int index ] { get;}
		new int Add( IBehavior value );
		new void Remove( IBehavior value );
	}
	#endregion

	#region interface IBehavior
	/// <summary>
	/// ExtractBarSkin maps a whole ISkin to one IBarSkin, and ISkin exposes three such parts to
	/// choose from.
	/// </summary>
	public interface IBehavior : ICoolBarsItem {
		bool CanControlUIChain {
			get;
		}

		IBarSkin ExtractBarSkin( ISkin skin );
	}
	#endregion

	#region interface IBarBehavior
	/// <summary>
	/// Unlike IBarSkin, CreateBarItemControl here returns an array, matching
	/// IBarItem.CreateControl.
	/// </summary>
	public interface IBarBehavior : IBehavior {
		Control CreateBarControl( IBar bar );
		Control CreateCaptionControl( Control bar );
		Control CreateCustomizeControl( Control bar );
		Control[] CreateBarItemControl( Control bar, IBarItem item );
	}
	#endregion

	#region interface ICoolBarsUIItem
	/// <summary>
	/// Image is read-only, while NormalImage and LargeImage are settable, and ShowLargeImage and
	/// ActualImageSize are read-only beside them.
	/// </summary>
	public interface ICoolBarsUIItem : ICoolBarsItem {

		IBehavior Behavior {
			get ; set ;
		}
		ISkin Skin {
			get ; set ;
		}
		IBarItemCategory Category {
			get ; set ;
		}
		bool ShowLargeImage {
			get ;
		}
		Size ActualImageSize {
			get ;
		}

		string Label {
			get; set ;
		}

		string Description {
			get; set ;
		}

		string TooltipText {
			get ; set ;
		}

		Image Image {
			get ;
		}

		Image NormalImage {
			get ; set ;
		}

		Image LargeImage {
			get ; set ;
		}

		int ImageIndex {
			get ; set ;
		}

		Shortcut Shortcut {
			get ; set ;
		}
		
		string ShortcutText {
			get ; set ;
		}

		int Hotkey {
			get;
		}

		bool Disabled {
			get; set;
		}

		bool Customizable {
			get; set;
		}

		void DrawImage(
			Graphics g,
			Rectangle bounds );

		void DrawImageShadow( 
			Graphics g,
			Rectangle bounds,
			Color background );

		/// <summary>
		/// This overload draws a given image instead of the item's own.
		/// </summary>
		void DrawImageShadow( 
			Image image,
			Graphics g,
			Rectangle bounds,
			Color background );

		bool AlwaysShowText {
			get; set;
		}

		bool AlwaysShowImage {
			get; set;
		}

		event EventHandler SkinChanged;
		event EventHandler BehaviorChanged;

		/// <summary>
		/// FireClick lets code outside the item raise Click.
		/// </summary>
		void FireClick();
		event EventHandler Click;

		bool InDesignMode {
			get;
		}

		bool InCustomizeMode {
			get;
		}

	}
	#endregion

	#region interface ICoolBarsUIItemInternal (in middle)
	internal interface ICoolBarsUIItemInternal {
		IBarItemCategory Category {
			get; set;
		}
	}
	#endregion

	#region interface IDesignTimeSupport
	internal interface IDesignTimeSupport {
		void DoContext( Point p );
	}
	#endregion

	#region interface IUIInfrastructureSupport, IMergedItem (internal)
	/// <summary>
	/// Controls that serve the bars themselves (grips, customize buttons, MDI buttons) rather than
	/// show a command: no drop target, no customizing.
	/// </summary>
	internal interface IUIInfrastructureSupport {
		ICoolBarsUIItem CoolBarsItem { get; }
		bool CanControlUIChain { get; }
		object DesignTimeComponent { get; }
	}

	/// <summary>
	/// Items merged into the main menu from the active MDI child, removed again when it changes.
	/// </summary>
	internal interface IMergedItem {
	}
	#endregion

	#region interface IBarInternal (in middle)
	/// <summary>
	/// Popup here takes the parent BarItemControl and returns a BarControl, while IBar.Popup takes
	/// a Point. A class implementing both gets two overloads.
	/// </summary>
	internal interface IBarInternal {
		IBarContainer BarContainer { get;}
		BarControl Popup( BarItemControl parent );
	}
	#endregion

	#region interface IBarControlCollection
	/// <summary>
	/// Only a typed, read-only indexer is added to ICollection, so the contract offers no way to
	/// add or remove elements.
	/// </summary>
	internal interface IBarControlCollection: ICollection {
		BarControl this [ int index ] { get;}
	}
	#endregion

	#region interface IBarItemContainer (in the middle since it's internal
	internal interface IBarItemContainer {
		IBar Bar { get;}
		Control Control { get; }
		IBarContainer Parent { get; }
		void LayoutItems();
	}
	#endregion

	#region Serialization Interfaces
	/// <summary>
	/// Unlike IBarManager.RestoreFromSnapshot, this overload also receives a SnapshotRestoreStep,
	/// so one snapshot can be applied across several calls, one per step.
	/// </summary>
	public interface ICoolBarsSerializable {
		object MakeSnapshot();
		void RestoreFromSnapshot( object snapshot, SnapshotRestoreStep step );
	}
	#endregion

}
