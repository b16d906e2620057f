/*
 * A serializable contact property that holds a service type, an editable address, a type object, a
 * global key and an export index. It turns the service type into a property kind: Browser and
 * Phone become Tel, and every other service type becomes Email. The factory sets GlobalKey after
 * it builds the property, so GlobalKey stays null until something assigns it.
 */
using JALBERIO.Common.AddressBook;
using System;
using JALBERIO.Common.Types;
using JALBERIO.Common.Services;

namespace JALBERIO.FX.AddressBook
{
    [Serializable]
    public class ContactProperty : IContactProperty
    {
        private JALBERIO.Common.Services.eServiceType meServiceType;
        private string msAddress;
        private IType moType;
        private string m_GlobalKey;
        private short mshIndex;
        public ContactProperty(JALBERIO.Common.Services.eServiceType serviceType, string address, IType t)
        {
            meServiceType = serviceType;
            msAddress = address;
            moType = t;
        }
        #region IContactProperty Methods
        public IType Type
        {
            get { return moType; }
        }

        public ePropertyType PropertyType
        {
            get
            {
                // Email is the starting value, so any service type not named below still ends up
                // as Email.
                ePropertyType eProperty = ePropertyType.Email;
                // The single bar is the non-short-circuit OR; both comparisons are evaluated, with
                // the same result as ||.
                if (meServiceType == Common.Services.eServiceType.Browser | meServiceType == Common.Services.eServiceType.Phone)
                {
                    eProperty = ePropertyType.Tel;
                }
                else if (meServiceType == Common.Services.eServiceType.Email | meServiceType == Common.Services.eServiceType.Fax | meServiceType == Common.Services.eServiceType.Folder)
                {
                    eProperty = ePropertyType.Email;
                }
                return eProperty;
            }
        }

        public short ExportIndex
        {
            get
            {
                return mshIndex;
            }
            set
            {
                mshIndex = value;
            }
        }

        public JALBERIO.Common.Services.eServiceType ServiceType
        {
            get { return meServiceType; }
        }
        public string Address
        {
            get { return msAddress; }
            set { msAddress = value; }
        }
        public string GlobalKey
        {
            get { return m_GlobalKey; }
            set { m_GlobalKey = value; }
        }

        /// <summary>
        /// The true flag makes any compiled use of this member an error.
        /// </summary>
        [Obsolete("To Review.", true)]
        public string DisplayReference
        {
            get { return ""; }
        }
        #endregion
    }
}
