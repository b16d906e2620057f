/*
 * Visits grid rows to refresh them from a single object. Each row is updated from the object model
 * when the object is healthy, or shown as invalid when the object is in a failure state.
 */
using JALBERIO.UI.UserControls.TableDataGridView;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.BACnet.Core;
using JALBERIO.Utilities.DesignByContract;

namespace JALBERIO.FXCommProBacNet.UI.Application.ObjectDetails.GridView
{
#region class UpdateObjectModelVisitor
    /// <summary>
    /// 
    /// </summary>
    internal class UpdateObjectModelVisitor : JALBERIO.Common.Utilities.GenericsDataStructures.Visitors.IVisitor<BACnetGridRow>
    {
        /// <summary>
        /// 
        /// </summary>
        private ICommProObject _commProObj;

        /// <summary>
        /// 
        /// </summary>
        /// <param name="o"></param>
        public UpdateObjectModelVisitor(ICommProObject o)
        {
            _commProObj = o;
        }

        /// <summary>
        /// 
        /// </summary>
        /// <param name="pRow"></param>
        public virtual void Visit(BACnetGridRow pRow)
        {
            // Each visited row is checked against the object's current failure state. Rows visited
            // after the state changes follow the new state.
            if (_commProObj.FailureState == false)
            {
                pRow.UpdateFromObjectModel();
            }
            else
            {
                pRow.UIBaseRowData.Invalidate();
            }
        }

        /// <summary>
        /// 
        /// </summary>
        public bool HasCompleted
        {
            // Always false, so this visitor never reports itself as finished.
            get { return false; }
        }
    }
#endregion class UpdateObjectModelVisitor
}
