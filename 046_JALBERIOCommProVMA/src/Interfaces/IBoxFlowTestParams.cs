/*
 * Holds the settings of one box flow test; the start mode form sets StartingMode here and on the
 * matching device input, 0 for Open and 1 for Close.
 */
namespace JALBERIO.CommPro.VMA.Interfaces
{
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
}
