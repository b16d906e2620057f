using JALBERIO.Common.Items;
using JALBERIO.Utilities.Attributes;
using JALBERIO.Utilities.Collections.Generics;    // for IReadOnlyList<T>

namespace JALBERIO.Common.Conditions
{
    /// <summary>
    /// Single entry point for creating conditions, containers and evaluators.
    /// </summary>
    [Factory]
    public interface IConditionFactory
    {
        /// <summary>
        /// Creates a new condition container.
        /// </summary>
        /// <returns></returns>
        IConditionContainer CreateConditionContainer();

        /// <summary>
        /// Creates a new empty condition.
        /// </summary>
        /// <returns></returns>
        ICondition CreateCondition();

        /// <summary>
        /// Creates a new condition.
        /// </summary>
        /// <param name="name">The name of new condition.</param>
        ICondition CreateCondition(string name);

        /// <summary>
        /// Returns a instance of a condition evaluator.
        /// </summary>
        /// <returns></returns>
        IConditionEvaluator CreateEvaluator();

        /// <summary>
        /// Returns a instance of a ConditionListEvaluator.
        /// </summary>
        /// <returns></returns>
        IConditionListEvaluator CreatorConditionListEvaluator(IConditionContainer oConditionContainer, IReadOnlyList<INetworkItem> permanentItems);
    }
}
