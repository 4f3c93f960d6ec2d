/*
 * Base for collections that accept a single item type, named by ItemType. If ItemType is an
 * interface, a value passes when its type implements that interface, looked up by full name.
 * Otherwise a value passes when its type is exactly ItemType or derives from it, and any other
 * value throws InvalidValueType.
 */
using System;
using System.Collections;
using System.ComponentModel;

namespace BradaFen.Collections
{
	#region TypifiedCollection
	[Serializable]
	internal abstract class TypifiedCollection : CollectionBase
	{
		protected TypifiedCollection()
		{
		}

		public abstract Type ItemType
		{
			get;
		}

		public void Dispose()
		{
			// Each item's Dispose has to remove it from this list, because the loop only ever
			// disposes index 0 until the list is empty.
			while(List.Count > 0)
			{
				((Component)List[0]).Dispose();
			}
		}

		protected override void OnValidate(object value)
		{
			base.OnValidate(value);
			if(ItemType.IsInterface)
			{
				if(value.GetType().GetInterface(ItemType.FullName) != null) return;
			}
			else
			{
				Type type = value.GetType();
				if(type == ItemType || type.IsSubclassOf(ItemType)) return;
			}
			throw new InvalidValueType();
		}
	}
	#endregion
}
