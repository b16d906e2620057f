/*
 * A serializable contact that holds a key, a name, a type and a list of properties, and finds a
 * property by service type through a Finder predicate. The key may be supplied later through
 * SetContactKey. The export state comes from an export index: the contact counts as exported
 * whenever that index is not -1.
 */
using JALBERIO.Common.AddressBook;
using System;
using System.Collections.Generic;
using JALBERIO.Common.Types;

namespace JALBERIO.FX.AddressBook
{
    [Serializable]
    public class Contact : IContact
    {
        private string msName;
        private string msKey;
        private short mshIndex;
        /// <summary>
        /// This is the caller's list itself, exposed through Properties, so changes to it on either
        /// side are shared.
        /// </summary>
        private List<IContactProperty> moProperties;
        private IType moType;

        public Contact(string strKey,string strName, List<IContactProperty> oContactProperties, IType oType)
        {
            msKey = strKey;
            msName = strName;
            moProperties = oContactProperties;
            moType = oType;
        }

        /// <summary>
        /// Leaves the key null until SetContactKey is called.
        /// </summary>
        public Contact(string strName, List<IContactProperty> oContactProperties, IType oType)
            : this(null,strName, oContactProperties, oType)
        {
        }

        public void SetContactKey(string key)
        {
            msKey = key;
        }
        public override string ToString()
        {
            return this.Name;
        }
        #region IContact Methods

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

        /// <summary>
        /// With an export index of 0, which the field holds until it is assigned, this returns
        /// true. Only -1 makes it false.
        /// </summary>
        public bool IsExported
        {
            get
            {
                if (this.ExportIndex != -1) return true;
                return false;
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

        /// <summary>
        /// Because the second argument is true, any code that uses this member fails to compile.
        /// </summary>
        [Obsolete("To Review.", true)]
        public string DisplayReference
        {
            get { return ""; }
        }


        public IList<IContactProperty> Properties
        {
            get { return moProperties; }
        }
        /// <summary>
        /// Returns the first property whose ServiceType matches, or null. This result drives the
        /// counts in AddressBook and the checks in Group.
        /// </summary>
        public IContactProperty GetProperty(JALBERIO.Common.Services.eServiceType seviceType)
        {
            Finder find = new Finder(seviceType);
            return moProperties.Find(find.PropertyWithSameKey);
        }

        #endregion

    }
}
