/*
 * Tests for the skin core, run against an in-memory provider whose items are built from the
 * shipped type ids and handed out as the same instances, so a test can change an item and see the
 * change through the code under test. One test covers the value converter plug-in loaded by
 * CustomEnumsFactory. The others cover the DataProxy read modes and failure reporting, and
 * conditions evaluated by a ConditionStore. CustomEnumsFactory is static, so every test clears it
 * before use. Parallel test runs are disabled at assembly level, so that static state is never
 * shared by two tests running at once.
 */
using System;
using System.Collections.Generic;
using System.IO;
using JALBERIO.Common;
using JALBERIO.Common.Items;
using JALBERIO.Common.Items.Providers;
using JALBERIO.Common.Types;
using JALBERIO.Common.UoM;
using ReferenceNotFoundException = JALBERIO.Common.Items.Providers.ReferenceNotFoundException;
using JALBERIO.Skin.Core;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Skin.Tests
{
    /// <summary>
    /// Provider over a few items built from the shipped SNVT types; a reference's "&amp;t=" type
    /// suffix is ignored, an unknown reference fails as a real provider does.
    /// </summary>
    internal class ItemsProvider : IDataProvider
    {
        /// <summary>
        /// Keyed by the reference without its type suffix; Add with an existing reference replaces
        /// the earlier item.
        /// </summary>
        private Dictionary<string, IItem> mItems = new Dictionary<string, IItem>();
        /// <summary>
        /// Counts every RetrieveItem call, failed ones included; a test uses it to prove that later
        /// reads came from the proxy's cache and not from here.
        /// </summary>
        public int Retrievals;

        /// <summary>
        /// Points DBConnections at the Data folder beside the test assembly before handing out the
        /// TypeBuilder singleton; it runs on every Add, so types can be built whichever test calls
        /// first.
        /// </summary>
        public static TypeBuilder Types()
        {
            DBConnections.CreateInstance(Path.Combine(Path.GetDirectoryName(typeof(ItemsProvider).Assembly.Location), "Data"));
            return TypeBuilder.GetInstance();
        }

        /// <summary>
        /// Builds the item from the type id string and returns that same instance, which
        /// RetrieveItem later hands out; a value set on the returned item is what readers see.
        /// </summary>
        public IItem Add(string reference, string snvt)
        {
            IItem item = ItemBuilder.Build(reference, Types().Build(snvt));
            mItems[reference] = item;
            return item;
        }

        public eMeasureSystem UnitsOfMeasure { get; set; }
        public int Timeout { get; set; }

        public IItem RetrieveItem(string reference)
        {
            Retrievals++;
            // Only a '&' after the first character starts a suffix: "nvoTemp&t=5" gives key
            // "nvoTemp", while a reference starting with '&' is looked up whole.
            int typeSuffix = reference.IndexOf('&');
            string key = typeSuffix > 0 ? reference.Substring(0, typeSuffix) : reference;
            IItem item;
            if (!mItems.TryGetValue(key, out item))
            {
                // The exception carries the full reference as asked for, suffix included.
                throw new ReferenceNotFoundException(reference);
            }
            return item;
        }
    }

    public class SkinCoreTests
    {
        [Fact]
        public void SkinReadsAndWritesASwitchThroughTheValueConverterPlugIn()
        {
            ItemsProvider provider = new ItemsProvider();
            // The tests use this struct item as level in field 0 and state in field 1.
            IStructItem sw = (IStructItem)provider.Add("nvoSwitch", "95");
            IStructType type = (IStructType)sw.Type;

            // The order matters: clear the static registry, give it the provider, then bind
            // converter name "switch2enu_on_off" to the reference.
            CustomEnumsFactory.Clear();
            CustomEnumsFactory.Provider = provider;
            CustomEnumsFactory.Load("switch2enu_on_off", "nvoSwitch");
            ValueConverterBase converter = CustomEnumsFactory.GetConverter("nvoSwitch");
            Assert.Equal("JALBERIO.Skin.Core.ValueConverters.Switch2EnuOnOffConverter", converter.GetType().FullName);
            Assert.Equal(new[] { "OFF", "ON", "INVALID" }, new[] { converter.Enums["0"], converter.Enums["1"], converter.Enums["2"] });

            DataProxy proxy = new DataProxy(provider);
            // A freshly built item reads 0, the converter's "OFF".
            Assert.Equal(0, proxy.Read("nvoSwitch", null));

            // ON goes to the device as level 100 with state 1, INVALID as state 255.
            proxy.Write("nvoSwitch", 1);
            Assert.Equal(100.0, ((INumericValue)sw.Fields[0].Value).ToNumeric());
            Assert.Equal(1, ((IEnumValue)sw.Fields[1].Value).ToState().Value);
            // The read after Clear gives 1 ("ON"), derived from the level 100 and state 1 just
            // written.
            proxy.Clear();
            Assert.Equal(1, proxy.Read("nvoSwitch", null));

            proxy.Write("nvoSwitch", 2);
            Assert.Equal(255, ((IEnumValue)sw.Fields[1].Value).ToState().Value);
            // The converter's own Value follows the item directly, without the proxy: state 255
            // reads back as 2.
            Assert.Equal(2, converter.Value);

            // State 1 reads ON only with a level above 0.
            INumericType level = (INumericType)type.Fields[0];
            IEnumType state = (IEnumType)type.Fields[1];
            // The struct value takes its field values in field order, level then state.
            sw.Value = type.CreateValue(new IValue[] { level.CreateValue(0), state.CreateValue(1) });
            Assert.Equal(0, converter.Value);

            // 3 has no entry among the converter's enums 0 to 2, so the setter rejects it.
            Assert.Throws<ArgumentException>(() => converter.Value = 3);
            // A converter name that resolves to no type throws, and the reference stays
            // unregistered.
            Assert.Throws<TypeLoadException>(() => CustomEnumsFactory.Load("no_such_converter", "nvoOther"));
            Assert.False(CustomEnumsFactory.Contains("nvoOther"));
        }

        [Fact]
        public void DataProxyCachesReadsPassesThemThroughOrReadsOnceThroughTheExpiringCache()
        {
            ItemsProvider provider = new ItemsProvider();
            IItem temp = provider.Add("nvoTemp", "105");
            INumericType type = (INumericType)temp.Type;
            temp.Value = type.CreateValue(21.5);
            CustomEnumsFactory.Clear();

            DataProxy proxy = new DataProxy(provider);
            // In Cache mode the first read fetches 21.5 from the provider; the second read ignores
            // the change to 23.0, and Retrievals stays at 1.
            proxy.Mode = ProxyMode.Cache;
            Assert.Equal(21.5, proxy.Read("nvoTemp", null));
            temp.Value = type.CreateValue(23.0);
            Assert.Equal(21.5, proxy.Read("nvoTemp", null));
            Assert.Equal(1, provider.Retrievals);

            // Transparent mode goes to the provider on every read, so the 23.0 now shows.
            proxy.Mode = ProxyMode.Transparent;
            Assert.Equal(23.0, proxy.Read("nvoTemp", null));

            // An invalid device value reads as NaN; a failed read gives the exception as value.
            temp.Value = type.Invalid;
            Assert.Equal(float.NaN, proxy.Read("nvoTemp", null));
            // The failure comes back as the read's value rather than being thrown, and Failed
            // records it.
            Assert.IsType<ReferenceNotFoundException>(proxy.Read("nvoMissing", null));
            Assert.True(proxy.Failed);

            // NoCache properties are read once, then served by the expiring cache until it expires.
            temp.Value = type.CreateValue(19.0);
            proxy.Mode = ProxyMode.TransparentSingleRead;
            // The finally block disposes the proxy even when an assertion fails, since this mode
            // uses the expiring cache.
            try
            {
                Assert.Equal(19.0, proxy.Read("nvoTemp", null));
                temp.Value = type.CreateValue(25.0);
                Assert.Equal(19.0, proxy.Read("nvoTemp", null));
                // The minimum expire time is left at 5000 by every step above.
                Assert.Equal(5000, proxy.ChacheMinimumExpireTime);
            }
            finally
            {
                proxy.Dispose();
            }
        }

        [Fact]
        public void DataProxyInCacheModeReportsAFailedReadAsFailedAlsoFromTheCache()
        {
            CustomEnumsFactory.Clear();
            // The provider is empty, so every reference is unknown to it.
            DataProxy proxy = new DataProxy(new ItemsProvider());
            proxy.Mode = ProxyMode.Cache;
            Assert.IsType<ReferenceNotFoundException>(proxy.Read("nvoMissing", null));
            Assert.True(proxy.Failed);
            // The second read is answered by the cache, with the same exception.
            Assert.IsType<ReferenceNotFoundException>(proxy.Read("nvoMissing", null));
            Assert.True(proxy.Failed);
        }

        /// <summary>
        /// Signaled while the value bound to variable "t" is above 20; with the starting 18.0 it is
        /// false.
        /// </summary>
        private class Above : ExpressionBase
        {
            public override bool Evaluate()
            {
                return GetValue("t") > 20;
            }
        }

        [Fact]
        public void ConditionsFollowTheirReferencesByTableOrByExpression()
        {
            ItemsProvider provider = new ItemsProvider();
            // The start values are mode 1, occupancy 1 and temperature 18.0, so neither condition
            // holds at first.
            IItem mode = provider.Add("nviMode", "108");
            IItem occ = provider.Add("nviOcc", "109");
            IItem temp = provider.Add("nvoTemp", "105");
            IEnumType modeType = (IEnumType)mode.Type;
            IEnumType occType = (IEnumType)occ.Type;
            mode.Value = modeType.CreateValue(1);
            occ.Value = occType.CreateValue(1);
            temp.Value = ((INumericType)temp.Type).CreateValue(18.0);
            CustomEnumsFactory.Clear();

            ConditionStore store = new ConditionStore();
            // Conditions read through this proxy; Transparent mode makes each Refresh see the
            // items' current values.
            store.Channel = new DataProxy(provider);
            store.Channel.Mode = ProxyMode.Transparent;

            // Heating or cooling, and occupied.
            Condition active = new Condition("active");
            // Each entry matches when the value is one of its comma-separated values; with no
            // joining word the entries must all match, so mode 1 with occupancy 1 fails on the
            // second entry.
            active.Add("nviMode", "1,3", "numeric");
            active.Add("nviOcc", "0", "numeric");
            int flips = 0;
            // The counter shows Update fires only when Signaled changes. The first Refresh stays
            // false, the occupancy change turns it true, and the mode change keeps it true, so
            // flips ends at 1.
            active.Update += delegate { flips++; };
            Condition warm = new Condition("warm", new Above());
            warm.AddVariable("nvoTemp", "t");
            store.Add(active);
            store.Add(warm);

            store.Refresh();
            Assert.False(active.Signaled);
            Assert.False(warm.Signaled);

            occ.Value = occType.CreateValue(0);
            // Refresh with a reference updates only the conditions that use it and returns true
            // here, after the occupancy change.
            Assert.True(store.Refresh("nviOcc"));
            Assert.True(active.Signaled);
            mode.Value = modeType.CreateValue(3);
            store.Refresh("nviMode");
            Assert.True(active.Signaled);
            Assert.Equal(1, flips);

            temp.Value = ((INumericType)temp.Type).CreateValue(22.0);
            store.Refresh("nvoTemp");
            Assert.True(warm.Signaled);

            // With "or" the entries fold left to right: off-mode or occupied.
            Condition either = new Condition("either");
            // Worked through with mode 3 and occupancy 0: "nviMode" = 6 is false, then "or" with
            // occupancy 0 (true) gives true.
            either.Add("nviMode", "6", "numeric", "and");
            either.Add("nviOcc", "0", "numeric", "or");
            Assert.True(either.Refresh(store.Channel));

            // A reference the provider does not know makes the condition invalid and not signaled.
            Condition broken = new Condition("broken");
            // "nviMissing" is unknown to the provider; the store's full Refresh marks the store
            // invalid and keeps the provider's exception.
            broken.Add("nviMissing", "1", "numeric");
            store.Add(broken);
            store.Refresh();
            Assert.True(store.Invalid);
            Assert.False(broken.Signaled);
            Assert.IsType<ReferenceNotFoundException>(store.InvalidException);
        }
    }
}
