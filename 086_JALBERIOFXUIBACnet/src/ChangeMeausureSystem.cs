using JALBERIO.Common.UoM;

namespace JALBERIO.FX.UI.BACnet
{
    /// <summary>
    /// A delegate that is implemented by all the methods that handle the ChangeMeausureSystem event, that is raised when a user change the unit of measure.
    /// </summary>
    public delegate void ChangeMeausureSystem(MeasureSystem measureSystem);
}
