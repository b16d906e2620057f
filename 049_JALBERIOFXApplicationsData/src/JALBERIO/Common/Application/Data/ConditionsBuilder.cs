/*
 * Builds a container of conditions. Each added condition gets its expression, its linked keys, and
 * the network items its expression refers to, matched by key against the network profile of a
 * builder reached through QueryInterface. Both constructors get the condition factory and an
 * evaluator from it. AddIConditionContainer must run before AddCondition, which adds to the
 * container it creates, and GetResult returns that container, or null if none was created.
 */
using System.Collections.Generic;
using JALBERIO.BACnet.Core;
using JALBERIO.Common.Conditions;
using JALBERIO.Common.Items;
using JALBERIO.Common.Network;
using JALBERIO.FX.Applications.Data;
using JALBERIO.FX.Common;
using JALBERIO.Utilities.Collections.Generics;


namespace JALBERIO.Common.Application.Data
{
    internal class ConditionsBuilder : UnknownBuilder, IConditionsBuilder
    {
        private IConditionContainer _conditionContainer;
        private IConditionFactory _condFactory;
        private IConditionEvaluator _evaluator;

        public ConditionsBuilder()
        {
            _init();
        }

        public ConditionsBuilder(ICompositeBuilder oCompositeBuilder)
            : base(oCompositeBuilder)
        {
            _init();
        }

        public void AddIConditionContainer()
        {
            _conditionContainer = _condFactory.CreateConditionContainer();
        }

        /// <summary>
        /// The variable keys come from the expression assigned on the condition just before, so the
        /// expression must be set before extraction.
        /// </summary>
        public void AddCondition(string name, string expression, IList<string> keys)
        {
            ICondition condition = _condFactory.CreateCondition(name);
            condition.Expression = expression;
            condition.LinkedElementKeys = keys;

            List<string> varKeys = _evaluator.ExtractVariableKeys(condition.Expression);
            INetworkProfile netProfile = _getNetworkProfile();
            condition.Variables = _findNetworkItemsByKey(varKeys, netProfile.NetworkItems);

            _conditionContainer.Conditions.Add(condition);
        }

        public IConditionContainer GetResult()
        {
            return _conditionContainer;
        }

        #region Private methods

        private void _init()
        {
            _condFactory = FactoryRepository.GetFactory<IConditionFactory>();
            _evaluator = _condFactory.CreateEvaluator();
        }

        /// <summary>
        /// Returns null when the query finds no network profile builder; otherwise returns that
        /// builder's current result.
        /// </summary>
        private INetworkProfile _getNetworkProfile()
        {
            INetworkProfile profile = null;
            IUnknownBuilder @this = this;
            INetworkProfileBuilder ionnProfBuilder = @this.QueryInterface<INetworkProfileBuilder>();
            if (ionnProfBuilder != null)
            {
                profile = ionnProfBuilder.GetResult();
            }
            return profile;
        }

        /// <summary>
        /// Keeps the order of varKeys, skips keys with no matching item and repeats items for
        /// repeated keys: keys "a","x","a" against items a,b give a,a.
        /// </summary>
        public IList<INetworkItem> _findNetworkItemsByKey(IList<string> varKeys, JALBERIO.Utilities.Collections.Generics.IReadOnlyList<INetworkItem> networkItems)
        {
            var result = new List<INetworkItem>(varKeys.Count);
            foreach (var key in varKeys)
            {
                INetworkItem item = networkItems.Find(p => p.Key == key);
                if (item != null)
                {
                    result.Add(item);
                }
            }
            return result;
        }

        #endregion
    }
}
