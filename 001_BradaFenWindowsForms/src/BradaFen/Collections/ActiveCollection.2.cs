namespace BradaFen.Collections
{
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
}
