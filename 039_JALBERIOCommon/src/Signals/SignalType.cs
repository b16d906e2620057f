using System;
using System.IO;
using JALBERIO.Common.Devices;

using JALBERIO.Common.Types;

namespace JALBERIO.Common.Signals
{
    /// <summary>
    /// This class represents a signal type. 
    /// </summary>
    [Serializable]
    public abstract class SignalType : AbstractType, ISignalType
    {
        /// <summary>
        /// Stays Unspecified when built with the single-argument constructor.
        /// </summary>
        private eChannelDirection meDirection;
        /// <summary>
        /// Defaults to 0 when no firmware ID is given.
        /// </summary>
        private byte mbtFwID;

        #region Properties
        /// <summary>
        /// The signal as IOChannel signal types.
        /// </summary>
        public abstract eChannelType ChannelType { get; }
        
        /// <summary>
        /// The name of the signal type.
        /// </summary>
        public abstract string SignalName { get; }
       
        #endregion

        #region Ctors

        /// <summary>
        /// Initializes a new instance of the SignalType calss.
        /// </summary>
        /// <param name="sID">The ID of the type</param>
        public SignalType(string sID)
            : base(sID, "SignalType")
        {
            // Set explicitly so a direction is defined even when only the ID is known; the
            // three-argument constructor overwrites it.
            this.meDirection = eChannelDirection.Unspecified;
        }

        /// <summary>
        /// Initializes a new instance of the SignalType class.
        /// </summary>
        /// <param name="sID">The unique type ID</param>
        /// <param name="fwID">The FW id for the signal type</param>
        /// <param name="dir">The channel direction.</param>
        public SignalType(string sID, byte fwID, eChannelDirection dir)
            : this(sID) 
        {
            // Runs after this(sID), so these values replace the defaults that constructor set.
            this.mbtFwID = fwID;
            this.meDirection = dir;
        }

        #endregion

        #region ITypeMembers

        #region Methods

        /// <see cref="IType.Serialize"/>
        public abstract override void Serialize(Stream outputStream, IValue val, eSerializedFormat mode);
        
        /// <see cref="IType.Deserialize"/>
        public abstract override IValue Deserialize(Stream inputStream, eSerializedFormat mode);

        /// <see cref="AbstractType.create"/>
        protected internal override abstract IValue create(Object parms);
        /// <summary>
        /// Derived signal types must supply their own default value, along with create and both
        /// serialization methods.
        /// </summary>
        protected internal override abstract IValue DoCreateDefaultValue();

        #endregion
       
        #endregion

        #region Public Members
        
        /// <see cref="ISignalType.Direction"/>
        public eChannelDirection Direction
        {
            get { return this.meDirection; }
        }

        /// <see cref="ISignalType.FwID"/>
        public byte FwID
        {
            get { return this.mbtFwID; }
        }
        #endregion
    }
}
