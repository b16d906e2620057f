/*
 * Lets a caller hand a Value and a write-only UnitsSystem to an editor, show it with ShowEditor,
 * and read back the Windows Forms DialogResult.
 */
using System.Windows.Forms;
using JALBERIO.Common.UoM;

namespace JALBERIO.Common.Types.UI
{
    public interface IFormEditor
    {
        #region Properties
        IValue Value { get; set; }
        MeasureSystem UnitsSystem { set; }
        #endregion

        #region Methods
        void ShowEditor();
        DialogResult DialogResult { get; }
        #endregion
    }
}
