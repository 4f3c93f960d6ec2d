using System;

namespace BradaFen.Collections
{
	/// <summary>
	/// Represends invalid item type adding to collection
	/// </summary>
	public class InvalidValueType : Exception
	{
		/// <summary>
		/// Creates new instance of exception with default message
		/// </summary>
		public InvalidValueType() : base ("Invalid item type")
		{
		}
	}

	/// <summary>
	/// Represents an error then requested item dosn't exist
	/// </summary>
	public class ItemNotFound : Exception
	{
		/// <summary>
		/// Creates new instance of exception with default message
		/// </summary>
		public ItemNotFound() : base ("Item not found")
		{
		}
	}

	/// <summary>
	/// Represents an error then trying to add item to another collection
	/// </summary>
	public class DuplicatedItem : Exception
	{
		/// <summary>
		/// Creates new instance of exception with default message
		/// </summary>
		public DuplicatedItem() : base ("Item already owned by the same collection")
		{
		}
	}    
}
