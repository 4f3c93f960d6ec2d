/*
 * Adds a duplicate check in front of the cross-linked insert and set. An item already in this list
 * makes them throw DuplicatedItem, so each item appears at most once. The check runs before the
 * base class unlinks the item, so a rejected item keeps its current parent.
 */
using System;
using System.Reflection;

namespace BradaFen.Collections
{
	internal class UniqueCrossLinkedCollection : CrossLinkedCollection
	{
    public UniqueCrossLinkedCollection(
                                        object parent, 
                                       Type itemType, 
                                       PropertyInfo smartParentProperty, 
                                       PropertyInfo parentProperty) 
      : base (parent, itemType, smartParentProperty, parentProperty)
    {}

    /// <summary>
    /// No duplicated items allowed.
    /// </summary>
    protected override void OnInsert(int index, object value)
    {
      if (List.Contains(value))
      {
        throw new DuplicatedItem();
      }
      base.OnInsert(index, value);
    }

    protected override void OnSet(int index, object oldValue, object newValue)
    {
      // Even putting an item back at its own index throws, because the new value is already in the
      // list.
      if (List.Contains(newValue))
      {
        throw new DuplicatedItem();
      }
      base.OnSet (index, oldValue, newValue);
    }
  }
}
