/*
 * Checks that AddressBookBuilder turns an address-book XML element into groups, contacts and typed
 * properties. The single test parses the fixed BOOK string and hands its root, with the SNVT type
 * catalogue, to the builder. It then checks the group layout, property lookup by service, the type
 * IDs and the per-service counts.
 */
using System;
using System.IO;
using System.Xml;
using JALBERIO.Common.AddressBook;
using JALBERIO.Common.Services;
using JALBERIO.FX.AddressBooks;
using JALBERIO.FX.Types;
using Xunit;

namespace CoreSmall.Tests
{
    public class AddressBookBuilderTests
    {
        // The address book as the application file holds it under Services_Area.
        private const string BOOK =
            "<AddressBook>" +
            "<Contact><Name>Caretaker</Name><Key>C1</Key><Properties>" +
            "<Property><ServiceID>F4</ServiceID><Address>+390212345</Address></Property>" +
            "<Property><ServiceID>F3</ServiceID><Address>caretaker@example.com</Address></Property>" +
            "</Properties></Contact>" +
            "<!-- maintenance team -->" +
            "<Group><Key>G1</Key>" +
            "<Contact><Name>Service desk</Name><Key>C2</Key><Properties>" +
            "<Property><ServiceID>F2</ServiceID><Address>+390298765</Address></Property>" +
            "</Properties></Contact>" +
            "<Contact><Name>Night shift</Name><Key>C3</Key><Properties>" +
            "<Property><ServiceID>F3</ServiceID><Address>night@example.com</Address></Property>" +
            "</Properties></Contact>" +
            "</Group>" +
            "</AddressBook>";

        [Fact]
        public void BuildsGroupsContactsAndTypedProperties()
        {
            // The catalogue comes from the test output's Data folder and is passed to the builder;
            // every Type.ID asserted below (property and contact types) comes back through it.
            TypeBuilderEx types = TypeBuilderEx.GetInstance(
                Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "Types", "SNVTs.xml"));
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(BOOK);

            // The XML comment between the ungrouped contact and the group is among the children
            // read. The count of two groups below shows it yields neither a group nor a contact.
            AddressBook book = new AddressBookBuilder().BuildAddressBook(doc.DocumentElement, types);

            // Contacts outside a group land in the pseudo group G0, which comes first.
            Assert.Equal(2, book.Groups.Count);
            IGroup alone = book.GetGroup("G0");
            Assert.Same(book.Groups[0], alone);
            Assert.Equal("Caretaker", alone.GetContact("C1").Name);

            IGroup team = book.GetGroup("G1");
            Assert.Equal(1, team.Index);
            Assert.Equal(new[] { "C2", "C3" }, new[] { team.Contacts[0].Key, team.Contacts[1].Key });

            IContact caretaker = alone.Contacts[0];
            // Properties are looked up by service, not position: the caretaker lists SMS before
            // e-mail, and each is still found by its eServiceType.
            IContactProperty sms = caretaker.GetProperty(eServiceType.Sms);
            Assert.Equal("+390212345", sms.Address);
            Assert.Equal("SNVT_4004", sms.Type.ID);
            Assert.Equal("SNVT_4021", caretaker.GetProperty(eServiceType.Email).Type.ID);
            // The fax and SMS properties get the same type ID and e-mail another, so the type
            // follows the service. The contact itself carries a type of its own.
            Assert.Equal("SNVT_4004", team.Contacts[0].GetProperty(eServiceType.Fax).Type.ID);
            Assert.Equal("SNVT_4002", caretaker.Type.ID);

            // Group G1 holds a fax (C2) and an e-mail (C3) but no SMS, so fax is in use and SMS is
            // not.
            Assert.True(team.UsesService(eServiceType.Fax));
            Assert.False(team.UsesService(eServiceType.Sms));
            // The book holds two numbers, C1's SMS and C2's fax, yet the phone-number count is 1.
            // The e-mail count spans groups: C1 in G0 plus C3 in G1 gives 2.
            Assert.Equal(1, book.NumberOfPhoneNumbers);
            Assert.Equal(2, book.GetNumberOfContacts(eServiceType.Email));
        }
    }
}
