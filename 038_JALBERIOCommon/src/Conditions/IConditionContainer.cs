using System.Collections.Generic;

using JALBERIO.Common.Items;

namespace JALBERIO.Common.Conditions
{
    /// <summary>
    /// Represents a container of all System Conditions in a CAPS project.
    /// </summary>
    public interface IConditionContainer
    {
        /// <summary>
        /// A list of all System Conditions in a CAPS project.
        /// </summary>
        IList<ICondition> Conditions
        {
            // Settable, so the whole list may be replaced.
            get;
            set;
        }

        /// <summary>
        /// Search a condition by name in the container.
        /// </summary>
        /// <param name="name">The name of the condition that you are looking for in the container.</param>
        /// <returns>true if was found, otherwise false.</returns>
        bool FindConditionByName(string name);

        /// <summary>
        /// Search a condition by key in the container.
        /// </summary>
        /// <param name="key">The key of the condition that you are looking for in the container.</param>
        /// <returns>true if was found, otherwise false.</returns>
        bool FindConditionByKey(string key);

        /// <summary>
        /// Search a variable by key in all conditions that are in the container.
        /// </summary>
        /// <param name="item">The variable that you are looking for in the container.</param>
        /// <returns>true if was found, otherwise false.</returns>
        bool FindConditionByKey(INetworkItem item);

        /// <summary>
        /// Search conditions in which are used the specified variable.
        /// </summary>
        /// <param name="key">The key of variable that you are looking for in the container.</param>
        /// <returns>Specified list.</returns>
        IList<ICondition> GetConditionsByKey(string key);
    }
}
