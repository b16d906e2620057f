/*
 * Builds the condition objects and evaluators used by the application, handing out concrete
 * implementations behind their interfaces. Each call returns a new instance; none is cached or
 * shared.
 */
using System;
using JALBERIO.Common.Conditions;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Common.Items;

namespace JALBERIO.FX.Application.Data
{
    /// <summary>
    /// Concrete condition factory class
    /// </summary>
    public class ConditionFactory : IConditionFactory
    {
        public IConditionContainer CreateConditionContainer()
        {
            return new ConditionContainer();
        }

        public ICondition CreateCondition()
        {
            return new Condition();
        }

        public ICondition CreateCondition(String name)
        {
            // The one name is passed as both constructor arguments.
            return new Condition(name, name);
        }

        public IConditionEvaluator CreateEvaluator()
        {
            return new ConditionEvaluator();
        }

        /// <summary>
        /// The list evaluator compiles every condition in the container inside its constructor, so
        /// this call throws InvalidOperationException when any of them fails to compile.
        /// </summary>
        public IConditionListEvaluator CreatorConditionListEvaluator(IConditionContainer oConditionContainer, IReadOnlyList<INetworkItem> permanentItems)
        {
            return new ConditionListEvaluator( oConditionContainer, permanentItems );
        }
    }
}
