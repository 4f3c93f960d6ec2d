/*
 * Keeps the bar bookkeeping for a container control. It watches the host's ControlAdded and
 * ControlRemoved events, keeps a list of the BarControl children, and listens to each child's bar
 * for Label changes. Adding or removing a bar, or a label change, raises CaptionChanged, and
 * Caption shows the first bar's label. When the last bar control is removed, the host control is
 * disposed.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.ComponentModel;
using System.Reflection;

using BradaFen.Collections;

namespace BradaFen.Windows.Forms {
    internal class BarContainerControlCore {

        private Control controlImpl;

        //--------------------------------------------------------------------------
        public BarContainerControlCore(Control controlImpl) {
            // The handler is created once and kept, so the same delegate is attached to each bar
            // and later detached from it.
            propertyChangedEventHandler = new PropertyChangedEventHandler(OnBarPropertyChanged);
            this.controlImpl = controlImpl;
            this.controlImpl.ControlAdded += new ControlEventHandler(OnControlAdded);
            this.controlImpl.ControlRemoved += new ControlEventHandler(OnControlRemoved);
        }

        //--------------------------------------------------------------------------
        private IBarContainer IBarContainer {
            get { return (IBarContainer)controlImpl; }
        }
        
        //--------------------------------------------------------------------------
        private IBarManager barManager = null;
        public IBarManager BarManager {
            get { return barManager; }
            set {
                // The manager can be set only once: assigning the same value is ignored, and any
                // other value after the first, null included, throws.
                if(barManager == value) 
                    return;
                if(barManager != null)
                    throw new Exception("BarContainerControl.BarManager property reassignment is not supported yet.");
                barManager = value;
            }
        }

        #region Bars ...............................................................................

        #region BarControl Collection class implementation..............................
        internal class BarControlCollection : TypifiedCollection, IBarControlCollection {
            
            public  override Type ItemType {get{return typeof(BarControl);}}
    
            public new BarControl this[int index] { get { return (BarControl)List[index]; } }

            public void Add(BarControl bar) {
                List.Add(bar);
            }

            public void Remove(BarControl bar) {
                List.Remove(bar);
            }
            
            public bool IsEmpty { get { return Count == 0; } }

        }
        #endregion

        //--------------------------------------------------------------------------
        private BarControlCollection barControls = new BarControlCollection();
        public BarControlCollection Bars {
            get { return barControls; }
        }

		//--------------------------------------------------------------------------
        public void ReleaseEvents() {
            // Detaches the label listener from every tracked bar, so their changes no longer reach
            // this object; the list itself is kept.
            foreach(BarControl barControl in Bars) {
                barControl.Bar.PropertyChanged -= propertyChangedEventHandler;
            }
        }

        //--------------------------------------------------------------------------
        protected virtual void OnControlAdded(object sender, ControlEventArgs e) {
            // Only BarControl children are tracked; other controls added to the host are ignored.
            if(e.Control is BarControl == false)
                return;
            BarControl bar = (BarControl)e.Control;
            barControls.Add(bar);
            bar.Bar.PropertyChanged += propertyChangedEventHandler;
            // The new bar may now be the first one, so listeners re-read Caption.
            if(captionChangedEvent != null) captionChangedEvent(this, EventArgs.Empty);
        }
        
        //--------------------------------------------------------------------------
        protected virtual void OnControlRemoved(object sender, ControlEventArgs e) {
            if(e.Control is BarControl == false)
                return;
            BarControl bar = (BarControl)e.Control;
            bar.Bar.PropertyChanged -= propertyChangedEventHandler;
            barControls.Remove(bar);
            // An emptied container disposes its host control and skips the caption event.
            if(barControls.IsEmpty) {
                controlImpl.Dispose();
                return;
            }
            if(captionChangedEvent != null) captionChangedEvent(this, EventArgs.Empty);
        }

        #endregion

        #region Caption ............................................................................
        public string Caption {
            get {
                // Falls back to the literal Empty when no bar control is present.
                if(!Bars.IsEmpty)
                    return Bars[0].Bar.Label;
                return "Empty";
            }
        }
        
        //--------------------------------------------------------------------------
        private PropertyChangedEventHandler propertyChangedEventHandler;
        private EventHandler captionChangedEvent;
        public event EventHandler CaptionChanged {
            add { captionChangedEvent += value; }
            remove { captionChangedEvent -= value; }
        }
        
        //--------------------------------------------------------------------------
        private void OnBarPropertyChanged(object sender, PropertyInfo propertyInfo) {
            // Only Label changes affect Caption; changes to other bar properties are ignored.
            if(propertyInfo.Name == "Label" && captionChangedEvent != null)
                captionChangedEvent(this, EventArgs.Empty);
        }

        #endregion
        
    }
}
