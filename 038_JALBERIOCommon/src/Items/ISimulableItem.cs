using JALBERIO.Common.Types;

namespace JALBERIO.Common.Items
{
    /// <summary>
    /// Simulable Item interface
    /// </summary>
    public interface ISimulableItem
    {
        /// <summary>
        /// Return the simulator context of the Item
        /// </summary>
        ISimulableContext GetFWContext();

        /// <summary>
        /// Return the TypeInfo of the Item
        /// </summary>
        /// <returns></returns>
        IType GetTypeInfo();

        /// <summary>
        /// Return the Value of the simulated Item
        /// </summary>
        /// <returns></returns>
        IValue GetValue();
    }
}
