/*
 * Holds a device template: name, category and description go to BaseDevice, and the firmware
 * versions, channel names and product names given at construction are exposed read-only. The
 * second constructor turns a plain list of version codes into FwVersion objects and leaves
 * channels and products null. Templates sort by Name through CompareTo.
 */
using System;
using System.Collections.Generic;
using JALBERIO.Common.Devices;

namespace JALBERIO.FX.Devices
{
    public class DeviceTemplate : BaseDevice, IDeviceTemplate , IComparable
    {
        IEnumerable<IFwVersion> m_FWVersions;

        IEnumerable<string> m_Channels;
        IEnumerable<string> m_Products;
        /// <summary>
        /// The collections are kept as the references passed in, with no check, so a null argument
        /// makes the matching property return null.
        /// </summary>
        public DeviceTemplate(string name, string Category, string Description,  IEnumerable<IFwVersion> FWVersions,IEnumerable<string> oChannels ,IEnumerable<string> oProducts)
            :base(name,Category,Description)
        {
            m_FWVersions = FWVersions;
            m_Channels = oChannels;
            m_Products = oProducts;
        }

        /// <summary>
        /// Template listing only the codes of its firmware versions, as the XML builder of the VB
        /// tools reads them.
        /// </summary>
        public DeviceTemplate(string name, string Category, System.Collections.IEnumerable FWVersionCodes)
            : this(name, Category, "", pGetFwVersions(FWVersionCodes), null, null)
        {
        }

        /// <summary>
        /// Each element is cast to string by the foreach, so a non-string code throws
        /// InvalidCastException. Each version gets "Unknown" as its second argument, and an empty
        /// input gives an empty list.
        /// </summary>
        private static IEnumerable<IFwVersion> pGetFwVersions(System.Collections.IEnumerable codes)
        {
            List<IFwVersion> versions = new List<IFwVersion>();
            foreach (string code in codes)
                versions.Add(new FwVersion(code, "Unknown"));
            return versions;
        }

        public IEnumerable<IFwVersion> SupportedFWVersions
        {
            get
            {
                return m_FWVersions;
            }
        }

        public string Name1
        {
            get
            {
                return base.Name;
            }
        }

        public IEnumerable<string> Channels
        {
            get 
            {
                return m_Channels;
            }
        }

        public string Family
        {
            get 
            {
                return base.Category;
            }
        }


        public IEnumerable<string> Products
        {
            get
            {
                return m_Products ;
            }
        }


        public int CompareTo(object obj)
        {
            // Uses string.CompareTo on the names. If obj is not an IDeviceTemplate the cast throws
            // InvalidCastException, and a null obj or a null Name throws NullReferenceException.
            return Name.CompareTo(((IDeviceTemplate)obj).Name);
        }
    }
}
