namespace JALBERIO.CommPro.VMA.Interfaces
{
    /// <summary>
    /// Which read the wait form runs: the test parameters, or the last test results.
    /// </summary>
    public enum eReadType
    {
        eParameters,
        eLastResult
    }

    /// <summary>
    /// Direction of the box flow test; the device keeps it as 0 (one way) or 1 (both ways).
    /// </summary>
    public enum TestHysteresis
    {
        eOneWay = 0,
        eBidirectionalTest = 1,
    }

    /// <summary>
    /// Position the actuator starts the test from; the device keeps it as 0 (open) or 1 (close).
    /// </summary>
    public enum ActuatorStartingMode
    {
        Open = 0,
        Close = 1,
    }

    /// <summary>
    /// Status byte of a box flow test record.
    /// </summary>
    public enum BoxFlowTestStatus
    {
        eNoTestData = 0,
        eAtSetpoint = 1,
        eBypassedHysteresisValue = 2,
        eRetest = 3
    }

    /// <summary>
    /// Field of the box flow test record a decoding error refers to.
    /// </summary>
    public enum eBoxFlowTestFile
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
    /// Size in bytes of a field of the box flow test record.
    /// </summary>
    public enum BytesPerField
    {
        eByte = 1,
        eWord = 2,
        eFloat = 4
    }

    /// <summary>
    /// Box flow test points of a VMA, by the description the device's test table gives them.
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
        eRatedBoxFlow,
    }

    /// <summary>
    /// Whether a VMA answered while the test ran.
    /// </summary>
    public enum eFxVMANetworkStatus
    {
        Online,
        BACnetOffline,
        NetError,
    }
}
