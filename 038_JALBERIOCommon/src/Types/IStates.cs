using System;

using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Utilities.Generics;

namespace JALBERIO.Common.Types
{  
        /// <summary>
        /// Read-only, cloneable list of states, searchable by name or by value.
        /// </summary>
        public interface IStates : IReadOnlyList<IState>, ICloneable
        {
            /// <summary>
            /// Gets the state by name.
            /// </summary>
            /// <param name="name">The name.</param>
            /// <returns></returns>
            IState GetStateByName(String name);

            /// <summary>
            /// Gets the state by value.
            /// </summary>
            /// <param name="value">The id.</param>
            /// <returns></returns>
            IState GetStateByValue(Int32 value);
        }
  
}
