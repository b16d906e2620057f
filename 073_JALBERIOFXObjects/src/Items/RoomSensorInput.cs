/*
 * Input that carries N2 addressing data (object and attribute numbers, protocol command and
 * polling mode), all fixed at construction. Unlike the attribute and output variants, its
 * RegNumber comes from the type of the connected source item rather than from its own type.
 */
using System;
using JALBERIO.Common.Items;
using JALBERIO.Common.Resources;
using JALBERIO.Common.Objects;


namespace JALBERIO.FX.Objects.Items
{
    [Serializable()]
    public class RoomSensorInput : Input, IN2ObjectItem
    {
        private string _n2ObjNumber;
        private eN2ProtocolCommand _writingMode;
        private eN2PollMode _pollingMode;
        private string _attributeNumber;

        public RoomSensorInput(string name, bool visible, String compList, bool mandatory, IFwInfo fwInfo, bool typeDep, string n2ObjNum, string attributeNum, eN2ProtocolCommand writingMode, eN2PollMode pollingMode)
            : base(name, visible, compList, mandatory, fwInfo, typeDep)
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
            get
            {
                // Stays -1 when there is no source or the source has no type, so an unconnected
                // input reports "-1".
                int reg = -1;

                if (Source != null)
                {
                    // The source must be an IApplicationItem; otherwise appItem is null and the
                    // Type access below throws.
                    IApplicationItem appItem = Source as IApplicationItem;

                    if (appItem.Type != null)
                    {
                        reg = appItem.Type.TypeInfo.N2NativeRegion;
                    }
                }

                return reg.ToString();
            }
        }

        #endregion
    }
}
