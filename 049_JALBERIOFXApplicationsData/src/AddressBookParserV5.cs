using System;

using JALBERIO.Common.Application.Data;
using JALBERIO.Common.AddressBook;
using JALBERIO.Common.Services;

using XmlType = System.Xml.XPath;

namespace JALBERIO.FX.Applications.Data
{
	/// <summary>
	/// Class AddressBookParserV5.
	/// </summary>
	public class AddressBookParserV5 : ISectionParser
	{
		/// <summary>
		/// Gets the section identifier of section parser.
		/// </summary>
		/// <value>
		/// The section identifier of section parser.
		/// </value>
		public eApdSectionID ApdSectionID
		{
			get
			{
				return eApdSectionID.AddressBook;
			}
		}

		/// <summary>
		/// Gets the version no from which the parser implementation was made valid.
		/// </summary>
		/// <value>
		/// The version No. from which the parser implementation was made valid.
		/// </value>
		public Version FromVersion
		{
			get
			{
				return new Version(0, 0, 0);
			}
		}

		/// <summary>
		/// Gets the version no to which the parser implementation still remains valid.
		/// </summary>
		/// <value>
		/// The version no to which the parser implementation still remains valid.
		/// </value>
		public Version ToVersion
		{
			get
			{
				return new Version(int.MaxValue, int.MaxValue, int.MaxValue);
			}
		}

		/// <summary>
		/// Parses the specified x path document.
		/// </summary>
		/// <param name="oXPathDocument">The x path document.</param>
		/// <param name="oUnknownBuilder">The builder interface to build the property system or any other system.</param>
		/// <param name="oParseContext">The application data parser context.</param>
		/// <param name="oParseEventHandler">The parse event handler invoked to notify the status of parser implementation.</param>
		public virtual void Parse(XmlType.XPathDocument oXPathDocument, IUnknownBuilder oUnknownBuilder, IParseContext oParseContext, IParseEventHandler oParseEventHandler)
		{
			//-- Make sure that the address book builder is supported.
			IAddressBookBuilder oAddressBookBuilder = oUnknownBuilder.QueryInterface<IAddressBookBuilder>();
			// A builder that lacks address-book support skips the whole section silently, with no
			// event raised.
			if (oAddressBookBuilder == null)
				return;

			//-- Notify the parsing status (if requested)
			if (oParseEventHandler != null)
				oParseEventHandler.HandleEvent(eParseEvent.Address_book, 0);

			//-- Initialize parse-context & trace-all-incoming-event.
			XmlType.XPathNavigator oXmlNavigatorRoot = oXPathDocument.CreateNavigator();
			XmlType.XPathNavigator oXmlNavigatorSvcRecord = oXmlNavigatorRoot.SelectSingleNode("Configuration");

			// If the file has no Configuration element, the navigator is null here and the later
			// lookups fail.
			string strNameDevice = Utility.GetXmlElementValue(oXmlNavigatorSvcRecord, "Device");
			string strVersionFW = Utility.GetXmlElementValue(oXmlNavigatorSvcRecord, "FWVersion");

			//-- Create a general group for Supervisor's IP Address
			IHandle<IGroup> oHandleGroup;
			// The top-level group is created even when the file has no AddressBook element, so
			// every device gets an address book with at least its default group.
			oHandleGroup = oAddressBookBuilder.AddAddressBook(strNameDevice, strVersionFW);

			//-- Get AddressBook data from APD file
			XmlType.XPathNavigator oXmlNavigatorAddressBook = oXmlNavigatorSvcRecord.SelectSingleNode("Services_Area/AddressBook");
			if (oXmlNavigatorAddressBook != null)
			{
				//-- Find contacts that are not inside of any group & Parse this.
				XmlType.XPathNodeIterator oXmlIterContact = oXmlNavigatorAddressBook.Select("Contact");
				// Index 0 marks contacts that sit directly under AddressBook. Real groups are
				// numbered 1, 2, ... in the order they appear in the document.
				int nGroupIndex = 0;
				// Ungrouped contacts go into the default group before any Group is read, so the
				// numbering of groups starts after them.
				pParseContact(oXmlIterContact, oHandleGroup, nGroupIndex, oAddressBookBuilder);

				//-- Find groups in AddressBook & Parse this.
				XmlType.XPathNodeIterator oXmlIterGroup = oXmlNavigatorAddressBook.Select("Group");
				while (oXmlIterGroup.MoveNext())
				{
					nGroupIndex++;
					oHandleGroup = oAddressBookBuilder.AddGroup(nGroupIndex);
					oXmlIterContact = oXmlIterGroup.Current.Select("Contact");
					pParseContact(oXmlIterContact, oHandleGroup, nGroupIndex, oAddressBookBuilder);
				}
			}

			//-- Synchronize.
			oAddressBookBuilder = null;
		}

		/// <summary>
		/// Parses the contact.
		/// </summary>
		/// <param name="oIteratorContact">The o iterator contact.</param>
		/// <param name="oHandleGroup">The o handle group.</param>
		/// <param name="nGroupIndex">Index no. of the group structure in which current contact exists.</param>
		/// <param name="oAddressBookBuilder">The o address book builder.</param>
		protected void pParseContact(XmlType.XPathNodeIterator oIteratorContact, IHandle<IGroup> oHandleGroup, int nGroupIndex, IAddressBookBuilder oAddressBookBuilder)
		{
			// Contact numbering starts again at 1 for each group. Key uniqueness therefore depends
			// on the group prefix.
			int nContactIndex = 1;
			while (oIteratorContact.MoveNext())
			{
				string strContactName = Utility.GetXmlElementValue(oIteratorContact.Current, "Name");
				//-- Generate a unique key.
				string strContactKey = null;
				if (nGroupIndex == 0)
				{
					// For example, the second ungrouped contact gets the key "C2", and the first
					// contact of the third group gets "G3\C1".
					strContactKey = "C" + nContactIndex;
				}
				else
				{
					strContactKey = "G" + nGroupIndex + "\\C" + nContactIndex;
				}

				IHandle<IContact> oHandleContact = oAddressBookBuilder.AddContact(oHandleGroup, strContactKey, strContactName);

				//-- Parse Account Information
				XmlType.XPathNodeIterator oIteratorProperty = oIteratorContact.Current.Select("Properties/Property");
				pParseContactProperty(oIteratorProperty, oHandleContact, oAddressBookBuilder);
				nContactIndex++;
			}
		}

		/// <summary>
		/// Parses the properties of a contact.
		/// </summary>
		/// <param name="oIteratorContactProperty">The o iterator contact property.</param>
		/// <param name="oHandleContact">The o handle contact.</param>
		/// <param name="oAddressBookBuilder">The o address book builder.</param>
		protected void pParseContactProperty(XmlType.XPathNodeIterator oIteratorContactProperty, IHandle<IContact> oHandleContact, IAddressBookBuilder oAddressBookBuilder)
		{
			while (oIteratorContactProperty.MoveNext())
			{
				string strServiceID = Utility.GetXmlElementValue(oIteratorContactProperty.Current, "ServiceID");
				string strServiceAddress = Utility.GetXmlElementValue(oIteratorContactProperty.Current, "Address");
				// Each Property element sets one service address on the contact. How an
				// unrecognised ServiceID maps to a type is left to the converter.
				eServiceType eServiceType = JALBERIO.Common.Items.Converter.GetServiceType(strServiceID);

                oAddressBookBuilder.SetContactProperty(oHandleContact, eServiceType, strServiceAddress);
			}
		}
	}
}
