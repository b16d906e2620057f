/*
 * A menu item that keeps a grid row and, when clicked, passes that row to a handler supplied at
 * construction.
 */
using System;
using System.Windows.Forms;
using JALBERIO.UI.UserControls.TableDataGridView;
using System.Drawing;

namespace JALBERIO.FX.UI.BACnet
{
    public class UIBACnetMenuItem : ToolStripMenuItem
    {
        private JALBERIOGridRow _row = null;
        private UIBACnetEventHandler _onClickHndlr = null;

        public UIBACnetMenuItem(string name, string text, Image image, JALBERIOGridRow row, UIBACnetEventHandler onClickHndlr)
            :base(text, image)
        {
            Name = name;
            _onClickHndlr = onClickHndlr;
            _row = row;
        }

        protected override void OnClick(EventArgs e)
        {
            // base.OnClick is not called, so handlers added to Click do not run; only the stored
            // handler does.
            _onClickHndlr(this, new RowEventArgs(_row));
        }
    }
}
