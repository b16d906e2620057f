using System.Collections.Generic;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Buttons;
using JALBERIO.Common.Items;
using JALBERIO.Common.Types;

namespace JALBERIO.FX.Displays.UI.Controls
{
    /// <summary>
    /// Dialog used for Pages and Points selection.
    /// </summary>
    public interface IPointPageSelector
    {
        #region Action members
        #region Init members
		
        /// <summary>
        /// This method is used to fill/update the tree view with selected members.
        /// </summary>
        /// <param name="application">The <see cref="IDisplayApplication"/>, which will contains nodes to be inserted in treeview.</param>
        /// <param name="selectionMode">Defines which kind of nodes have to be listed by the tree.</param>
        /// <param name="pagesWorkingMode">Defines which kind of Page selection mode the user  wants to use.</param>
        void SetContent(IDisplayApplication application, PointPageSelectionModes selectionMode, WorkMode pagesWorkingMode);
		
        /// <summary>
        /// This method is used to fill/update the tree view with selected members.
        /// </summary>
        /// <param name="application">The <see cref="IDisplayApplication"/>, which will contains nodes to be inserted in treeview.</param>
        /// <param name="selectionMode">Defines which kind of nodes have to be listed by the tree.</param>
        /// <param name="pagesWorkingMode">Defines which kind of Page selection mode the user  wants to use.</param>
        /// <param name="typeFilter">An <see cref="IType"/> instance that filters inserted items.</param>
        void SetContent(IDisplayApplication application, PointPageSelectionModes selectionMode, WorkMode pagesWorkingMode, IType typeFilter);

        /// <summary>
        /// This overload adds multi-selection. GetApplicationItems returns the items selected after
        /// the dialog closes.
        /// </summary>
        void SetContent(IDisplayApplication application, PointPageSelectionModes selectionMode, WorkMode pagesWorkingMode, IType typeFilter, bool multiSelect);

        /// <summary>
        /// Gets the <see cref="ApplicationItem.IApplicationItem"/> .
        /// </summary>
        IApplicationItem ApplicationItem { get; }

        /// <summary>
        /// Gets the user choice.
        /// </summary>
        SelectorChoice UserChoice { get; }
        #endregion
		
        #region Action members 
		
        /// <summary>
        /// Shows the window.
        /// </summary>
        /// <returns>The result of user selection.</returns>
        System.Windows.Forms.DialogResult ShowDialog();

        /// <summary>
        /// A new list of the selected items is returned, and it can be empty when nothing was
        /// chosen.
        /// </summary>
        List<IApplicationItem> GetApplicationItems();
        #endregion
        #region Info members 

        #region Action members 

        #region Property members provider 
        /// <summary>
        /// Gets the selected <see cref="Interfaces.Buttons.IApplicationTarget"/> .
        /// </summary>
        IApplicationTarget Target { get; }

        /// <summary>
        /// Gets the selected <see cref="Interfaces.IApplicationSource"/> .
        /// </summary>
        IApplicationSource Source { get; }
		
        /// <summary>
        /// Gets the user selection options.
        /// </summary>
        NodeCategories ListedNodeFlag { get; }

        /// <summary>
        /// Gets a flag to indicate if the checkbox to fit a page has to be enabled.
        /// </summary>
        bool AutomaticFitting { get; }
        #region Property members
			
        #region Property members with control member support

        #endregion

        #endregion
        /// <summary>
        /// This clears the current selection in the tree.
        /// </summary>
        void ClearSelection();

        /// <summary>
        /// The key identifies the tree element to highlight.
        /// </summary>
        void HighLightElement(string key);
        #endregion
        #endregion
        #endregion
        #endregion
    }
}
