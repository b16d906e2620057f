using System.Collections.Generic;
using System.Collections.ObjectModel;
using JALBERIO.Common.Items;
using JALBERIO.FXCommProN2.Client;

namespace JALBERIO.FxCommProN2.FxVMAPlugin.ObjectModel
{
    /// <summary>
    /// An FX VMA controller of the wizard, with its Box Flow test objects.
    /// </summary>
    public interface IFxVMADeviceData
    {
        IFxDevice IN2Device { get; }
        void BuildBoxFlowTestObjects(byte[] stream);
        IList<IBoxFlowTestObject> IBoxFlowTestObjects { get; }
        bool ToBeTested { get; set; }
        NetworkStatus NetStatusDuringTest { get; set; }
    }

    /// <summary>
    /// A custom record of the VMA application, with its reference (the record ID).
    /// </summary>
    public interface IFxCustomNetworkItem
    {
        IItem Item { get; }
        bool IsPermanent { get; }
        string Reference { get; }
    }

    /// <summary>
    /// The Box Flow test object of a VMA application: its input and output records.
    /// </summary>
    public interface IBoxFlowTestObject
    {
        IList<IFxCustomNetworkItem> Inputs { get; }
        IList<IFxCustomNetworkItem> Outputs { get; }
        IFxCustomNetworkItem this[eBoxFlowTestItem id] { get; }
        IBoxFlowTestParams BoxFlowTestParams { get; set; }
        IBoxFlowTestResults BoxFlowTestResult { get; }
    }

    public interface IBoxFlowTestParams
    {
        ActuatorStartingMode StartingMode { get; set; }
        float TestStrokeTime { get; set; }
        int TestSteps { get; set; }
        TestHysteresis TestHysteresis { get; set; }
        int SettlingTime { get; set; }
        decimal RatedBoxFlow { get; set; }
        decimal EffStrokeTime { get; set; }
    }

    public interface IBoxFlowTestResults
    {
        ReadOnlyCollection<TestSample> TestSamples { get; }
        BoxFlowTestStatus TestStatus { get; set; }
        BoxFlowTestErrorSummary TestErrorSummary { get; set; }
        IBoxFlowTestParams TestParams { get; }
        void SetRawTestResults(byte[] b);
    }

    /// <summary>
    /// Hysteresis of the test: one way (opening only) or both ways.
    /// </summary>
    public enum TestHysteresis
    {
        eOneWay = 0,
        eTwoWays = 1,

    }

    /// <summary>
    /// Position the actuator starts the test from.
    /// </summary>
    public enum ActuatorStartingMode
    {
        Open = 0,
        Close = 1,

    }

    public enum BoxFlowTestStatus
    {
        eNoTestData = 0,
        eAtSetpoint = 1,
        eBypassedHysteresisValue = 2,
        eRetest = 3
    }

    /// <summary>
    /// Fields of the Box Flow test record, in the order the device writes them.
    /// </summary>
    public enum eN2BoxFlowTestFile
    {
        eTimeStamp,
        eBoxFlowTestIndex,
        eTestSteps,
        eHisteresis,
        eStartingMode,
        eStrokeTime,
        eTestStatus,
        eErrorSummary,
        eRatedBoxFlow,
        eDataSize,
        eDataTest
    }

    /// <summary>
    /// Items of the Box Flow test object.
    /// </summary>
    public enum eBoxFlowTestItem
    {
        eTestEnable,
        eStartingMode,
        eStepsRequired,
        eTestStrokeTime,
        eTestHysteresis,
        eTestStatus,
        eErrorSummary,
        eSettlingTime,
        eRatedBoxFlow
    }
}

namespace JALBERIO.FxCommProN2.FxVMAPlugin
{
    public enum PageResult : int { eBack = 0, eNext = 1, eCancel = 2, eFinish = 3, eResult = 4 }

    /// <summary>
    /// What the wizard reads from the devices: the test parameters or the last result.
    /// </summary>
    public enum eReadType
    {
        eParameters,
        eLastResult
    }

    /// <summary>
    /// Step of the reading of the devices.
    /// </summary>
    public enum eReadStep
    {
        eReadTestTable,
        eReadLastResult
    }

    /// <summary>
    /// Page of the wizard.
    /// </summary>
    public enum eWIZARDSTATUS
    {
        eNetwork,
        eReadParameters,
        eStartMode,
        eTestParameters,
        eTesting,
        eResults
    }

    /// <summary>
    /// A device the wizard could not work with, and why.
    /// </summary>
    public class ErrorMessage
    {
        public string address;
        public string mess;
    }
}

namespace JALBERIO.FxCommProN2.FxVMAPlugin.Data
{
    /// <summary>
    /// Outcome of the start of a Box Flow test on one device.
    /// </summary>
    public enum TestStartProcedureReport
    {
        Success,
        ErrorWritingTestPars,
        ErrorStartingTest
    }

    /// <summary>
    /// Records of the FX VMA Box Flow test: the interface record, the options record and the test
    /// data record.
    /// </summary>
    public enum eOptionObjectTypes : ushort
    {
        eBfInterface = 0xB001,
        eBfOptions = 0xB002,
        eRecordBoxFlowTestData = 0xB003
    }
}
