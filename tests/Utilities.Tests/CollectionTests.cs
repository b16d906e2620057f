/*
 * Tests ObservableSet's events, vetoes and frozen events, the shallow and deep Clone of the sets
 * and of a ReadOnlyList subclass, and CloningUtility's serialize, deserialize and clone of an
 * object graph with a CloneByRefWrapper field.
 */
using System;
using System.Collections.Generic;
using JALBERIO.Common.Collections;
using JALBERIO.Utilities.Cloning;
using JALBERIO.Utilities.Collections;
using JALBERIO.Utilities.Collections.Generics;
using Xunit;

namespace Utilities.Tests
{
    public class CollectionTests
    {
        [Serializable]
        private class Item : ICloneable
        {
            public string Name;
            public CloneByRefWrapper<object> Shared = new CloneByRefWrapper<object>();

            /// <summary>
            /// Copies only Name: the copy gets a new, empty Shared wrapper.
            /// </summary>
            public object Clone()
            {
                return new Item { Name = Name };
            }
        }

        private class Items : ReadOnlyList<Item>
        {
            public void Add(Item item)
            {
                // m_innerList is the storage ReadOnlyList exposes to subclasses; this Add is how
                // the test fills the list.
                m_innerList.Add(item);
            }
        }

        [Fact]
        public void ObservableSetEventsCanVetoAndAreSilencedWhileFrozen()
        {
            ObservableSet<string> set = new ObservableSet<string>();
            List<string> seen = new List<string>();
            set.Adding += (s, e) => e.Cancel = "veto".Equals(e.Item);
            set.Added += (s, e) => seen.Add("added " + e.Item);
            set.Removing += (s, e) => e.Cancel = "kept".Equals(e.Item);
            ((GenericSet<string>)set).Removed += (s, e) => seen.Add("set removed " + ((GenericSetEventArgs)e).Item);

            // Trace: a is added; the second a and null add nothing and raise nothing; veto is
            // refused by Adding; kept is added; removing kept is vetoed; removing a raises
            // GenericSet's Removed; the frozen add of veto is stored without the Adding veto
            // running. That leaves kept and veto.
            set.Add("a");
            set.Add("a");
            set.Add(null);
            set.Add("veto");
            set.Add("kept");
            set.Remove("kept");
            set.Remove("a");
            set.FreezeEvents();
            set.Add("veto");
            set.UnFreezeEvents();

            Assert.Equal(new[] { "added a", "added kept", "set removed a" }, seen);
            Assert.Equal(new[] { "kept", "veto" }, new List<string>(set));
            Assert.IsType<ObservableSet<string>>(set.FindAll(x => x.StartsWith("k")));
        }

        [Fact]
        public void CopiesShareOrCloneTheElementsByMode()
        {
            Item a = new Item { Name = "a" };
            ObservableSet<Item> set = new ObservableSet<Item>();
            set.Add(a);
            Assert.Same(a, set.Clone(eCloningMode.Shallow)[0]);
            Assert.NotSame(a, set.Clone(eCloningMode.Deep)[0]);

            Items list = new Items();
            list.Add(a);
            // A deep clone keeps the subclass type, so the copy casts back to Items, and the
            // source still has its one element.
            Items copy = (Items)list.Clone(eCloningMode.Deep);
            Assert.NotSame(a, copy[0]);
            Assert.Equal("a", copy[0].Name);
            Assert.Equal(1, list.Count);

            // A set holding a plain object cannot be cloned and throws.
            Assert.Throws<InvalidOperationException>(() => new ObservableSet<object> { new object() }.Clone());
        }

        [Fact]
        public void DeepCloneCopiesTheGraphButKeepsWrappedReferences()
        {
            object device = new object();
            Item a = new Item { Name = "a" };
            a.Shared.Object = device;

            System.IO.Stream stream = CloningUtility.Serialize(a);
            Item first = (Item)CloningUtility.Deserialize(stream);
            // The same stream is read twice and gives two separate objects, both still holding the
            // wrapped device object.
            Item second = (Item)CloningUtility.Deserialize(stream);
            Item clone = CloningUtility.Clone(a);

            Assert.NotSame(first, second);
            Assert.NotSame(a, clone);
            Assert.Equal("a", clone.Name);
            Assert.Same(device, clone.Shared.Object);
            Assert.Same(device, second.Shared.Object);
        }
    }
}
