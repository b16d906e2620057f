/*
 * Checks the change events of GenericSet<string>. Handlers on Adding and Removing can set Cancel
 * on the GenericSetEventArgs to veto a change, and Added or Removed follows only a change that
 * went through. While FreezeEvents is in force, changes a handler would veto get in, until
 * UnFreezeEvents.
 */
using System.Collections.Generic;
using JALBERIO.Common.Collections;
using Xunit;

namespace Foundation.Tests
{
    public class GenericSetTests
    {
        [Fact]
        public void AddingAndRemovingRaiseTheirEventsAndACancelVetoesTheChange()
        {
            GenericSet<string> set = new GenericSet<string>();
            List<string> seen = new List<string>();
            set.Adding += (s, e) => { seen.Add("adding " + ((GenericSetEventArgs)e).Item); ((GenericSetEventArgs)e).Cancel = "veto".Equals(((GenericSetEventArgs)e).Item); };
            set.Added += (s, e) => seen.Add("added " + ((GenericSetEventArgs)e).Item);
            set.Removing += (s, e) => ((GenericSetEventArgs)e).Cancel = "kept".Equals(((GenericSetEventArgs)e).Item);
            set.Removed += (s, e) => seen.Add("removed " + ((GenericSetEventArgs)e).Item);

            set.Add("a");
            set.Add("veto");
            set.Add("kept");
            set.Remove("kept");
            set.Remove("a");

            // "veto" is cancelled at Adding, so no "added veto" follows. Removing "kept" is
            // cancelled without trace, since the Removing handler records nothing. Only "a"
            // reaches Removed, which leaves "kept" alone in the set.
            Assert.Equal(new[] { "adding a", "added a", "adding veto", "adding kept", "added kept", "removed a" }, seen);
            Assert.Equal(new[] { "kept" }, new List<string>(set));
        }

        [Fact]
        public void FrozenEventsLetEveryChangeThrough()
        {
            GenericSet<string> set = new GenericSet<string>();
            set.Adding += (s, e) => ((GenericSetEventArgs)e).Cancel = true;
            set.FreezeEvents();
            set.Add("a");
            set.UnFreezeEvents();
            set.Add("b");
            // "a" gets in while frozen although the handler cancels every add, and "b", added
            // after unfreezing, is vetoed.
            Assert.Equal(new[] { "a" }, new List<string>(set));
        }
    }
}
