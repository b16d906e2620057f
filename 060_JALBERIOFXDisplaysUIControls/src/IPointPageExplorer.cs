using System.Collections.Generic;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Buttons;
using JALBERIO.Common.Items;
using JALBERIO.Common.Types;

namespace JALBERIO.FX.Displays.UI.Controls
{
    /// <summary>
    /// Interface exposed by controls able to handle point-page collections.
    /// </summary>
    public interface IPointPageExplorer
    {
		
        #region Events members
        /// <summary>
        /// Occurs when the selected  node changes
        /// </summary>
        event System.EventHandler SelectionChanged;
        #endregion 

        #region Properties members
		
        /// <summary>
        /// Gets the selection mode, that indicates which of nodes can  be displayed/activated.
        /// </summary>
        PointPageSelectionModes SelectionMode { get; }

        /// <summary>
        /// Gets a list of the selected <see cref="IApplicationItem"/>.
        /// </summary>
        List<IApplicationItem> GetApplicationItems();

        /// <summary>
        /// Gets the categories of the listed nodes.
        /// </summary>
        NodeCategories ListedNodeFlag { get; }

        #endregion

        #region Methods members

        #region Init members
		
        #endregion

        #region Information members 	
				
        /// <summary>
        /// This method is used to set the content of the comtrol.
        /// </summary>
        /// <param name="displayApplication">The <see cref="IDisplayApplication"/> to explore.</param>
        /// <param name="mode">The kind of elements to be inserted in explorer tree.</param>
        /// <param name="pagesWorkingMode">The working mode for pages selection.</param>
        /// <param name="filterType">The Type of application item to be listed.</param>
        /// <param name="multiSelect">Enables multiselection if true.</param>
        void SetContent(IDisplayApplication displayApplication, PointPageSelectionModes mode, WorkMode pagesWorkingMode, IType filterType, bool multiSelect);
		
        #region Provider members
        /// <summary>
        /// Gets the selected <see cref="Interfaces.Buttons.IApplicationTarget"/> .
        /// </summary>
        IApplicationTarget Target { get; }

        /// <summary>
        /// Gets the selected <see cref="Interfaces.IApplicationSource"/> .
        /// </summary>
        IApplicationSource Source { get; }

        /// <summary>
        /// Gets the <see cref="ApplicationItem.IApplicationItem"/> .
        /// </summary>
        IApplicationItem ApplicationItem { get; }

        /// <summary>
        /// Gets the user choice.
        /// </summary>
        SelectorChoice UserChoice { get; }

        /// <summary>
        /// Gets a value indicating whether a target can be selected.
        /// </summary>
        bool CanSelectTarget { get; }
        #endregion
        #endregion
        #endregion
    }
}
