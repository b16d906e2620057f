using System;
using System.Collections.Generic;

using JALBERIO.Common.Items;

namespace JALBERIO.Common.Conditions
{
    /*
     * Every condition is fully constructed, but have no expression or unresolved references.
     * 
     * During each compile process, ALL conditions are re-evalutate. 
     * This implies that ALL conditions are REVALIDATED and for EVALUATE parameter list is REBUILT and clean up.
     * 
     * Each condition contains a reference to its dependents events.
     * 
     * A condition is FOUND if it CORRECT HOLD ALL its linkeds.
     * 
     * A condition is VALIDATED if it CORRECT HOLD ALL its linkeds and reference to its dependent events.
     * 
     */

    /// <summary>
    /// Represents a System Condition in C.A.P.S.
    /// </summary>
    public interface ICondition : IComparable
    {
        /// <summary>
        /// A string used to display the name of the condition.
        /// </summary>
        string Name
        {
            // Name is a lookup key for FindConditionByName, so changing it affects finding the
            // condition.
            get;
            set;
        }

        /// <summary>
        /// A string representation of the condition's description.
        /// </summary>
        string Description
        {
            get;
            set;
        }

        /// <summary>
        /// Contains all dependency linkages of a condition to events. This implies that
        /// one condition can be valid in an event but isn't in another
        /// </summary>
        IList<string> LinkedElementKeys
        {
            // Holds keys of the events that depend on this condition.
            get;
            set;
        }

        /// <summary>
        /// A string representation of the Condition's expression.
        /// </summary>
        string Expression
        {
            // Stored text may contain variable names or keys; IConditionEvaluator converts between
            // the two forms.
            get;
            set;
        }

        /// <summary>
        /// A list of variables used by the condition.
        /// </summary>
        IList<INetworkItem> Variables
        {
            // Network items referenced by the expression.
            get;
            set;
        }
    }
}
