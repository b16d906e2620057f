/*
 * Standard attribute with a minimum and maximum that also carries N2 addressing data: object and
 * attribute numbers, a protocol command for writes and a polling mode, all fixed at construction.
 * RegNumber comes from the attribute's own type, as the text of its N2NativeRegion.
 */
using System;
using JALBERIO.Common.Items;
using JALBERIO.Common.Resources;
using JALBERIO.Common.Types;
using JALBERIO.Utilities.Generics;
using JALBERIO.Common.Objects;

namespace JALBERIO.FX.Objects.Items
{
    [Serializable]
    public class RoomSensorAttribute : StandardAttribute, IN2ObjectItem 
    {
        private string _n2ObjNumber;
        private string _attributeNumber;

        private eN2ProtocolCommand _writingMode;
        private eN2PollMode _pollingMode;

        /// <summary>
        /// Uses the base constructor that sets explicit bounds, so Min and Max return the min and
        /// max given here.
        /// </summary>
        public RoomSensorAttribute(string name, IType type, bool visible, IFwInfo fwInfo, float min, float max, string n2ObjNum, string attributeNum, eN2ProtocolCommand writingMode, eN2PollMode pollingMode)
            : base(name, type, visible, fwInfo, min, max)
        {
            _n2ObjNumber = n2ObjNum;
            _attributeNumber = attributeNum;
            _writingMode = writingMode;
            _pollingMode = pollingMode;
        }

        #region IN2ObjectItem Members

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
            get { return _n2ObjNumber; }
        }

        public eN2ProtocolCommand ProtocolCommand
        {
            get { return _writingMode; }
        }

        public string RegNumber
        {
            get { return Type.TypeInfo.N2NativeRegion.ToString(); }
        }

        #endregion
    }
}
