/*
 * Describes one VMA device by name, address and application id, and collects the box-flow test
 * objects built from raw streams for it. A new device starts marked to be tested and with an
 * Online network status. Each BuildBoxFlowTestObjects call decodes one stream and appends one test
 * object, so repeated calls accumulate objects rather than replacing them.
 */
using System;
using System.Collections.Generic;

using JALBERIO.CommPro.VMA.Interfaces;
using JALBERIO.CommPro.Device.VMA;

namespace JALBERIO.CommPro.VMA.ObjectModel
{
    public class FxVMADeviceData : IFxVMADeviceData
    {
        private string _name;
        private string _address;
        private string _applicationId;
        private bool _toBeTested;
        private List<IBoxFlowTestObject> _BoxFlowTestObjects;
        private eFxVMANetworkStatus _netStatusDuringTest;

        public FxVMADeviceData(string name, string address, string applicationId)
        {
            this._name = name;
            this._address = address;
            this._applicationId = applicationId;
            this._toBeTested = true;
            this._BoxFlowTestObjects = new List<IBoxFlowTestObject>();
            this._netStatusDuringTest = eFxVMANetworkStatus.Online;
        }

        #region IFxVMA Members
        public string Name
        {
            get
            {
                return this._name;
            }
        }

        public string Address
        {
            get
            {
                return this._address;
            }
        }

        public string ApplicationId
        {
            get
            {
                return this._applicationId;
            }
        }

        public void BuildBoxFlowTestObjects(byte[] stream)
        {
            IVMABoxFlowTestDecompiler decompiler = new VMABoxFlowTestDecompiler();
            IBoxFlowTestInfo boxFlowTestInfo = null;
            boxFlowTestInfo = decompiler.Decompile(stream)[0];
            BoxFlowTestObject boxFlowTest = new BoxFlowTestObject(boxFlowTestInfo);
            this._BoxFlowTestObjects.Add(boxFlowTest);
        }

        /// <summary>
        /// Exposes the live list itself, so callers can add or remove test objects directly.
        /// </summary>
        public IList<IBoxFlowTestObject> IBoxFlowTestObjects
        {
            get { return _BoxFlowTestObjects; }
        }

        public bool ToBeTested
        {
            get { return this._toBeTested; }
            set { this._toBeTested = value; }
        }

        /// <summary>
        /// Starts as Online; this class never changes it on its own, only through this setter.
        /// </summary>
        public eFxVMANetworkStatus NetStatusDuringTest
        {
            get { return _netStatusDuringTest; }
            set { _netStatusDuringTest = value; }
        }

        #endregion

    }
}
