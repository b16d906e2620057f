/*
 * Output that carries N2 object and attribute numbers and a polling mode. It has no writing mode,
 * so ProtocolCommand always reports InvalidProcolCommand, and RegNumber is the text of its own
 * type's N2NativeRegion.
 */
using System;

using JALBERIO.Common.Items;
using JALBERIO.Common.Objects;
using JALBERIO.Common.Resources;
using JALBERIO.Common.Types;

namespace JALBERIO.FX.Objects.Items
{
    [Serializable]
    public class RoomSensorOutput : Output, IN2ObjectItem 
    {
        private string _n2ObjNumber;
        private eN2PollMode _pollingMode;
        private string _attributeNumber;

        public RoomSensorOutput(string name, IType type, bool visible, string n2ObjNum, string attributeNum, eN2PollMode pollingMode)
            : base(name, type, visible)
        {
            _n2ObjNumber = n2ObjNum;
            _attributeNumber = attributeNum;
            _pollingMode = pollingMode;
        }

        #region IN2ObjectItem
        public string AttNumber
        {
            get { return _attributeNumber; }
        }

        public eN2PollMode Mode
        {
            get { return _pollingMode; }
        }

        public string ObjNumber
        {
            // The number is already a string, so ToString returns it unchanged; a null number
            // throws NullReferenceException here.
            get { return _n2ObjNumber.ToString(); }
        }

        public eN2ProtocolCommand ProtocolCommand
        {
            get { return eN2ProtocolCommand.InvalidProcolCommand; }
        }

        public string RegNumber
        {
            get { return Type.TypeInfo.N2NativeRegion.ToString(); }
        }
        #endregion
    }
}
