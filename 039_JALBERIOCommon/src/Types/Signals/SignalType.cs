/*
 * Abstract base for signal types. It registers the ID with AbstractType under the name
 * "SignalType", keeps a firmware byte and a direction, and leaves serialization, value creation
 * and defaults to subclasses.
 */
using System;
using System.IO;

namespace JALBERIO.Common.Types.Signals
{
    [Serializable]
    public abstract class SignalType : AbstractType
    {
        eDirection meDirection;
        byte mbtFwID;

        public SignalType(string sID) :
            base(sID, "SignalType")
        {
            // The single-argument form leaves FwID at 0 and the direction Configurable; the
            // three-argument form chains here and then overwrites both.
            meDirection = eDirection.Configurable;
        }

        public SignalType(string sID, byte fwID, eDirection dir) :
            this(sID)
        {
            mbtFwID = fwID;
            meDirection = dir;
        }

        public override abstract void Serialize(Stream outputStream, IValue val, SerializedFormat mode);

        public override abstract IValue Deserialize(Stream inputStream, SerializedFormat mode);

        public eDirection Direction
        {
            get { return meDirection; }
        }

        public byte FwID
        {
            get { return mbtFwID; }
        }

        protected internal override abstract IValue create(object parms);
        protected internal override abstract IValue pGetDefault();
    }
}
