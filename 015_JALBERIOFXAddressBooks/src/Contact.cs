/*
 * Holds one address-book contact: its name, its key, its list of service properties and a type
 * object, plus an export index that drives IsExported and DisplayReference. The builder creates it
 * with name, properties and type, then sets the key. GetProperty looks up the first property of a
 * given service through Finder.
 */
using System;
using System.Collections.Generic;
using JALBERIO.Common.AddressBook;
using JALBERIO.Common.Services;
using JALBERIO.Common.Types;

namespace JALBERIO.FX.AddressBooks
{
    /// <summary>
    /// Specialized contact for FX type in the "private adressbook" situtaion
    /// </summary>
    [Serializable]
    public class Contact : IContact
    {
        //------------------------------------------------------------------------------
        #region Private members

        private string msName;
        private string msKey;
        private short mshIndex;
        private List<IContactProperty> moProperties;
        private IType moType;

        #endregion Private members

        //------------------------------------------------------------------------------
        #region Constructor

        public Contact(string name, IList<IContactProperty> properties, IType t)
        {
            msName = name;
            // The list is cast, not copied. The argument must be a List<IContactProperty> or the
            // cast throws, and later changes to that list show up in Properties.
            moProperties = (List<IContactProperty>)properties;
            moType = t;
        }

        #endregion Constructor

        //------------------------------------------------------------------------------
        #region Public methods

        public void SetContactKey(string key)
        {
            msKey = key;
        }

        public override string ToString()
        {
            return Name;
        }

        #endregion Public methods


        //------------------------------------------------------------------------------
        #region properties

        public IType Type
        {
            get { return moType; }
        }

        public string Name
        {
            get { return msName; }
        }

        public string Key
        {
            get { return msKey; }
        }

        public bool IsExported
        {
            get
            {
                // mshIndex starts at 0, so a new contact reports itself as exported until
                // ExportIndex is set to -1.
                if (ExportIndex != -1)
                    return true;
                return false;
            }
        }

        public short ExportIndex
        {
            get { return mshIndex; }
            set { mshIndex = value; }
        }

        /// <summary>
        /// Built by ExportManager from the export index with the contact reference kind, then
        /// turned into a string by ExportManager.ByteToHex.
        /// </summary>
        public string DisplayReference
        {
            //Always build Contact reference
            get { return ExportManager.ByteToHex(ExportManager.BuildDisplayReference(mshIndex, ExportManager.eDisplayRefType.NM_CONTACT)); }
        }

        public virtual IList<IContactProperty> Properties
        {
            get { return moProperties; }
        }

        #endregion properties

        /// <summary>
        /// Returns the first property whose ServiceType equals the argument, or null when none
        /// does. Because of this, AddressBook's counts add each contact at most once per service.
        /// </summary>
        public IContactProperty GetProperty(eServiceType seviceType)
        {
            Finder cFinder = new Finder(seviceType);
            return moProperties.Find(new Predicate<IContactProperty>(cFinder.PropertyWithSameKey));
        }
    }
}
