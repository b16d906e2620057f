/*
 * Holds the input to one compile run: an area version byte, the list of BACnet objects and the
 * list of services. The constructor creates both lists empty, and setters can replace either of
 * them. AreaVersion cannot change after construction.
 */
using System.Collections.Generic;
using JALBERIO.FX.Compilers.BACnet.Interfaces;

namespace JALBERIO.FX.Compilers.BACnet
{
    public class BACnetCompilerInfo : IBACnetCompilerInfo
    {
        private byte _AreaVersion = 0;
        private List<IBACnetCompilerObj> _BACnetObjects = null;
        private List<IBACnetCompilerService> _Services = null;

        /// <summary>
        /// Both lists start empty rather than null, so callers can add to them straight away. A
        /// setter can later swap either list for another instance, or for null.
        /// </summary>
        public BACnetCompilerInfo(byte AreaVersion)
        {
            _AreaVersion = AreaVersion;
            _Services = null;
            _BACnetObjects = new List<IBACnetCompilerObj>();
            _Services = new List<IBACnetCompilerService>();
        }

        public byte AreaVersion
        {
            get
            {
                return _AreaVersion;
            }
        }

        public System.Collections.Generic.List<IBACnetCompilerService> Services
        {
            get
            {
                return _Services;
            }
            set
            {
                _Services = value;
            }
        }

        public List<IBACnetCompilerObj> BACnetObjects
        {
            get
            {
                return _BACnetObjects;
            }
            set
            {
                _BACnetObjects = value;
            }
        }
    }
}
