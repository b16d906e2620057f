/*
 * Pairs a read-only controller with a settable compatibility state; IServicesManager checks lists
 * of these against an application file.
 */
using JALBERIO.CommPro.Compatibility;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;

namespace JALBERIO.FXCommProBacNet.Engine.Services
{
    public interface IControllerCompatibilityState
    {
        IController Controller
        {
            get;
        }

        AppCompatibleState State
        {
            get;
            set;
        }
    }
}
