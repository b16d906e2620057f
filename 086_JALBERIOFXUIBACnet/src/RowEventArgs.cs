/*
 * Event argument carrying one grid row, stored by the constructor and read back through Row.
 */
using System;
using JALBERIO.UI.UserControls.TableDataGridView;

namespace JALBERIO.FX.UI.BACnet
{
    public class RowEventArgs : EventArgs
    {
        private JALBERIOGridRow _row = null;
        public RowEventArgs(JALBERIOGridRow row)
        {
            _row = row;
        }
        public  JALBERIOGridRow Row
        {
            get { return _row; }
        }
    }
}
