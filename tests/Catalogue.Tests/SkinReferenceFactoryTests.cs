/*
 * Tests SkinReferenceFactory.Parse, which turns a skin reference URI into a typed object chosen by
 * its scheme: APDRefUri, N2RefUri or LONRefUri, or null for a scheme it does not handle. The first
 * test checks how query keys map to properties and request levels. The theory checks that
 * malformed references end as UriFormatException rather than some other error.
 */
using System;
using JALBERIO.Skin.RefUri;
using Xunit;

namespace Catalogue.Tests
{
    public class SkinReferenceFactoryTests
    {
        [Fact]
        public void ParsesApdN2AndLonReferences()
        {
            // With only index and id, the reference is at Network level and the "cp" host selects
            // the CpPoint type.
            APDRefUri net = Assert.IsType<APDRefUri>(SkinReferenceFactory.Parse("apd://cp?index=12&id=SetPoint"));
            Assert.Equal(new object[] { APDRefUri.APDRequestLevel.Network, APDRefUri.APDRequestType.CpPoint, (ushort)12, "SetPoint" },
                         new object[] { net.Level, net.Type, net.Index, net.ID });

            // The upper-case scheme is accepted, devindex as first key raises the level to Device,
            // and the comma list in fieldindex becomes SubIndexes 1 and 3.
            APDRefUri dev = (APDRefUri)SkinReferenceFactory.Parse("APD://cpfield?devindex=2&index=7&fieldindex=1,3&t=SNVT_switch");
            Assert.Equal(new object[] { APDRefUri.APDRequestLevel.Device, APDRefUri.APDRequestType.CpFieldPoint, (ushort)2, (ushort)7, "SNVT_switch" },
                         new object[] { dev.Level, dev.Type, dev.DeviceIndex, dev.Index, dev.TypeID });
            Assert.Equal(new ushort[] { 1, 3 }, dev.SubIndexes);

            // Adding objectindex after devindex moves the level one step further, to Object.
            APDRefUri obj = (APDRefUri)SkinReferenceFactory.Parse("apd://cp?devindex=1&objectindex=4&index=2");
            Assert.Equal(new object[] { APDRefUri.APDRequestLevel.Object, (ushort)1, (ushort)4, (ushort)2 },
                         new object[] { obj.Level, obj.DeviceIndex, obj.ObjectIndex, obj.Index });
            // devindex counts only as the first key
            Assert.Equal(APDRefUri.APDRequestLevel.Network, ((APDRefUri)SkinReferenceFactory.Parse("apd://cp?index=2&devindex=1")).Level);

            // The N2 keys d, r, p, o and s fill Device, Region, Point, Override and SubType; o=1
            // maps to Override.
            N2RefUri point = Assert.IsType<N2RefUri>(SkinReferenceFactory.Parse("n2://point?d=3&r=2&p=17&o=1&s=ai"));
            Assert.Equal(new object[] { N2RefUri.RequestType.Point, (byte)3, (byte)2, (byte)17, N2RefUri.OverrideMode.Override, "ai" },
                         new object[] { point.Type, point.Device, point.Region, point.Point, point.Override, point.SubType });
            // o=0 maps to Release.
            Assert.Equal(N2RefUri.OverrideMode.Release, ((N2RefUri)SkinReferenceFactory.Parse("n2://point?p=1&o=0")).Override);
            // Without a d key no device is recorded, and DeviceFound reports it.
            Assert.False(((N2RefUri)SkinReferenceFactory.Parse("n2://point?p=1")).DeviceFound);

            // The prn form carries a bare token instead of key=value pairs; the test pins the
            // region and point it must yield.
            N2RefUri prn = (N2RefUri)SkinReferenceFactory.Parse("n2://prn?adi-4");
            Assert.Equal(new object[] { N2RefUri.RequestType.PrnPoint, (byte)6, (byte)3 }, new object[] { prn.Type, prn.Region, prn.Point });

            // refexport is read as hexadecimal: 1A gives 26, while length stays decimal 12.
            N2RefUri record = (N2RefUri)SkinReferenceFactory.Parse("n2://record?refexport=1A&length=12");
            Assert.Equal(new object[] { N2RefUri.RequestType.Record, (ushort)26, (ushort)12 }, new object[] { record.Type, record.Record, record.Length });
            // A record reference has no point, and reading Point throws a plain Exception.
            Assert.Throws<Exception>(() => record.Point);

            Assert.IsType<LONRefUri>(SkinReferenceFactory.Parse("lon://nv?index=3&id=Temp"));
            // An unhandled scheme gives null rather than an exception.
            Assert.Null(SkinReferenceFactory.Parse("bacnet://ai?instance=1"));
        }

        [Theory]
        [InlineData("apd://att?index=1")]           // attribute points are not parsed
        [InlineData("apd://cp")]                    // no query
        [InlineData("apd://cp?index=1&colour=red")] // unknown key
        [InlineData("n2://points?d=1")]             // Points requests are not parsed
        [InlineData("n2://point?d=300&p=1")]        // device above byte
        [InlineData("n2://point?d=1&length=2")]     // length belongs to record references
        [InlineData("point?d=1")]                   // not an absolute URI
        public void MalformedReferencesAreRefusedAsUriFormatErrors(string reference)
        {
            // Each inline case carries its reason, and every one of them must raise
            // UriFormatException specifically.
            Assert.Throws<UriFormatException>(() => SkinReferenceFactory.Parse(reference));
        }
    }
}
