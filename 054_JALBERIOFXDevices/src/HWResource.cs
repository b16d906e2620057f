/*
 * An abstract, serializable hardware resource that holds a name, parameters and a resource type.
 * Subclasses supply the export ID and the baud-rate parameter. Id derives a short identifier from
 * the resource type.
 */
using System;
using System.Xml.Serialization;

using JALBERIO.Common.Services;
using JALBERIO.Common.Items;
using JALBERIO.Common.Resources;

namespace JALBERIO.FX.Devices
{
    /// <summary>
    /// Serializable Arm Resource
    /// </summary>
    [Serializable()]
    public abstract class HwResource : IHWResource
    {
        #region Fields
        /// <summary>
        /// The constructor sets these fields, and nothing here changes them afterwards because none
        /// of them has a setter.
        /// </summary>
        private string msName;
        private IParameters moParameters;
        private eResourceType meResType;
        #endregion

        public abstract float ExportID { get;}
        public abstract IParameter BoudRate { get; }

        /// <summary>
        /// Constructor
        /// </summary>
        public HwResource(string name, IParameters parameters, eResourceType resType)
        {
            msName = name;
            moParameters = parameters;
            meResType = resType;
        }

        #region IHWResource
        public string Id
        {
            get
            {
                string sId = "";
                // Only the two RS485 types produce an identifier: RS485_1 gives "F1" and RS485_0
                // gives "F0". Every other type returns an empty string rather than null.
                switch (meResType)
                {
                    case eResourceType.eRT_RS485_1:
                        {
                            sId = "F1";
                            break;
                        }
                    case eResourceType.eRT_RS485_0:
                        {
                            sId = "F0";
                            break;
                        }
                    default:
                        break;
                }
                return sId;
            }
        }
        
        public eResourceType Type
        {
            get { return meResType; }
        }

        public string Name
        {
            get { return msName; }
        }

        public IParameters Parameters
        {
            get { return moParameters; }
        }

        #endregion IHWResource
    }
}
