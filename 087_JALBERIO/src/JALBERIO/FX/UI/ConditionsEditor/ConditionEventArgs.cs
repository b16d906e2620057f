/*
 * Event data that carries the single ICondition an editor event refers to.
 */
using JALBERIO.FX.Application.Data;
using System;
using JALBERIO.Common.Conditions;

namespace JALBERIO.FX.UI.ConditionsEditor
{
    public class ConditionEventArgs : EventArgs
    {
        #region Fields
        private ICondition mCondition;
        #endregion
        #region Public Methods
        /// <summary>
        /// C'tor
        /// </summary>
        public ConditionEventArgs(ICondition condition)
        {
            mCondition = condition;
        }

        #endregion

        #region Properties

        /// <summary>
        /// Read-only, so every handler of one event sees the same condition reference that was
        /// passed to the constructor.
        /// </summary>
        public ICondition Condition
        {
            get { return mCondition; }
        } 
        #endregion
    }
}
