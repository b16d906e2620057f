using System;
using System.Collections.Generic;
using System.Linq;
using JALBERIO.Common.Items;
using JALBERIO.CommPro.Compatibility;
using JALBERIO.Common.Application.Compiler;

namespace JALBERIO.CommPro.Device.VMA
{
    internal class BoxFlowTestInfo : IBoxFlowTestInfo
    {
        private string _name = string.Empty;
        private string _id = string.Empty;
        private eBoxFlowTestMode _desc;
        private List<IBoxFlowTestItemInfo> _itemsInfo;

        internal BoxFlowTestInfo(string name, string id, eBoxFlowTestMode desc)
        {
            this._name = name;
            this._id = id;
            this._desc = desc;
        }

        internal List<IBoxFlowTestItemInfo> ItemsInfo
        {
            get { return this._itemsInfo; }
            set { this._itemsInfo = value; }
        }

        string IBoxFlowTestInfo.Name
        {
            get { return this._name; }
        }

        string IBoxFlowTestInfo.Id
        {
            get { return this._id; }
        }

        #region IBoxFlowTestInfo Members

        eBoxFlowTestMode IBoxFlowTestInfo.Description
        {
            get { return this._desc; }
        }

        List<IBoxFlowTestItemInfo> IBoxFlowTestInfo.ItemsInfo
        {
            get { return this._itemsInfo; }
        }

        #endregion
    }

    internal class BoxFlowTestItemInfo : IBoxFlowTestItemInfo
    {
        private string _typeId;
        private string _ref = string.Empty;
        private string _desc = string.Empty;
        private eDirection _dir = eDirection.Input;
        private bool _isPermanent;

        internal BoxFlowTestItemInfo(string reference, string description, string typeId, eDirection direction, 
                                      bool isPermanent)
        {
            this._ref = reference;
            this._desc = description;
            this._typeId = typeId;
            this._dir = direction;
            this._isPermanent = isPermanent;
        }

        string IBoxFlowTestItemInfo.Reference
        {
            get { return this._ref; }
        }

        string IBoxFlowTestItemInfo.Description
        {
            get { return this._desc; }
        }

        string IBoxFlowTestItemInfo.typeId
        {
            get { return this._typeId; }
        }

        eDirection IBoxFlowTestItemInfo.Direction
        {
            get { return this._dir; }
        }

        bool IBoxFlowTestItemInfo.IsPermanent
        {
            get { return this._isPermanent; }
        }
    }

    /// <summary>
    /// Defines methods and properties supported by the VMA compiler module.
    /// </summary>
    public class VMABoxFlowTestDecompiler : IVMABoxFlowTestDecompiler
    {
        public VMABoxFlowTestDecompiler()
        {
        }

        private List<IBoxFlowTestInfo> _decompile(byte[] stream)
        {
            List<IBoxFlowTestInfo> infoCompileList = new List<IBoxFlowTestInfo>();
            List<IBoxFlowTestItemInfo> itemCompileList = null;
            int count = 0;
            int objectsCount = 0;
            int itemsCount = 0;
            //retrieve the BoxFlowTest objects count
            objectsCount = _retriveData(stream, 0, count, 4, false)[3];
            count = count + 4;

            for (int i = 0; i < objectsCount; i++)
            {
                //retrieve the BoxFlowTest object compiling info byte stream
                infoCompileList.Add(_buildObjectCompilingInfo(_retriveData(stream, count, 0, 20, false)));
                //retrieve the item count from the BoxFlowTest byte stream
                itemsCount = BitConverter.ToInt16(this._retriveData(stream, count + 2, 0, 2, true), 0);
                count = count + 20;
                // A fresh list for each object keeps objects from sharing item lists.
                itemCompileList = new List<IBoxFlowTestItemInfo>();
                for (int j = 0; j < itemsCount; j++)
                {

                    //retrieve the BoxFlowTest item compiling info bytestream

                    itemCompileList.Add(this._buildItemCompilingInfo(this._retriveData(stream, count, 0, 24, false)));
                    count = count + 24;
                }
                ((BoxFlowTestInfo)infoCompileList[i]).ItemsInfo = itemCompileList;
                itemCompileList = null;

            }

            return infoCompileList;
        }

        private IBoxFlowTestInfo _buildObjectCompilingInfo(byte[] objStream)
        {
            // The name is always left empty; only the id and mode come from the record.
            string boxflowName = string.Empty;
            string id = string.Empty;
            id = BitConverter.ToInt16(this._retriveData(objStream, 0, 0, 2, true), 0).ToString();
            // The 16 bytes from offset 4 are reversed, so BitConverter reads bytes 18 and 19 as a
            // big-endian mode value. This method does not decode bytes 4 to 17.
            eBoxFlowTestMode mode = (eBoxFlowTestMode)BitConverter.ToInt16(this._retriveData(objStream, 4, 0, 16, true), 0);

            return new BoxFlowTestInfo(boxflowName, id, mode);
        }

        private IBoxFlowTestItemInfo _buildItemCompilingInfo(byte[] itmStream)
        {
            eDirection dir = eDirection.Input;
            bool permanent = false;
            string reference = string.Empty;
            string desc = string.Empty;
            string typeId = string.Empty;

            // Byte 0 packs flags: bits 0 and 1 give the direction and bit 2 the permanent flag, so
            // 0x05 means direction 1 and permanent.
            dir = (eDirection)(itmStream[0] & 0x03);

            permanent = Convert.ToBoolean((itmStream[0] & 0x04));
            // Bytes 2 and 3 are read big-endian and shown as four hex digits, so 0x12 then 0x34
            // becomes "1234". Bytes 6 and 7 give the type id in decimal.
            reference  = string.Format("{0:X4}", BitConverter.ToInt16(this._retriveData(itmStream, 2, 0, 2, true), 0));
            typeId = BitConverter.ToInt16(this._retriveData(itmStream, 6, 0, 2, true), 0).ToString();
            // The description field, bytes 8 to 23, is read in reverse and NUL characters are
            // dropped. For example, 'C', 'B', 'A' at bytes 21 to 23 with zeros before them give
            // "ABC".
            foreach (byte b in this._retriveData(itmStream, 8, 0, 16, true))
            {
                char ch = Convert.ToChar(b);
                if (ch != '\0')
                {
                    desc += ch.ToString();
                }
            }

            return new BoxFlowTestItemInfo(reference, desc,typeId, dir, permanent);
        }

        /// <summary>
        /// Copies len bytes from srcIndx into a new array at destIndx, optionally reversed. The
        /// copy throws when the source is too short, which is how a truncated stream surfaces.
        /// </summary>
        private byte[] _retriveData(byte[] srcArr, int srcIndx, int destIndx, int len, bool reverse)
        {
            byte[] destArr = new byte[len];
            Array.Copy(srcArr, srcIndx, destArr, destIndx, len);
            if (reverse)
            {
                Array.Reverse(destArr);
            }

            return destArr;
        }

        #region IVMADecompiler Members

        List<IBoxFlowTestInfo> IVMABoxFlowTestDecompiler.Decompile(byte[] stream)
        {
            return this._decompile(stream);
        }

        #endregion
    }
}
