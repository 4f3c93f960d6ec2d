using System;
using System.Reflection;

namespace BradaFen.Collections
{
	/// <summary>
	/// Keeps a back-reference on each item. Inserting first detaches the item from any earlier
	/// collection through the "smart" setter, then stamps parent once the insert is done.
	/// </summary>
	internal class CrossLinkedCollection : ActiveCollection
	{
    private Type itemType;
    private object parent;
    private PropertyInfo smartParentProperty;
    private PropertyInfo parentProperty;

    public CrossLinkedCollection(
                                 object parent, 
                                 Type itemType, 
                                 PropertyInfo smartParentProperty, 
                                 PropertyInfo parentProperty)
		{
      this.parent = parent;
      this.itemType = itemType;
      this.smartParentProperty = smartParentProperty;
      this.parentProperty = parentProperty;
    }

    public override Type ItemType {
      get { return itemType; }
    }

    /// <summary>
    /// Allways try to unlink it from the previous collection first.
    /// </summary>
    protected override void OnInsert(int index, object value)
    {
      // Clears the smart parent property, which removes the item from its former owner before it
      // is added here.
      smartParentProperty.SetValue(value, null);
      base.OnInsert(index, value);
    }


    protected override void OnInsertComplete(int index, object value)
    {
      base.OnInsertComplete (index, value);

      parentProperty.SetValue(value, parent);
    }

    protected override void OnRemove(int index, object value)
    {
      //when removing - check if it's that this Collection's item
      //if not - don't remove!
      if (! Object.ReferenceEquals(parent, parentProperty.GetValue(value))) 
      {
        throw new ItemNotFound();
      }

      base.OnRemove (index, value);
    }

    protected override void OnRemoveComplete(int index, object value)
    {
      base.OnRemoveComplete (index, value);
      // The link is cleared only after a removal succeeds.
      parentProperty.SetValue(value, null);
    }

    protected override void OnClear()
    {
      base.OnClear();
      // Clear passes no item through OnRemove, so each link is cleared here.
      foreach (object value in InnerList)
      {
        parentProperty.SetValue(value, null);
      }
    }

    /// <summary>
    /// As on insert, the new item leaves its previous collection first.
    /// </summary>
    protected override void OnSet(int index, object oldValue, object newValue)
    {
      smartParentProperty.SetValue(newValue, null);
      base.OnSet(index, oldValue, newValue);
    }

    protected override void OnSetComplete(int index, object oldValue, object newValue)
    {
      base.OnSetComplete(index, oldValue, newValue);
      parentProperty.SetValue(oldValue, null);
      parentProperty.SetValue(newValue, parent);
    }
  }
}
