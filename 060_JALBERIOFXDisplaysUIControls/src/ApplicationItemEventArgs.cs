/*
 * Carries a command type from the base class together with an application item, a multi-select
 * flag and a point view. The item is fixed at construction, and the multi-select flag can be
 * changed later by any handler.
 */
using System.Windows.Forms;

using JALBERIO.Common.Items;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Points;

namespace JALBERIO.FX.Displays.UI.Controls
{
    public class ApplicationItemEventArgs : CommandEventArgs
    {
        #region Fields

        IApplicationItem mApplicationItem;

        #endregion // Fields

        #region Construction


        public ApplicationItemEventArgs(CommandType commandType, IApplicationItem applicationItem, bool multiSelect)
            : base (commandType)
        {
            mApplicationItem = applicationItem;
            mMultiSelect = multiSelect;
        }

        #endregion // Construction



        #region Public Properties


        /// <summary>
        ///Has Meaning only when CommandType are Arrange, Select
        /// </summary>
        public bool IsMultiSelect
        {
            get { return mMultiSelect; }
            set { mMultiSelect = value; }
        }
        bool mMultiSelect = false;


        public IApplicationItem ApplicationItem
        {
            get{return mApplicationItem;}
        }




        PointView mView;

        public PointView View
        {
            get { return mView; }
            // The constructor leaves View null, and only code in this assembly can attach a view
            // afterwards.
            internal set { mView = value; }
        }
        #endregion
    }
}
