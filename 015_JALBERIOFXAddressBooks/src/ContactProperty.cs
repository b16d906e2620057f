/*
 * Represents one service address of a contact, such as a fax number or e-mail address, together
 * with its service type, a type object, an export index and a global key. The service type fixed
 * at construction decides both PropertyType and the interface's ePropertyType. Address,
 * ExportIndex and GlobalKey can still be changed afterwards.
 */
using System;
using JALBERIO.Common.AddressBook;
using JALBERIO.Common.Services;
using JALBERIO.Common.Types;

namespace JALBERIO.FX.AddressBooks
{
    [Serializable]
    public class ContactProperty : IContactProperty
    {
        //------------------------------------------------------------------------------
        #region Private members

        private eServiceType meServiceType;
        private string msAddress;
        private short mshIndex;
        private IType moType;
        private string msGlobalKey;

        #endregion Private members

        //------------------------------------------------------------------------------
        #region Constructor

        public ContactProperty(eServiceType serviceType, string address, IType t)
        {
            meServiceType = serviceType;
            msAddress = address;
            moType = t;
        }

        #endregion Constructor

        public IType Type
        {
            get { return moType; }
        }

        public PropertyTypes PropertyType
        {
            get
            {
                // PEOPLE is also the result for any service not named below, so only Fax and Sms
                // give BINDABLE.
                PropertyTypes p = PropertyTypes.PEOPLE;
                if (meServiceType == eServiceType.Fax || meServiceType == eServiceType.Sms)
                    p = PropertyTypes.BINDABLE;
                else if (meServiceType == eServiceType.Email || meServiceType == eServiceType.Printer
                    || meServiceType == eServiceType.Web)
                    p = PropertyTypes.PEOPLE;
                return p;
            }
        }

        /// <summary>
        /// Phone numbers (the BINDABLE services, SMS and fax) are telephone properties; the others
        /// hold an e-mail like address.
        /// </summary>
        ePropertyType IContactProperty.PropertyType
        {
            get { return (PropertyType == PropertyTypes.BINDABLE) ? ePropertyType.Tel : ePropertyType.Email; }
        }

        /// <summary>
        /// Defaults to 0 until set. DisplayReference is derived from it each time it is read.
        /// </summary>
        public short ExportIndex
        {
            get { return mshIndex; }
            set { mshIndex = value; }
        }

        public eServiceType ServiceType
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
            get { return msGlobalKey; }
            set { msGlobalKey = value; }
        }

        public string DisplayReference
        {
            // Recomputed from the current export index on every read, through ExportManager.
            get { return ExportManager.ByteToHex(ExportManager.BuildDisplayReference(mshIndex, ExportManager.eDisplayRefType.NM_CONTACT)); }
        }
    }
}
