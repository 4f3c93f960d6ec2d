using System.Collections;

namespace BradaFen.Collections {
	public delegate void CollectionAlteredEventHandler(object collection, CollectionAlteredAction action, object item);

	public enum CollectionAlteredAction
	{
		/// <summary>
		/// Cleaned is raised for a clear. Changed is raised when an item is changed in place.
		/// </summary>
		ItemAdded, ItemRemoved, Cleaned, Changed
	}

	public interface IActiveCollection
	{
		event CollectionAlteredEventHandler Altered;
	}

    /// <summary>
    /// <b>ActiveCollection</b> provides thrigger abilities for <see linkRef="TypifiedCollection"/>.
    /// </summary>
    /// <remarks>
    /// The only way (from PUBLIC plane) to derive your collection from ActiveCollection is to use <see cref="System.Collections.CollectionBase"/> provided the <see cref="BradaFen.Collections.TypifiedCollection"/>.
    /// </remarks>
    internal abstract class ActiveCollection : TypifiedCollection, IActiveCollection {

	    //--------------------------------------------------------------------------
		public ActiveCollection() : base() {
			// The collection subscribes its own OnAltered, so alteredEvent is never null when
			// insert or remove completes.
			Altered += new CollectionAlteredEventHandler(OnAltered);
		}
		
        //--------------------------------------------------------------------------
        private CollectionAlteredEventHandler alteredEvent;

        /// <summary>
        /// Occurs when items is added or removed.
        /// </summary>
        public event CollectionAlteredEventHandler Altered {
            add { alteredEvent += value; }
            remove { alteredEvent -= value; }
        }

        /// <summary>
        /// Raises event when non-null value is being added to the synchronized collection.
        /// </summary>
        /// <param name="index"><see cref="System.Collections.CollectionBase.InnerList"/> index into which value would be inserted.</param>
        /// <param name="value">New item.</param>
		protected override void OnInsertComplete(int index, object value) {
            base.OnInsertComplete(index, value);
            alteredEvent(this, CollectionAlteredAction.ItemAdded, value);
        }

        /// <summary>
        /// Raises event when non-null value has been removed from the synchronized collection.
        /// </summary>
        /// <param name="index"><see cref="System.Collections.CollectionBase.InnerList"/> index from which value would be removed.</param>
        /// <param name="value">Value to be removed.</param>
        protected override void OnRemoveComplete(int index, object value) {
            base.OnRemoveComplete(index, value);
            alteredEvent(this, CollectionAlteredAction.ItemRemoved, value);
        }

        /// <summary>
        /// Handles Altered event.
        /// </summary>
        /// <param name="collection">The collection instance where the item was altered.</param>
        /// <param name="action">The action that performed the collection alteration.</param>
        /// <param name="item">Item that was added or removed.</param>
        protected virtual void OnAltered(object collection, CollectionAlteredAction action, object item) {
        }

    }
    
}
