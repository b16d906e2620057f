/*
 * PRN writer configured through write-only properties and run by Write, which returns a bool
 * result.
 */
using JALBERIO.Common.UoM;

namespace JALBERIO.Common.Network.N2
{
    public interface IPRNBuilder
    {
        string FileName 
        { set; }
        string DeviceGroup 
        { set; }
        string DeviceName 
        { set; }
        string OperatorName 
        { set; }
        string JobName 
        { set; }
        string ApplicationGroup 
        { set; }
        string ApplicationName 
        { set;  }
        eMeasureSystem MeasureSystem
        { set; } // No se parsea luego en el builder
        /// <summary>
        /// Write takes no arguments, so every property it needs must be set before calling it.
        /// </summary>
        bool Write();
    }
}
