/*
 * Designer for IPAddressControl that removes the resize handles while the control sizes itself and
 * adds a text baseline snapline so the control lines up with its neighbours in the forms designer.
 */
using System.Collections.Generic;
using System.Windows.Forms.Design;
using System.Windows.Forms;

namespace JALBERIO.UI.UserControls.IPAddressControl
{
    internal class IPAddressControlDesigner : ControlDesigner
    {
        public override SelectionRules SelectionRules
        {
            get
            {
                // With AutoSize on, the control sets its own size, so only moving is offered.
                if (this.Control.AutoSize)
                    return SelectionRules.Moveable | SelectionRules.Visible;
                else
                    return SelectionRules.Moveable | SelectionRules.Visible | SelectionRules.TopSizeable |
                        SelectionRules.BottomSizeable | SelectionRules.LeftSizeable | SelectionRules.RightSizeable;
            }
        }

        ////Adds snaplines for Base line. Snaplines are used by WinForms designer to help Controls align themselves with already present controls.
        public override System.Collections.IList SnapLines
        {
            get
            {
                // The cast assumes this designer is attached only to an IPAddressControl; any
                // other control type throws InvalidCastException.
                IPAddressControl mc = (IPAddressControl)Control;
                System.Collections.IList snapLines = base.SnapLines;
                // The baseline offset comes from the control's Baseline property and is added to
                // the snaplines the base designer already supplies.
                snapLines.Add(new System.Windows.Forms.Design.Behavior.SnapLine(System.Windows.Forms.Design.Behavior.SnapLineType.Baseline, mc.Baseline));
                return snapLines;
            }
        }
    }
}
