/*
 * Tests check that XmlUtility builds elements, text and attributes onto an XmlDocument and that
 * its readers fall back to a given default. The tests also check that AppendNode copies in a node
 * that belongs to another document.
 */
using System.Xml;
using JALBERIO.Utilities.Xml;
using Xunit;

namespace Utilities.Tests
{
    public class XmlUtilityTests
    {
        [Fact]
        public void AddNodeWritesTextAndNameValueAttributes()
        {
            XmlDocument doc = new XmlDocument();
            XmlElement root = XmlUtility.AddRoot(doc, "Root");
            // Each extra argument is split at its first '=' only, so "Name=a=b" becomes
            // Name="a=b". A null text leaves the element empty, and it serialises as <Trend ...
            // />.
            XmlUtility.AddNode(doc, root, "Trend", null, "Key=T1", "Name=a=b");
            XmlElement state = XmlUtility.AddNode(doc, root, "State", "On");
            // The bool is written through its string form, so true appears as "True".
            XmlUtility.AddAttribute(doc, state, "IsDefault", true);

            Assert.Equal("<Root><Trend Key=\"T1\" Name=\"a=b\" /><State IsDefault=\"True\">On</State></Root>", doc.OuterXml);
            Assert.Throws<System.ArgumentException>(() => XmlUtility.AddNode(doc, root, "Bad", null, "NoValue"));
        }

        [Fact]
        public void ReadersFallBackToTheDefaultAndForeignNodesAreImported()
        {
            XmlDocument doc = new XmlDocument();
            doc.LoadXml("<Caps><MaxNum>4</MaxNum><Empty/></Caps>");
            Assert.Equal("4", XmlUtility.GetElementValue(doc.DocumentElement, "MaxNum", "0"));
            // An element that is present but empty gives the default, the same as a missing one.
            Assert.Equal("0", XmlUtility.GetElementValue(doc.DocumentElement, "Empty", "0"));
            Assert.Equal("0", XmlUtility.GetElementValue(doc.DocumentElement, "Missing", "0"));
            Assert.Equal("x", XmlUtility.GetDefaultValue("", "x"));

            XmlDocument other = new XmlDocument();
            other.LoadXml("<Log><Line/></Log>");
            // XmlDocument refuses a node created by another document, so AppendNode must import
            // the node from "other" before it can sit under Caps.
            doc.AppendNode(doc.DocumentElement, other.DocumentElement);
            Assert.NotNull(doc.SelectSingleNode("/Caps/Log/Line"));
        }
    }
}
