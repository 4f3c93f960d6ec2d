/*
 * Provides the shared base for bar components owned by a manager. CoolBarsComponent wraps a
 * CoolBarsItem that holds name, Guid and manager, and it raises PropertyChanged with the changed
 * PropertyInfo. CoolBarsUIComponent adds label, tooltip, images, shortcut, skin, behavior,
 * category, enabled state and click handling. Both save themselves through nested Snapshot classes
 * built on CoolBarsItemSnapshot, which keeps the item's type and Guid so that Restore can recreate
 * the item with a parameterless constructor and then feed the snapshot back in the Init, Values
 * and References steps. Links to other objects are saved as Guids and resolved only in the
 * References step. Most setters return early when the value is unchanged and raise PropertyChanged
 * otherwise.
 */
using System;
using System.Collections;
using System.Collections.Specialized;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Reflection;
using System.Runtime.InteropServices;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.ComponentModel.Design.Serialization;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using Microsoft.Win32;

namespace BradaFen.Windows.Forms
{
	#region CoolBarsComponent

	[ToolboxItem(false)]
	[DesignTimeVisible(false)]
	public abstract class CoolBarsComponent : System.ComponentModel.Component, ICoolBarsItem, ICoolBarsItemInternal, ICoolBarsSerializable, IDesignTimeSupport
	{
		private IBar designTimeContext = null;

		/// <summary>
		/// Holds the name, Guid and manager that the Name, Guid and BarManager properties forward
		/// to. It is created in the constructor, so it is still null while PreCoreInit runs.
		/// </summary>
		private CoolBarsItem coolBarsItem;

		private bool uivisible = true;
		
		public CoolBarsComponent(string name, IBarManager owner, PropertyInfo ownerCollection)
		{
			// PreCoreInit runs before coolBarsItem exists, so an override must not read Name, Guid
			// or BarManager, because each of them would dereference the still-null item.
			PreCoreInit();

			coolBarsItem = new CoolBarsItem(this, name, owner, ownerCollection);
			BarManager = CoolBarsCore.DefaultManager;
			// Design-time support is set up once, and only if the default manager is in design
			// mode when the component is constructed.
			if(BarManager.InDesignMode) InitDesignTimeSupport();
		}

		protected abstract object MakeCoolBarsItemSnapshot();

		void IDesignTimeSupport.DoContext(Point p)
		{
			DoDesignTimeContext(p);
		}

		protected virtual void DoDesignTimeContext(Point p)
		{
			// CreateDesignTimeContext returns null in this class, so nothing pops up at p unless a
			// subclass supplies a bar.
			IBar context = CreateDesignTimeContext();
			if(context == null) return;
			context.Popup(p);
		}

		protected virtual IBar CreateDesignTimeContext()
		{
			return null;
		}

		protected override void Dispose(bool disposing)
		{
			if(disposing)
			{
				if(designTimeContext != null)
				{
					((IDisposable)designTimeContext).Dispose();
					designTimeContext = null;
				}
				// BarManager is cleared only on explicit disposal, after the design-time context
				// bar has been released.
				BarManager = null;
			}

			base.Dispose (disposing);
		}

		// Serializer
		protected virtual void RestoreFromCoolBarsItemSnapshot(object _snapshot, SnapshotRestoreStep step)
		{
			// This runs at every restore step, so Guid, visibility and name are applied again each
			// time. Subclasses call it first and then handle their own step.
			if(_snapshot == null) return;
			CoolBarsItemSnapshot snapshot = (CoolBarsItemSnapshot)_snapshot;
			CoolBarsItem.Guid = snapshot.Guid;
			UIVisible = snapshot.uIVisible;
			Name = snapshot.itemName;
		}

		#region ICoolBarsSerializable impl.
		object ICoolBarsSerializable.MakeSnapshot()
		{
			return MakeCoolBarsItemSnapshot();
		}

		void ICoolBarsSerializable.RestoreFromSnapshot(object snapshot, SnapshotRestoreStep step)
		{
			RestoreFromCoolBarsItemSnapshot(snapshot, step);
		}
		#endregion

		protected virtual void PreCoreInit()
		{
		}

		protected virtual void InitDesignTimeSupport()
		{
		}

		#region ICoolBarsItem impl.
		public virtual bool UIVisible
		{
			get
			{
				return uivisible;
			}
			set
			{
				if(uivisible == value) return;
				uivisible = value;
				// The PropertyInfo is taken from the ICoolBarsItem interface, so listeners compare
				// against the interface's properties rather than this class's.
				RaisePropertyChanged(typeof(ICoolBarsItem).GetProperty("UIVisible"));
			}
		}

		public virtual string Name
		{
			get { return coolBarsItem.Name; }
			set 
			{
				if(coolBarsItem.Name == value) return;
				coolBarsItem.Name = value;
				// A change of Name is reported with the Name property of INamedItem.
				RaisePropertyChanged(typeof(INamedItem).GetProperty("Name"));
			}
		}

		public virtual IBarManager BarManager
		{
			get { return coolBarsItem.BarManager; }
			set 
			{
				coolBarsItem.BarManager = value;
			}
		}

		IBarManager ICoolBarsItemInternal.BarManager
		{
			get { return coolBarsItem.BarManager;}
			set { coolBarsItem.SetBarManager(value); }
		}

		public Guid Guid
		{
			get { return coolBarsItem.Guid; }
		}

		internal CoolBarsItem CoolBarsItem
		{
			get { return coolBarsItem; }
		}
		#endregion

		#region PropertyChanged
		/// <summary>
		/// Listeners receive the changed property as a PropertyInfo instead of EventArgs.
		/// RaisePropertyChanged is the public entry point, and OnPropertyChanged is the method to
		/// override.
		/// </summary>
		public event PropertyChangedEventHandler PropertyChanged;
		protected virtual void OnPropertyChanged(PropertyInfo propertyInfo)
		{
			if(PropertyChanged != null) PropertyChanged(this, propertyInfo);
		}

		public virtual void RaisePropertyChanged(PropertyInfo propertyInfo)
		{
			OnPropertyChanged(propertyInfo);
		}
		#endregion
	}
	#endregion

	#region CoolBarsUIComponent
	/// <summary>
	/// Adds the parts of an item that the user sees. Design mode and customize mode are read from
	/// the default manager, and both of them stop Click from being raised.
	/// </summary>
	public abstract class CoolBarsUIComponent : CoolBarsComponent, ICoolBarsUIItem, ICoolBarsUIItemInternal
	{
		#region Design Mode
		public virtual bool InDesignMode
		{
			get
			{
				return CoolBarsCore.DefaultManager.InDesignMode;
			}
		}

		public virtual bool InCustomizeMode
		{
			get
			{
				return CoolBarsCore.DefaultManager.InCustomizeMode;
			}
		}
		#endregion

		#region Private fields
		private ISkin skin = null; // The skin to be used when were are in ownerDraw host or we want different than the barManager skin.
		private IBehavior behavior = null;
		private string itemLabel = null;
		private string description = null;
		private string tooltipText = null;
		private IBarItemCategory barItemCategory = null;
		private Image normalImage = null;
		private Image largeImage = null;
		private int imageIndex = -1;
		private bool alwaysShowText = false;
		private bool alwaysShowImage = false;
		private Shortcut shortcut = Shortcut.None;
		private string shortcutText = null;
		private bool disabled = false;
		/// <summary>
		/// Holds the effective Disabled value last reported to listeners. The Disabled setter and
		/// UpdateState compare against it so that each change is announced once.
		/// </summary>
		bool lastFiredDisabled = false;
		private bool customizable = true;
		private int hotkey = 0;
		#endregion

		#region Serialization methods
		protected override object MakeCoolBarsItemSnapshot()
		{
			return new Snapshot(this);
		}

		protected override void RestoreFromCoolBarsItemSnapshot(object _snapshot, SnapshotRestoreStep step)
		{
			base.RestoreFromCoolBarsItemSnapshot (_snapshot, step);
			if(_snapshot == null) return;
			Snapshot snapshot = (Snapshot)_snapshot;
			
			// Restore step values
			if(step == SnapshotRestoreStep.Values)
			{
				// Only the Values step carries these fields. ShortcutText comes from the optional
				// extensions dictionary and is left untouched when the snapshot has no entry for
				// it.
				Label = snapshot.itemLabel;
				Description = snapshot.description;
				TooltipText = snapshot.tooltipText;
				if(snapshot.extensions != null && snapshot.extensions.Contains("ShortcutText"))
					ShortcutText = (string)snapshot.extensions["ShortcutText"];
			}
		}

		[Serializable]
		internal class Snapshot : CoolBarsItemSnapshot
		{
			public string itemLabel;
			public string description;
			public string tooltipText;
			
			public Snapshot(ICoolBarsUIItem item) : base(item)
			{
				itemLabel = item.Label;
				description = item.Description;
				// A tooltip equal to the label is stored as null, because the TooltipText getter
				// falls back to Label. With label "Open" and tooltip "Open", null is saved, and
				// after restoring TooltipText still returns "Open".
				tooltipText = item.TooltipText != itemLabel ? item.TooltipText : null;

				if(item.ShortcutText != null)
				{
					// The extensions dictionary is created only when there is a value to put in
					// it. Snapshots without a shortcut text keep it null, and the restore code
					// checks for that.
					if(extensions == null)
						extensions = new ListDictionary();
					extensions.Add("ShortcutText", item.ShortcutText);
				}


			}
		}
		#endregion

		public CoolBarsUIComponent(string name, IBarManager owner, PropertyInfo ownerCollection) : base(name, owner, ownerCollection)
		{
			// The handler is built once and stored so that the same delegate can be removed later.
			// BarManager here is the manager that the base constructor assigned, and it is
			// remembered in skinEventsManager.
			onBarManagerSkinChangedHandler = new EventHandler(OnBarManagerSkinChanged);
			AttachBarManagerEvents(skinEventsManager = BarManager);
		}

		protected override void Dispose(bool disposing)
		{
			if(disposing)
			{
				Category = null;
				// Detached from the manager the constructor attached to, even if BarManager was
				// reassigned since.
				DetachBarManagerEvents(skinEventsManager);
			}
			base.Dispose(disposing);
		}

		#region Events
		#region Skin and Behavior

		[Browsable(false)]
		public virtual BradaFen.Windows.Forms.ISkin Skin
		{
			get
			{
				// A skin set on the item overrides the manager's skin. Without one, the manager's
				// current skin is returned, or null when there is no manager.
				if(skin == null)
				{
					if(BarManager == null) return null;
					return BarManager.Skin;
				}
				return skin;
			}
			set
			{
				if(skin == value) return;
				skin = value;
				OnSkinChanged();
			}
		}

		[Browsable(false)]
		[DefaultValue(null)]
		public virtual IBehavior Behavior
		{
			get
			{
				return behavior;
			}
			set
			{
				if(behavior == value) return;
				behavior = value;
				OnBehaviorChanged();
			}
		}
		#endregion

		#region BarManager skin

		protected virtual void DetachBarManagerEvents(IBarManager barManager)
		{
			if(barManager == null) return;
			barManager.SkinChanged -= onBarManagerSkinChangedHandler;
		}

		protected virtual void AttachBarManagerEvents(IBarManager barManager)
		{
			if(barManager == null) return;
			barManager.SkinChanged += onBarManagerSkinChangedHandler;
		}
 

		public event EventHandler SkinChanged;
		protected virtual void OnSkinChanged()
		{
			if(SkinChanged != null) SkinChanged(this, EventArgs.Empty);
		}

		public event EventHandler BehaviorChanged;
		protected virtual void OnBehaviorChanged()
		{
			if(BehaviorChanged != null) BehaviorChanged(this, EventArgs.Empty);
		}

		private EventHandler onBarManagerSkinChangedHandler;
		private IBarManager skinEventsManager;
		protected virtual void OnBarManagerSkinChanged(object sender, EventArgs e)
		{
			// Only items without their own skin follow the manager's skin, so only those items
			// report a change.
			if(skin == null) OnSkinChanged();
		}
		#endregion

		#region Category
		[DefaultValue(null)]
		public IBarItemCategory Category
		{
			get
			{
				return barItemCategory;
			}
			set
			{
				if(value == barItemCategory) return;
				// The setter only moves the item between the categories' BarItems lists, removing
				// it from the old list before adding it to the new one. barItemCategory is written
				// through the ICoolBarsUIItemInternal.Category setter.
				if(barItemCategory != null)	((IList)barItemCategory.BarItems).Remove(this);
				if(value != null) ((IList)value.BarItems).Add(this);
			}
		}
	
		IBarItemCategory ICoolBarsUIItemInternal.Category
		{
			get { return barItemCategory; }
			set { barItemCategory = value; }
		}

		#endregion

		#endregion

		#region Image and ImageIndex
		/**
		 * Returns the image drawed by the ownerDraw renderer.
		 * The image with the local value will be favoured to the 
		 * one from the image index.
		 * */

		private Image GetImage(Image one, Image two)
		{
			// Returns the first of the two images that is not null.
			if(one != null) return one;
			return two;
		}

		private Image GetImage(Image image, string list)
		{
			// An image assigned directly wins. Otherwise the image is read at ImageIndex from the
			// manager's image-list property named by list, found by reflection.
			if(image != null) return image;
			
			// ImageIndex must be specified.
			if(ImageIndex == -1) return null;
			// BarManager must exist.
			if(BarManager == null) return null;
			// Try the named image list
			PropertyInfo pi = BarManager.GetType().GetProperty(list);
			// list must name an ImageList property on the manager's runtime type. An index past
			// the end gives null: with ImageIndex 3 and a list of 3 images, Count <= 3 holds and
			// null is returned.
			ImageList imageList = (ImageList)pi.GetValue(BarManager, new object[0]);
			
			if(imageList == null) return null;
			if(imageList.Images.Count <= ImageIndex) return null;

			return imageList.Images[ImageIndex];
		}
	
		[Browsable(false)]
		public bool ShowLargeImage
		{
			get
			{
				return BarManager != null && BarManager.ShowLargeImages;
			}
		}

		[Browsable(false)]
		public Size ActualImageSize
		{
			get
			{
				// The size of the manager's Images list takes precedence over the skin's default
				// item image size. With neither available, the result is Size.Empty.
				if(BarManager != null && BarManager.Images != null)
					return BarManager.Images.ImageSize;

				if(Skin == null) return Size.Empty;
				return Skin.DefaultItemImageSize;
			}
		}
	

		private ImageList GetImageList(string one, string two)
		{
			// ImageIndex must be specified.
			if(BarManager == null || ImageIndex == -1) return null;

			// try one
			PropertyInfo pi = BarManager.GetType().GetProperty(one);
			// Property one is tried first and property two second. Each list is accepted only if
			// it holds an image at ImageIndex.
			ImageList imageList = (ImageList)pi.GetValue(BarManager, new object[0]);
			
			if(imageList != null && imageList.Images.Count > ImageIndex)
				return imageList;

			pi = BarManager.GetType().GetProperty(two);
			imageList = (ImageList)pi.GetValue(BarManager, new object[0]);

			if(imageList != null && imageList.Images.Count > ImageIndex)
				return imageList;

			return null;
		}

		public void DrawImage(Graphics g, Rectangle bounds)
		{
			Image image = Image;
			if(image != null)
				g.DrawImage(image, bounds);
		}

		public void DrawImageShadow(Graphics g, Rectangle bounds, Color background)
		{
			Image image = Image;
			if(image != null)
				DrawImageShadow(image, g, bounds, background);
		}

		public void DrawImageShadow(Image image, Graphics g, Rectangle bounds, Color background)
		{
			// The temporary bitmap and its Graphics are created and disposed here. The source
			// image is left to its owner.
			Bitmap bitmap = new Bitmap(bounds.Width, bounds.Height);
			Graphics igraph = Graphics.FromImage(bitmap);
			igraph.DrawImage(image, 0, 0, bounds.Width, bounds.Height);
			igraph.Dispose();
			// The image is first scaled into a bitmap of the bounds' size, then drawn disabled at
			// the bounds' position.
			ControlPaint.DrawImageDisabled(g, bitmap, bounds.Left, bounds.Top, background);
			bitmap.Dispose();
		}


		[Browsable(false)]
		public Image Image
		{
			get
			{
				// ShowLargeImage decides which chain is tried first, and each chain already falls
				// back to the other image size.
				if(!ShowLargeImage)
					return GetImage(NormalImage, LargeImage);
				else
					return GetImage(LargeImage, NormalImage);
			}
		}

		public Image NormalImage
		{
			get
			{
				// The lookup order is the local normal image, then the local large image, then
				// NormalImages[ImageIndex], then LargeImages[ImageIndex]. For an item with only
				// ImageIndex 2 set and an empty NormalImages list, the third step gives null and
				// the image comes from LargeImages.
				return GetImage(GetImage(GetImage(normalImage, largeImage), "NormalImages"),
					GetImage(null, "LargeImages"));
			}
			set
			{
				normalImage = value;
			}
		}

		public Image LargeImage
		{
			get
			{
				// Uses the same order as NormalImage, with the two sizes swapped.
				return GetImage(GetImage(GetImage(largeImage, normalImage), "LargeImages"),
					GetImage(null, "NormalImages"));
			}
			set
			{
				largeImage = value;
			}
		}

		public int ImageIndex
		{
			get
			{
				return imageIndex;
			}
			set
			{
				if(imageIndex == value) return;
				imageIndex = value;
				RaisePropertyChanged(typeof(ICoolBarsUIItem).GetProperty("ImageIndex"));
			}
		}

		public bool AlwaysShowText
		{
			get
			{
				return alwaysShowText;
			}
			set
			{
				if(alwaysShowText == value) return;
				alwaysShowText = value;
				RaisePropertyChanged(typeof(ICoolBarsUIItem).GetProperty("AlwaysShowText"));
			}
		}

		public bool AlwaysShowImage
		{
			get
			{
				return alwaysShowImage;
			}
			set
			{
				if(alwaysShowImage == value) return;
				alwaysShowImage = value;
				RaisePropertyChanged(typeof(ICoolBarsUIItem).GetProperty("AlwaysShowImage"));
			}
		}

		[DefaultValue(Shortcut.None)]
		public Shortcut Shortcut
		{
			get { return shortcut; }
			set 
			{
				if(shortcut == value) return;
				shortcut = value;
				RaisePropertyChanged(typeof(ICoolBarsUIItem).GetProperty("Shortcut"));
			}
		}

		public string ShortcutText
		{
			get { return shortcutText; }
			set 
			{
				// An empty string is stored as null, so the snapshot writes no ShortcutText
				// extension. The change is announced under the Shortcut property.
				if(value == "")	shortcutText = null;
				else shortcutText = value;
				RaisePropertyChanged(typeof(ICoolBarsUIItem).GetProperty("Shortcut"));
			}
		}
		#endregion

		#region Disabled
		protected internal bool GetDisabledValue()
		{
			return disabled;
		}

		public virtual bool Disabled
		{
			get
			{
				// In design or customize mode, or when there is no manager, an item reads as
				// enabled. Otherwise it is disabled when the flag is set or when no Click handler
				// is attached.
				if(BarManager == null || BarManager.InDesignMode || BarManager.InCustomizeMode)
					return false;
				return disabled || clickHandler == null;
			}
			set
			{
				if(disabled == value) return;
				// The effective value is compared before and after the change, so the setter fires
				// only when the result callers see actually changes. With no Click handler the
				// item already reads as disabled, so setting the flag to true raises nothing.
				bool fire = Disabled;
				disabled = value;

				if(fire != Disabled)
				{
					lastFiredDisabled = Disabled;
					OnPropertyChanged(typeof(ICoolBarsUIItem).GetProperty("Disabled"));
				}
			}
		}
		#endregion

		#region Customizable
		public virtual bool Customizable
		{
			get
			{
				// In design mode an item reads as customizable regardless of the stored flag.
				if(BarManager != null && BarManager.InDesignMode) return true;
				return customizable;
			}
			set
			{
				if(customizable == value) return;
				customizable = value;
				OnPropertyChanged(typeof(ICoolBarsUIItem).GetProperty("Customizable"));
			}
		}
		#endregion

		/// <summary>
		/// Disabled also depends on the Click handlers and on the manager's modes, and these can
		/// change without going through the setter. Calling this re-evaluates the value and fires
		/// once if the effective value moved, for example after the first Click handler is added.
		/// </summary>
		internal void UpdateState()
		{
			// state changed
			if(lastFiredDisabled != Disabled)
			{
				lastFiredDisabled = Disabled;
				OnPropertyChanged(typeof(ICoolBarsUIItem).GetProperty("Disabled"));
			}
		}

		public int Hotkey
		{
			get
			{
				return hotkey;
			}
		}

		protected override void OnPropertyChanged(PropertyInfo propertyInfo)
		{
			base.OnPropertyChanged (propertyInfo);
			// Every Label change raised through this path recomputes the hotkey, including a
			// change made while restoring a snapshot.
			if(propertyInfo.Name == "Label") UpdateHotkey();
		}

		protected void UpdateHotkey()
		{
			hotkey = 0;
			if(Label == null) return;
			// Only the first '&' counts, and the loop body runs at most once. For "&File", i is 0
			// and 'f' is passed to VkKeyScan. For "Save&", i is 4, which is not below Length - 1,
			// so the hotkey stays 0.
			int i = Label.IndexOf('&', 0);
			while(i >= 0 && i < Label.Length - 1)
			{
				hotkey = WINAPI.VkKeyScan(char.ToLower(Label[i+1]));
				break;
			}
		}

		#region Label and Description
		public string Label
		{
			get { return itemLabel; }
			set 
			{
				if(itemLabel == value) return;
				itemLabel = value; 
				RaisePropertyChanged(typeof(ICoolBarsUIItem).GetProperty("Label"));
			}
		}

		public string Description
		{
			get { return description; }
			set 
			{
				if(description == value) return;
				description = value; 
				RaisePropertyChanged(typeof(ICoolBarsUIItem).GetProperty("Description"));
			}
		}
		#endregion

		#region Tooltip
		protected string GetTooltipText()
		{
			return tooltipText;
		}

		public virtual string TooltipText
		{
			get 
			{ 
				// A tooltip that was set explicitly wins; otherwise the label is shown.
				if(tooltipText != null) return tooltipText;
				return Label;
			}
			set 
			{
				if(tooltipText == value) return;
				tooltipText = value; 
				RaisePropertyChanged(typeof(ICoolBarsUIItem).GetProperty("TooltipText"));
			}
		}
		#endregion

		#region Events
		private EventHandler clickHandler;

		public void FireClick()
		{
			OnClick();
		}

		protected virtual void OnClick()
		{
			// No handler runs while the manager is designing or customizing.
			if(InDesignMode || InCustomizeMode) return;
			if(clickHandler != null) clickHandler(this, EventArgs.Empty);
		}

		public event EventHandler Click
		{
			// Click handlers are kept in clickHandler so that Disabled can test whether anything
			// is listening.
			add { clickHandler += value; }
			remove { clickHandler -= value; }
		}
		#endregion
	}
	#endregion

	#region CoolBarsItemSnapshot
	[Serializable]
	internal class CoolBarsItemSnapshot
	{
		public bool uIVisible;
		public string itemName;

		private Guid guid;
		private Type itemType;

		/// <summary>
		/// Holds optional named values that a snapshot carries beyond its fields. It stays null
		/// until a value is added.
		/// </summary>
		public ListDictionary extensions = null;

		public static Guid MakeCoolBarsItemReference(object obj)
		{
			// Returns Guid.Empty for null or for an object that is not an ICoolBarsItem, so a
			// missing reference is saved and restored as an empty Guid.
			ICoolBarsItem item = obj as ICoolBarsItem;
			if(item == null) return Guid.Empty;
			return item.Guid;
		}

		public static void MakeCollectionSnapshot(CoolBarsItemSnapshots collection, ICollection source)
		{
			ICoolBarsSerializable serializable;
			CoolBarsItemSnapshot snapshot;
			foreach(object item in source)
			{
				serializable = item as ICoolBarsSerializable;
				if( serializable != null)
				{
					// Items that are not ICoolBarsSerializable, or whose MakeSnapshot returns
					// null, are skipped.
					snapshot = (CoolBarsItemSnapshot)serializable.MakeSnapshot();
					if(snapshot != null) collection.Add(snapshot);
				}
			}
		}

		public static void MakeCollectionReferencesSnapshot(CoolBarsItemReferences collection, ICollection source)
		{
			if(source == null) return;
			
			ICoolBarsItem item;
			foreach(object obj in source)
			{
				item = obj as ICoolBarsItem;
				// Items with an empty Guid, and items that cannot make snapshots, are left out of
				// the list.
				if(item != null && item.Guid != Guid.Empty && item is ICoolBarsSerializable)
					collection.Add(item.Guid);
			}
		}

		[Serializable]
		internal class CoolBarsItemSnapshots : BradaFen.Collections.TypifiedCollection
		{
			public CoolBarsItemSnapshot this[int index]
			{
				get{ return (CoolBarsItemSnapshot)List[index];}
			}

			public void Add(CoolBarsItemSnapshot snapshot)
			{
				List.Add(snapshot);
			}

			public override Type ItemType
			{
				get
				{
					return typeof(CoolBarsItemSnapshot);
				}
			}

			public CoolBarsItemSnapshot Find(Guid guid)
			{
				foreach(CoolBarsItemSnapshot snapshot in List)
				{
					// Searches the list in order. The first snapshot with a matching Guid wins,
					// and null means none matched.
					if(snapshot.Guid == guid)
						return snapshot;
				}
				return null;
			}
		}

		[Serializable]
		internal class CoolBarsItemReferences : BradaFen.Collections.TypifiedCollection
		{
			public Guid this[int index]
			{
				get{ return (Guid)List[index];}
			}

			public void Add(Guid itemref)
			{
				List.Add(itemref);
			}

			public override Type ItemType
			{
				get
				{
					// Guid is a value type, so TypifiedCollection's exact-type check is the one
					// that applies.
					return typeof(Guid);
				}
			}
		}

		public CoolBarsItemSnapshot(ICoolBarsItem item)
		{
			// The runtime type is kept so that Restore can build the same class again.
			itemType = item.GetType();
			guid = item.Guid;
			uIVisible = item.UIVisible;
			itemName = item.Name;
		}

		public Guid Guid
		{
			get { return guid; }
		}

		public Type ItemType
		{
			get { return itemType; }
		}

		public virtual ICoolBarsItem Restore()
		{
			// Try to find the type in the calling assembly.
			Type type = Type.GetType(itemType.ToString());
			
			// Falls back to the stored Type when the type name does not resolve.
			if(type == null) type = itemType;

			ConstructorInfo ci = type.GetConstructor(new Type[0]);
			
			// we don't have an empty constructor.
			if(ci == null) return null;
			
			ICoolBarsSerializable item = (ICoolBarsSerializable)ci.Invoke(new object[0]);
			// Restore performs only the Init step and then announces the item to the default
			// manager. The Values and References steps are left to the caller.
			item.RestoreFromSnapshot(this, SnapshotRestoreStep.Init);
			CoolBarsCore.DefaultManager.FireItemRestored((ICoolBarsItem)item);
			
			return (ICoolBarsItem)item;
		}

	}
	#endregion
}
