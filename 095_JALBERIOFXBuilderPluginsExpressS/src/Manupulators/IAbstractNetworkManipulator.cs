/*
 * Declares the combinable eManipulationModes flags and, in a second namespace, a MemorySpace
 * struct of three Int32 fields.
 */
using System;

namespace JALBERIO.FXBuilder.Plugins.Express.Server.Manupulators
{
    /// <summary>
    /// Powers of two let modes combine, for example Bypass | RemoveIfNotConnected gives 5; None is
    /// 0.
    /// </summary>
    [Flags]
    public enum eManipulationModes
    {
        None = 0,
        Bypass = 1,
        ReconnectOnly = 2,
        RemoveIfNotConnected = 4,
    }
}

namespace JALBERIO.FXBuilder.Plugins.Express.Server.IOM
{
    public struct MemorySpace
    {
        public Int32 CDB;
        public Int32 DDB;
        public Int32 SDB;
    }
}
