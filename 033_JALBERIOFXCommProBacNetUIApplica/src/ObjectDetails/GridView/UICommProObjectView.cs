/*
 * Shows one object's properties as grid rows and keeps those rows current. SetCommProObject
 * detaches from the previously shown object, clears the rows and builds a row for each visible,
 * supported property. It then subscribes to the new object's value-changed event. Each later
 * change runs a visitor over all rows to refresh them. ClearRows stops these refreshes and empties
 * the grid.
 */
using JALBERIO.BACnet.Core;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Utilities.DesignByContract;

using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.FXCommProBacNet.UI.Application.ContextMenu;

namespace JALBERIO.FXCommProBacNet.UI.Application.ObjectDetails.GridView
{
    public class UICommProObjectView
    {
        /// <summary>
        /// Object whose properties are displayed; SetCommProObject replaces it, and ClearRows keeps
        /// it.
        /// </summary>
        private ICommProObject _commProObj = null;

        /// <summary>
        /// Rows are added by BACnetGridRowMaker during _createObjectRows and refreshed through the
        /// visitor pattern.
        /// </summary>
        private VisitableList<BACnetGridRow> _bacnetGridRows = null;

        #region Public Methods

        public UICommProObjectView()
        {
            _bacnetGridRows = new VisitableList<BACnetGridRow>();
        }

        
        public VisitableList<BACnetGridRow> BacnetGridRows
        {
            get { return _bacnetGridRows; }
        }

        /// <summary>
        /// The old subscription must be removed first, or the previous object would keep refreshing
        /// rows that now belong to the new one. The argument must not be null, because row building
        /// and the subscription both dereference it.
        /// </summary>
        public void SetCommProObject(ICommProObject commProObj)
        {
            if (_commProObj != null)
            {
                _commProObj.ObjectValueChangedEvent -= _objectValueChangedEvent;
            }

            // Clear current grid rows
            _bacnetGridRows.Clear();

            _commProObj = commProObj;

            _createObjectRows();

            _commProObj.ObjectValueChangedEvent += _objectValueChangedEvent;
        }

        public ICommProObject GetCommProObject()
        {
            return _commProObj;
        }


        /// <summary>
        /// Only the subscription is removed, so GetCommProObject still returns the last object
        /// after this call.
        /// </summary>
        public void ClearRows()
        {
            if (_commProObj != null)
            {
                _commProObj.ObjectValueChangedEvent -= _objectValueChangedEvent;
            }

            _bacnetGridRows.Clear();
        }

        #endregion

        #region Protected methods

        /// <summary>
        /// A fresh visitor is built around the current object on each change, and every row pulls
        /// its new value from it.
        /// </summary>
        protected virtual void _objectValueChangedEvent(object sender)
        {
            UpdateObjectModelVisitor v = new UpdateObjectModelVisitor(_commProObj);
            _bacnetGridRows.Accept(v);
        }
        
        
        protected virtual void _createObjectRows()
        {
            BACnetGridRow row;

            foreach (BACnetProperty prop in _commProObj.Properties)
            {
                // Properties that fail either qualifier get no row, so the row count can be
                // smaller than the property count.
                if (prop.CommissioningQualifiers.IsVisible &&
                    prop.CommissioningQualifiers.IsSupported)
                {
                    row = BACnetGridRowMaker.Instance().BuildAndAddRow(
                                            _bacnetGridRows,
                                            prop,
                                            _commProObj);

                    Check.Ensure(row != null);
                }
            }

            // When the object is in a failure state, every row just built is invalidated, which
            // marks its shown data as not current.
            if (_commProObj.FailureState)
            {
                foreach (BACnetGridRow bacnetRow in _bacnetGridRows)
                {
                    bacnetRow.UIBaseRowData.Invalidate();
                }
            }
        }

        #endregion
    }
}
