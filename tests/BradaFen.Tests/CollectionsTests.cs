/*
 * Tests that the cross-linked collections keep each item's owner in step with which list holds it.
 * Adding, replacing, clearing and removing are expected to set or null the owner, and moving an
 * item into another owner's list must drop it from the old one. Other tests cover duplicates,
 * wrong types, foreign owners and the Altered event.
 */
using System;
using System.Collections;
using BradaFen.Collections;
using Xunit;

namespace BradaFen.Tests
{
	public interface IOwned { object Owner { get; set; } }
	internal interface IOwnedInternal { object Owner { get; set; } }

	// The collections as CoolBarsCore and BarItemCategory build them: the item carries a "smart"
	// owner property (its setter leaves the old collection) and a raw one the collection stamps.
	public class CollectionsTests
	{
		public class Item : IOwned, IOwnedInternal
		{
			object owner;
			object IOwnedInternal.Owner { get { return owner; } set { owner = value; } }
			object IOwned.Owner
			{
				get { return owner; }
				set
				{
					// The old owner's list is left before assigning, so a move leaves the item in
					// only the new list.
					if (owner != null) ((Owner)owner).Items.Remove(this);
					owner = value;
					if (value != null) ((Owner)value).Items.Add(this);
				}
			}
		}

		public class Owner
		{
			internal readonly IList Items;
			public Owner(bool unique)
			{
				var smart = typeof(IOwned).GetProperty("Owner");
				var raw = typeof(IOwnedInternal).GetProperty("Owner");
				// Passing true picks the variant that throws DuplicatedItem.
				Items = unique ? new UniqueCrossLinkedCollection(this, typeof(IOwned), smart, raw)
					: new CrossLinkedCollection(this, typeof(IOwned), smart, raw);
			}
		}

		[Fact]
		public void AddingLinksTheItemAndMovesItFromItsFormerOwner()
		{
			Owner a = new Owner(true), b = new Owner(true);
			Item item = new Item();
			a.Items.Add(item);
			Assert.Same(a, ((IOwned)item).Owner);
			b.Items.Add(item);
			Assert.Same(b, ((IOwned)item).Owner);
			Assert.Equal(0, a.Items.Count);
			Assert.Equal(1, b.Items.Count);
			b.Items.Remove(item);
			Assert.Null(((IOwned)item).Owner);
		}

		[Fact]
		public void ReplacingAndClearingRelinkTheItems()
		{
			Owner a = new Owner(true), b = new Owner(true);
			Item first = new Item(), second = new Item(), moved = new Item();
			a.Items.Add(first);
			a.Items.Add(second);
			b.Items.Add(moved);
			// Replacing index 0 should unlink first and pull moved out of b, leaving b empty.
			a.Items[0] = moved;
			Assert.Null(((IOwned)first).Owner);
			Assert.Same(a, ((IOwned)moved).Owner);
			Assert.Empty(b.Items);
			a.Items.Clear();
			Assert.Null(((IOwned)moved).Owner);
			Assert.Null(((IOwned)second).Owner);
		}

		[Fact]
		public void RemovingAnItemOwnedElsewhereThrows()
		{
			Owner a = new Owner(false);
			Item item = new Item();
			a.Items.Add(item);
			((IOwnedInternal)item).Owner = new object();
			Assert.Throws<ItemNotFound>(() => a.Items.Remove(item));
		}

		[Fact]
		public void UniqueCollectionRefusesTheSameItemTwice()
		{
			Owner a = new Owner(true);
			Item item = new Item(), other = new Item();
			a.Items.Add(item);
			a.Items.Add(other);
			Assert.Throws<DuplicatedItem>(() => a.Items.Insert(0, item));
			// Both refused calls must leave the list unchanged, hence the count of 2.
			Assert.Throws<DuplicatedItem>(() => a.Items[1] = item);
			Assert.Equal(2, a.Items.Count);
		}

		[Fact]
		public void ValuesOfAnotherTypeAreRefused()
		{
			Owner a = new Owner(true);
			Assert.Throws<InvalidValueType>(() => a.Items.Add("text"));
		}

		[Fact]
		public void AlteredReportsAddsAndRemoves()
		{
			Owner a = new Owner(true);
			Item item = new Item();
			var seen = new ArrayList();
			((IActiveCollection)a.Items).Altered += (c, action, i) => { Assert.Same(item, i); seen.Add(action); };
			a.Items.Add(item);
			a.Items.Remove(item);
			Assert.Equal(new object[] { CollectionAlteredAction.ItemAdded, CollectionAlteredAction.ItemRemoved }, seen.ToArray());
		}
	}
}
