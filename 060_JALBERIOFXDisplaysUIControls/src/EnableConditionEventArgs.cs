/*
 * Carries the data of a command event about one enable condition: the condition the command acts
 * on, an optional new name, a target condition that a handler may set after construction, and a
 * Cancel flag that a handler can set so the raiser can read it back.
 */
using JALBERIO.Common.Displays.Folders;
using System;

namespace JALBERIO.FX.Displays.UI.Controls
{
    /// <summary>
    /// Datos que serán devueltos en un evento de CommandType, por ejemplo en el evento de pinchar el boton derecho sobre un enabledcondition
    /// </summary>
    public class EnableConditionEventArgs : CommandEventArgs
    {
        private JALBERIO.Common.Displays.Folders.IEnableCondition mItem;
        /// <summary>
        /// Starts null and stays null until SetTargetCondition is called, because neither
        /// constructor sets it.
        /// </summary>
        private JALBERIO.Common.Displays.Folders.IEnableCondition mTargetItem;
        private String mNewItemName;
        /// <summary>
        /// False by default; this class only stores the flag and never reads it itself.
        /// </summary>
        private bool _Cancel = false;
        
        public EnableConditionEventArgs(CommandType commandType, JALBERIO.Common.Displays.Folders.IEnableCondition enableCondition)
            : base(commandType)
        {
            mItem = enableCondition;
        }

        /// <summary>
        /// Chains to the two-argument constructor so the command type and condition are stored
        /// first; with the shorter constructor NewItemName stays null.
        /// </summary>
        public EnableConditionEventArgs(CommandType commandType, JALBERIO.Common.Displays.Folders.IEnableCondition enableCondition, String newItemName)
            : this(commandType, enableCondition)
        {
            mNewItemName = newItemName;
        }

        public JALBERIO.Common.Displays.Folders.IEnableCondition AssociatedEnabledCondition
        {
            get { return mItem; }
        }

        public void SetTargetCondition(IEnableCondition enableCondition)
        {
            mTargetItem = enableCondition;
        }
        
        public JALBERIO.Common.Displays.Folders.IEnableCondition TargetCondition
        {
			get{ return mTargetItem; }
        }

        public String NewItemName
        {
            get { return mNewItemName; }
        }

        public bool Cancel
        {
            get { return _Cancel; }
            set { _Cancel = value; }
        }
    }	
}
