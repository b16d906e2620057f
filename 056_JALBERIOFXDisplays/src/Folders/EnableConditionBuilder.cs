using System;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Folders;
using JALBERIO.Common.Items;

namespace JALBERIO.FX.Displays.Folders
{
    /// <summary>
    /// Creates the enabling conditions of a display application, named "Condition_n" with the next
    /// free index, and with no state selected.
    /// </summary>
    [Serializable]
    public class EnableConditionBuilder : IEnableConditionBuilder
    {
        private const string CONDITION_NAME = "Condition_";
        private DisplayApplication _dispApp;

        internal EnableConditionBuilder(IDisplayApplication displayApp)
        {
            _dispApp = (DisplayApplication)displayApp;
        }

        [Obsolete("Deprecated. Please use CreateEnableCondition(IApplicationItem) instead")]
        public IEnableCondition CreateEnableCondition()
        {
            return CreateEnableCondition(null);
        }

        public IEnableCondition CreateEnableCondition(IApplicationItem cp)
        {
            return new EnableCondition(CONDITION_NAME + _dispApp.NextEnableConditionIndex, cp, _dispApp);
        }
    }
}
