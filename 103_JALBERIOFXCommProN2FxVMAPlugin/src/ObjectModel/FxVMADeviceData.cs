/*
 * Pairs one N2 field device with its box-flow test objects and two test-run flags: whether it
 * takes part (default true) and the network status seen during the test (default Online). The
 * procedures use these flags to skip devices, and they work only on the first test object in the
 * list.
 */
using System.Collections.Generic;
using JALBERIO.CommPro.Device.VMA;
using JALBERIO.FXCommProN2.Client;


namespace JALBERIO.FxCommProN2.FxVMAPlugin.ObjectModel
{
    internal class FxVMADeviceData : IFxVMADeviceData
    {
        private IFxDevice _IN2Device;
        private bool _toBeTested;
        private List<IBoxFlowTestObject> _BoxFlowTestObjects;
        private NetworkStatus _netStatusDuringTest;

        public FxVMADeviceData(IFxDevice IN2Device)
        {
            _IN2Device = IN2Device;
            _toBeTested = true;
            _BoxFlowTestObjects = new List<IBoxFlowTestObject>();
            _netStatusDuringTest = NetworkStatus.Online;
        }

        /// <summary>
        /// Each call turns the stream into a list of test infos, wraps only element [0] and appends
        /// it. Repeated calls therefore add further objects instead of replacing the first one.
        /// </summary>
        public void BuildBoxFlowTestObjects(byte[] stream)
        {
            IVMABoxFlowTestDecompiler dec = new VMABoxFlowTestDecompiler();
            IBoxFlowTestInfo info = null;
            info = dec.Decompile(stream)[0];
            BoxFlowTestObject tmpBoxTestObj = new BoxFlowTestObject(info);
            _BoxFlowTestObjects.Add(tmpBoxTestObj);
        }

        public IList<IBoxFlowTestObject> IBoxFlowTestObjects
        {
            get { return _BoxFlowTestObjects; }
        }

        public IFxDevice IN2Device
        {
            get { return _IN2Device; }
        }

        public bool ToBeTested
        {
            get { return _toBeTested; }
            set { _toBeTested = value; }
        }

        public NetworkStatus NetStatusDuringTest
        {
            get { return _netStatusDuringTest; }
            set { _netStatusDuringTest = value; }
        }

    }
}
