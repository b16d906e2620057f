/*
 * Builds an address book step by step for a document parser, handing the caller opaque handles to
 * the groups and contacts it creates. AddAddressBook must come first: it creates the device and
 * the book that later calls use, and calling it again replaces both. Groups are appended to that
 * book, contacts are added to a group named by a handle, and a contact's service address is set
 * through its handle. GetResult returns the current book, or null if AddAddressBook has not run.
 */
using System;
using JALBERIO.Common.AddressBook;
using JALBERIO.FX.Common;
using JALBERIO.Utilities;
using JALBERIO.Common.Application.Data;
using JALBERIO.Common.Devices;
using JALBERIO.Common.Services;

namespace JALBERIO.FX.Applications.Data
{
	public class AddressBookBuilder : UnknownBuilder, IAddressBookBuilder
	{
		private IAddressBook m_oAddressBook;
		// Used to store information for further elements
		private IAddressBookFactory m_oAddressBookFactory;
		private IDeviceFactory m_oDeviceFactory;
		/// <summary>
		/// Set by the latest AddAddressBook; every contact created afterwards is tied to this
		/// device.
		/// </summary>
		private IDevice m_oDevice = null;

		public AddressBookBuilder()
		{
			this.pInitialize();
		}

        public AddressBookBuilder(ICompositeBuilder CompositeBuilder)
			: base(CompositeBuilder)
		{
			this.pInitialize();
		}

		private void pInitialize()
		{
			m_oAddressBookFactory = FactoryRepository.GetFactory<IAddressBookFactory>();
			m_oDeviceFactory = FactoryRepository.GetFactory<IDeviceFactory>();
		}

		#region IAddressBookBuilder Members

		public IAddressBook GetResult()
		{
			return m_oAddressBook;
		}

		/// <summary>
		/// Wraps a built object so callers hold only an IHandle; the methods below cast it back, so
		/// only handles made by this class can be passed in.
		/// </summary>
		private class Handle<T> : IHandle<T> where T : class
		{
			private T m_oBoxedObject;

			public T BoxedObject
			{
				get { return m_oBoxedObject; }
				set { m_oBoxedObject = value; }
			}
		}

		public IHandle<IGroup> AddAddressBook(string strDeviceID, string strDevFwVersion)
		{
			m_oDevice = m_oDeviceFactory.CreateDevice(strDeviceID, strDevFwVersion);

			m_oAddressBook = m_oAddressBookFactory.CreateAddressBook();

			// Relies on the factory-made book already holding a first group, so contacts can be
			// added to it without any AddGroup call.
			return new AddressBookBuilder.Handle<IGroup>() { BoxedObject = m_oAddressBook.Groups[0] };
		}

		public IHandle<IGroup> AddGroup(int nIndex)
		{
			IGroup oFxGroup = m_oAddressBookFactory.CreateGroup(nIndex);
			m_oAddressBook.Groups.Add(oFxGroup);

			return new AddressBookBuilder.Handle<IGroup>() { BoxedObject = oFxGroup };
		}

		public IHandle<IGroup> AddGroup(string strKey, string strName)
		{
			throw new Exception("The method or operation is not implemented.");
		}

		public IHandle<IContact> AddContact(IHandle<IGroup> oHandleGroup, string strKey, string strName)
		{
			// The as-cast gives null for a handle of another type, and reading BoxedObject then
			// throws.
			IGroup oFxGroup = (oHandleGroup as AddressBookBuilder.Handle<IGroup>).BoxedObject;
			IContact oFxAddress = m_oAddressBookFactory.CreateContact(strKey, strName, m_oDevice);
			oFxGroup.Contacts.Add(oFxAddress);

			return new AddressBookBuilder.Handle<IContact>() { BoxedObject = oFxAddress };
		}

		public void SetContactProperty(IHandle<IContact> oHandleContact, eServiceType ServiceType, string strValue)
		{
			IContact oFxAddress = (oHandleContact as AddressBookBuilder.Handle<IContact>).BoxedObject;

			// Only the first property with a matching service type gets the value; if none
			// matches, the contact is left as it was.
			foreach (IContactProperty oFxAddressProperty in oFxAddress.Properties)
			{
				if (oFxAddressProperty.ServiceType == ServiceType)
				{
					oFxAddressProperty.Address = strValue;
					break;
				}
			}
		}
		#endregion
	}
}
