using System;
using JALBERIO.Utilities.Generics;

namespace JALBERIO.Common.Types
{
   /// <summary>
   /// A state that also pairs an int value with a name.
   /// </summary>
   public interface IAttributeState : IState, INameValueCouple<int, string>
    {
        #region Data

        #region Properties

        /// <summary>
        /// Type identifiers held as strings.
        /// </summary>
        String TypeID { get; }
        String DifferentialTypeID { get; }

        /// <remarks> Bit4 determines if a device should show hh:mm:ss.x (ss.x in on program :prog x xx ) </remarks>
        /// <remarks> Bit3 determines if a device should be disabled (e.g. programs 8 – 36 in HV) </remarks>
        /// <remarks> Bit2 specifies daily or weekly schedules </remarks>
        /// <remarks> Bit1 specifies free or fixed programs (and allows a push on DYNAMO) </remarks>
        /// <remarks> Bit0 specifies additional range of enumeration values (like INVALID) </remarks>
        Byte RawValue { get; }
        /// <summary>
        /// Position of the state, held as a byte.
        /// </summary>
        Byte Index { get; }

        #endregion

        #endregion
    }
   
}
