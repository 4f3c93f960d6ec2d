/*
 * Exposes one shared CoolBars manager as a designer-friendly component that also acts as a control
 * extender. Every property, method and extender call is forwarded to CoolBarsCore.DefaultManager,
 * so any number of these components read and write one common state. Construction subscribes
 * private sink delegates to six core events, and each sink re-raises its event to this component's
 * own subscribers. Dispose removes those same sinks. The only state kept locally is the subscriber
 * lists and a design-time copy of the default snapshot, which keeps designer edits away from the
 * shared core.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing.Design;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using System.Reflection;

namespace BradaFen.Windows.Forms
{
    /// <summary>
    /// Implements the manager, item and naming interfaces plus IExtenderProvider by delegation to
    /// the shared core, holding no bar data of its own.
    /// </summary>
    public class CoolBarsCodeBindBase : Component, IBarManager, ICoolBarsItem, INamedItem, IExtenderProvider
    {
        #region Extender impl.
        /// <summary>
        /// Accepting every Control lets the extended cool-context property be offered on any
        /// control, while non-control components are refused.
        /// </summary>
        bool IExtenderProvider.CanExtend(object target)
        {
            return target is Control;
        }

        /// <summary>
        /// DefaultValue(null) marks a missing context as the default, so only controls with a
        /// non-null context count as changed. The lookup happens in the shared core, so two of
        /// these components return the same context for the same control.
        /// </summary>
        [DefaultValue(null)]
        public CoolContext GetCoolContext(Control control)
        {
            return Core.GetCoolContext(control);
        }

        public void RemoveCoolContext(Control control)
        {
            Core.RemoveCoolContext(control);
        }

        public void SetCoolContext(Control control, CoolContext context)
        {
            Core.SetCoolContext(control, context);
        }

        /// <summary>
        /// Hands the bar to the core's matching overload. Like the other extender members, it
        /// affects the shared core and not a per-component table.
        /// </summary>
        public void SetCoolContext(Control control, IBar bar)
        {
            Core.SetCoolContext(control, bar);
        }
        #endregion
        #region IBarManager impl.
        /// <summary>
        /// Forwarded to the shared core, so a restore started through one instance changes the
        /// state seen through every other instance.
        /// </summary>
        public void Restore()
        {
            Core.Restore();
        }
        #endregion
        #region IBarManager impl.
        public void FireItemRestored(ICoolBarsItem item)
        {
            Core.FireItemRestored(item);
        }
        #endregion
        #region IBarManager impl.
        /// <summary>
        /// Taken from the core, not from Component.DesignMode, so it can differ from whether this
        /// particular component is sited. DefaultSnapshot branches on this value.
        /// </summary>
        [Browsable(false)]
        public bool InDesignMode
        {
            get
            {
                return Core.InDesignMode;   
            }
        }
        #endregion
        #region IBarManager impl.
        [Browsable(false)]
        public bool InCustomizeMode
        {
            get
            {
                return Core.InCustomizeMode;
            }
        }
        #endregion
        #region IBarManager impl.
        /// <summary>
        /// Tells the designer's change service that this component changed, passing null member and
        /// values, so the designer records the component as modified without naming a property. It
        /// checks this component's own DesignMode, which requires a site, because GetService can
        /// only find the service through a site.
        /// </summary>
        internal void RaiseComponentChanged()
        {
            if (DesignMode)
            {
                IComponentChangeService changeService = (IComponentChangeService) GetService(typeof(IComponentChangeService));
                changeService.OnComponentChanged(this, null, null, null);
            }
        }
        #endregion
        #region IBarManager impl.
        [Browsable(false)]
        public Guid Guid
        {
            get
            {
                return Core.Guid;
            }
        }
        #endregion

        ///////////
        // IMPLEMENTATION DETAILS
        #region Internals
        private CoolBarsCore Core
        {
            get
            {
                // Each access fetches the static DefaultManager, so all instances act on one
                // manager: a value set through one instance is read back through every other.
                return CoolBarsCore.DefaultManager;   
            }
        }
        #endregion
        #region Event Source Handlers
        /// <summary>
        /// Subscriber lists for this component's public events. The Synchronized add and remove
        /// accessors below are the only code that changes them.
        /// </summary>
        private CoolBarsItemSyncHandler ItemCreatedHandler;
        private CoolBarsItemSyncHandler ItemRestoredHandler;
        private PropertyChangedEventHandler PropertyChangedHandler;
        private EventHandler SkinChangedHandler;
        private EventHandler DefaultSnapshotRestoredHandler;
        private EventHandler UIModeChangedHandler;
        #endregion
        #region Event Sinks
        /// <summary>
        /// Delegates this component registers on the shared core. They are stored so that Dispose
        /// removes exactly the instances CommonConstructor added. While they stay registered, the
        /// core's event lists keep this component reachable.
        /// </summary>
        private PropertyChangedEventHandler CorePropertyChanged;
        private EventHandler CoreSkinChanged;
        private EventHandler CoreDefaultSnapshotRestored;
        private EventHandler CoreUIModeChanged;
        private CoolBarsItemSyncHandler CoreItemCreated;
        private CoolBarsItemSyncHandler CoreItemRestored;
        #endregion
        /// <summary>
        /// Holds the default snapshot while the core reports design mode, so a value set from the
        /// designer never replaces the core's runtime default snapshot.
        /// </summary>
        private object designTimeSnapshot = null;
        public CoolBarsCodeBindBase()
        {
            CommonConstructor();
        }

        /// <summary>
        /// Called from both constructors. Each line creates a sink, stores it in its field and adds
        /// it to the core in one expression. The stored field is what Dispose later subtracts, so a
        /// sink added here without a field would stay attached to the shared core.
        /// </summary>
        private void CommonConstructor()
        {
            Core.PropertyChanged += CorePropertyChanged = new PropertyChangedEventHandler(OnCorePropertyChanged);
            Core.SkinChanged += CoreSkinChanged = new EventHandler(OnCoreSkinChanged);
            Core.DefaultSnapshotRestored += CoreDefaultSnapshotRestored = new EventHandler(OnCoreDefaultSnapshotRestored);
            Core.UIModeChanged += CoreUIModeChanged = new EventHandler(OnCoreUIModeChanged);
            Core.ItemCreated += CoreItemCreated = new CoolBarsItemSyncHandler(OnCoreItemCreated);
            Core.ItemRestored += CoreItemRestored = new CoolBarsItemSyncHandler(OnCoreItemRestored);
        }

        public CoolBarsCodeBindBase(IContainer container)
        {
            ///
            /// Required for Windows.Forms Class Composition Designer support
            ///
            container.Add(this);

            CommonConstructor();
        }

        protected override void Dispose( bool disposing )
        {
            // Only explicit disposal detaches the sinks. On the finalizer path, where disposing is
            // false, the handlers are left alone and only the base cleanup runs.
            if( disposing )
            {
                // UN-Init Code:
                Core.PropertyChanged -= CorePropertyChanged;
                Core.SkinChanged -= CoreSkinChanged;
                Core.DefaultSnapshotRestored -= CoreDefaultSnapshotRestored;
                Core.UIModeChanged -= CoreUIModeChanged;
                Core.ItemCreated -= CoreItemCreated;
                Core.ItemRestored -= CoreItemRestored;
            }
            base.Dispose( disposing );
        }
        #region IBarManager generated code

        /// <summary>
        /// MainForm and the properties after it hold no value here: each get and set goes straight
        /// to the shared core. Browsable(false) hides them from the property grid, and
        /// DesignerSerializationVisibility.Hidden also keeps the designer from writing them into
        /// generated code.
        /// </summary>
        [Browsable(false)]
        public virtual Form MainForm
        {
            get
            {
                return Core.MainForm;
            }
            set
            {
                Core.MainForm = value;
            }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
        public virtual IBar MainMenu
        {
            get
            {
                return Core.MainMenu;
            }
            set
            {
                Core.MainMenu = value;
            }
        }

        [Browsable(false)]
        public virtual object DefaultSnapshot
        {
            // Both accessors read InDesignMode at each call. For example, if X is set in design
            // mode and design mode later ends, the getter returns the core's snapshot and not X,
            // because X was only kept in designTimeSnapshot.
            get
            {
                if (!InDesignMode)
                    return Core.DefaultSnapshot;
                return designTimeSnapshot;
            }
            set
            {
                if (InDesignMode)
                {
                    designTimeSnapshot = value;
                    return;
                }

                Core.DefaultSnapshot = value;
            }
        }

        [Browsable(false)]
        public virtual Form CustomizeForm
        {
            get
            {
                return Core.CustomizeForm;
            }
        }

        [Browsable(false)]
        public virtual IBehaviorCollection Behaviors
        {
            get
            {
                return Core.Behaviors;
            }
        }

        [Browsable(false)]
        public virtual IBarBehavior DefaultPopupBarBehavior
        {
            get
            {
                return Core.DefaultPopupBarBehavior;
            }
        }

        [Browsable(false)]
        public virtual IBarBehavior DefaultToolBarBehavior
        {
            get
            {
                return Core.DefaultToolBarBehavior;
            }
        }

        [Browsable(false)]
        public virtual IBarBehavior DefaultMenuBarBehavior
        {
            get
            {
                return Core.DefaultMenuBarBehavior;
            }
        }

        [Browsable(false)]
        public virtual ImageList Images
        {
            get
            {
                return Core.Images;
            }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public virtual bool UIVisible
        {
            get
            {
                return Core.UIVisible;
            }
            set
            {
                Core.UIVisible = value;
            }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public virtual string Name
        {
            get
            {
                return Core.Name;
            }
            set
            {
                Core.Name = value;
            }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public virtual IInputHandler InputFocus
        {
            get
            {
                return Core.InputFocus;
            }
            set
            {
                Core.InputFocus = value;
            }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public virtual Control ActiveControl
        {
            get
            {
                return Core.ActiveControl;
            }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public virtual IBarManager BarManager
        {
            get
            {
                return Core.BarManager;
            }
            set
            {
                Core.BarManager = value;
            }
        }

        [Browsable(false)]
        public virtual ISkinCollection Skins
        {
            get
            {
                return Core.Skins;
            }
        }

        [Browsable(false)]
        public virtual IBarCollection Bars
        {
            get
            {
                return Core.Bars;
            }
        }

        [Browsable(false)]
        public virtual IBarItemCollection BarItems
        {
            get
            {
                return Core.BarItems;
            }
        }

        [Browsable(false)]
        public virtual IBarItemCategoryCollection BarItemCategories
        {
            get
            {
                return Core.BarItemCategories;
            }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public virtual ISkin DefaultSkin
        {
            get
            {
                return Core.DefaultSkin;
            }
            set
            {
                Core.DefaultSkin = value;
            }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public virtual ISkin Skin
        {
            get
            {
                return Core.Skin;
            }
            set
            {
                Core.Skin = value;
            }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public virtual bool ShowLargeImages
        {
            get
            {
                return Core.ShowLargeImages;
            }
            set
            {
                Core.ShowLargeImages = value;
            }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public bool ShowToolTips
        {
            get
            {
                return Core.ShowToolTips;
            }
            set
            {
                Core.ShowToolTips = value;
            }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public bool ShowShortcutInToolTips
        {
            get
            {
                return Core.ShowShortcutInToolTips;
            }
            set
            {
                Core.ShowShortcutInToolTips = value;
            }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public virtual ImageList NormalImages
        {
            get
            {
                return Core.NormalImages;
            }
            set
            {
                Core.NormalImages = value;
            }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public virtual ImageList LargeImages
        {
            get
            {
                return Core.LargeImages;
            }
            set
            {
                Core.LargeImages = value;
            }
        }

        /// <summary>
        /// Unlike its neighbours, this property is browsable and has DefaultValue(false). It
        /// appears in the property grid, and the designer emits a setter only when the value is
        /// true. The customize bar item checks its manager's flag before opening the customize
        /// form.
        /// </summary>
        [DefaultValue(false)]
        public bool DisableCustomization
        {
            get
            {
                return Core.DisableCustomization;
            }
            set
            {
                Core.DisableCustomization = value;
            }
        }
        #endregion
        #region IBarManager generated code
        /// <summary>
        /// Subscribers attach here, not to the core. The core's ItemCreated reaches them only
        /// through the sink registered in CommonConstructor. Synchronized makes each accessor lock
        /// on this instance, so concurrent add and remove calls do not lose subscribers.
        /// </summary>
        public event CoolBarsItemSyncHandler ItemCreated
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                ItemCreatedHandler += value;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                ItemCreatedHandler -= value;
            }
        }
        #endregion
        #region IBarManager generated code
        public event CoolBarsItemSyncHandler ItemRestored
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                ItemRestoredHandler += value;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                ItemRestoredHandler -= value;
            }
        }
        #endregion
        #region IBarManager generated code
        public event PropertyChangedEventHandler PropertyChanged
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                PropertyChangedHandler += value;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                PropertyChangedHandler -= value;
            }
        }
        #endregion
        #region IBarManager generated code
        public event EventHandler SkinChanged
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                SkinChangedHandler += value;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                SkinChangedHandler -= value;
            }
        }
        #endregion
        #region IBarManager generated code
        public event EventHandler DefaultSnapshotRestored
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                DefaultSnapshotRestoredHandler += value;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                DefaultSnapshotRestoredHandler -= value;
            }
        }
        #endregion
        #region IBarManager generated code
        public event EventHandler UIModeChanged
        {
            [MethodImpl(MethodImplOptions.Synchronized)]
            add
            {
                UIModeChangedHandler += value;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            remove
            {
                UIModeChangedHandler -= value;
            }
        }
        #endregion

        ////////
        // IMPLEMENTATION DETAILS
        #region IBarManager generated code
        private void OnCorePropertyChanged(object sender, PropertyInfo propertyInfo)
        {
            // Re-raises the core's property change to this component's subscribers. The sender
            // passed on is the one the core supplied, not this component. Nothing happens when no
            // one has subscribed.
            if (PropertyChangedHandler != null)
            {
                PropertyChangedHandler(sender, propertyInfo);
            }
        }
        #endregion
        #region IBarManager generated code
        /// <summary>
        /// Follows the same relay pattern as the other core events: the sender and arguments are
        /// forwarded unchanged when at least one subscriber exists.
        /// </summary>
        private void OnCoreSkinChanged(object sender, EventArgs e)
        {
            if (SkinChangedHandler != null)
            {
                SkinChangedHandler(sender, e);
            }
        }
        #endregion
        #region IBarManager generated code
        private void OnCoreDefaultSnapshotRestored(object sender, EventArgs e)
        {
            if (DefaultSnapshotRestoredHandler != null)
            {
                DefaultSnapshotRestoredHandler(sender, e);
            }
        }
        #endregion
        #region IBarManager generated code
        private void OnCoreUIModeChanged(object sender, EventArgs e)
        {
            if (UIModeChangedHandler != null)
            {
                UIModeChangedHandler(sender, e);
            }
        }
        #endregion
        #region IBarManager generated code
        private void OnCoreItemCreated(object sender, ICoolBarsItem item)
        {
            if (ItemCreatedHandler != null)
            {
                ItemCreatedHandler(sender, item);
            }
        }
        #endregion
        #region IBarManager generated code
        private void OnCoreItemRestored(object sender, ICoolBarsItem item)
        {
            if (ItemRestoredHandler != null)
            {
                ItemRestoredHandler(sender, item);
            }
        }
        #endregion

        #region IBarManager generated code
        /// <summary>
        /// Captures the state of the shared core, not just this component. RestoreFromSnapshot
        /// hands such an object back to the core. Unlike DefaultSnapshot, neither call branches on
        /// design mode.
        /// </summary>
        public virtual object MakeSnapshot()
        {
            return Core.MakeSnapshot();
        }
        #endregion

        #region IBarManager generated code
        public virtual void RestoreFromSnapshot(object snapshot)
        {
            Core.RestoreFromSnapshot(snapshot);
        }
        #endregion
    }
}
