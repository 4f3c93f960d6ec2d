/*
 * Acts as a bar item that also groups other bar items. It holds them in a collection that links
 * each added item to this category through the Category property and rejects duplicates. Lookups
 * search the list by name, by index or by Guid, and Find returns null when nothing matches.
 */
using System;
using System.Reflection;
using BradaFen.Collections;

namespace BradaFen.Windows.Forms
{
  public class BarItemCategory : BarItem, IBarItemCategory
  {
    private BarItemCollection barItems;

    /// <summary>
    /// Created with no name and no owner, and registered under the manager's BarItemCategories
    /// property.
    /// </summary>
    public BarItemCategory() : base(null, null, typeof (IBarManager).GetProperty("BarItemCategories"))
    {
      barItems = new BarItemCollection(this);
    }

    public IBarItemCollection BarItems
    {
      get { return barItems; }
    }

    #region Inner classes

    private class BarItemCollection : UniqueCrossLinkedCollection, IBarItemCollection
    {
      public object Find(Guid guid)
      {
        // A linear search that skips entries which are not ICoolBarsItem and returns the first
        // Guid match.
        foreach (object o in List)
        {
          ICoolBarsItem item = o as ICoolBarsItem;
          
          if (item != null && item.Guid == guid)
          {
            return item;
          }
        }
        return null;
      }

      public object Find (object pattern)
      {
        // The pattern must be a boxed Guid. Any other type, or null, makes the unboxing cast
        // throw.
        return Find((Guid)pattern);
      }

      /// <summary>
      /// The public Category property unlinks an item from its previous category, and the internal
      /// one is set to this category once insertion completes.
      /// </summary>
      public BarItemCollection (BarItemCategory category) : 
        base(category,
             typeof(IBarItem),
             typeof(ICoolBarsUIItem).GetProperty("Category"), 
             typeof(ICoolBarsUIItemInternal).GetProperty("Category"))
      { }

      #region IBarItemCollection Members

      public IBarItem this[string name]
      {
        get {
          // Each entry is cast to INamedItem, and the first exact name match wins.
          foreach (INamedItem o in List)
          {
            if (o != null && o.Name == name)
            {
              return (IBarItem)o;
            }
          }
          return null;
        }
      }

      public IBarItem this[int index]
      {
        get {
          return (IBarItem)this.List[index];
        }
      }

      public int Add(IBarItem value)
      {
        return List.Add(value);
      }

      public void Remove(IBarItem value)
      {
        List.Remove(value);
      }
      #endregion
    }
    #endregion
  }
}
