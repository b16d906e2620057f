/*
 * Builds one DataGridView row for a network item in a custom-point grid, with six cells whose
 * order matches eColumnType. Both constructors call pInnerBuild for the four shared leading cells:
 * name with direction icon, type, unit and permanent flag. They then add the record length and an
 * editable on-the-network checkbox. One constructor wraps an existing ICustomPoint and shows its
 * OnTheNetwork state; the other takes a bare item, leaves CustomPoint null and starts the checkbox
 * unchecked. Tag holds the item and pInnerBuild reads it, so Tag must be set before that call.
 */
using System;
using System.Windows.Forms;
using JALBERIO.Common.Network.N2;
using JALBERIO.FX.Profiles;
using JALBERIO.FX.Profiles.N2;
using JALBERIO.Common.Items;
using JALBERIO.Common.Types;
using JALBERIO.Common.UoM;

namespace JALBERIO.FX.UI.N2 {
  public class DataGridViewRowCustomPoint : DataGridViewRow {

    /// <summary>
    /// Cell indexes within the row, which match only while the constructors add cells in exactly
    /// this order; adding or moving a cell means renumbering here.
    /// </summary>
    public enum eColumnType {
      Name = 0,
      Type = 1,
      Unit = 2,
      PermanentStorage = 3,
      RecordLength = 4,
      OnTheNetwork = 5
    }


    /// <summary>
    /// Null for rows built from a bare item until the CustomPoint property sets it.
    /// </summary>
    private ICustomPoint _customPoint = null;

    /// <summary>
    /// Wraps an existing custom point; the item's type is cast to AbstractType to read its length
    /// and the point to CustomPoint for OnTheNetwork, so other implementations of these interfaces
    /// throw InvalidCastException here.
    /// </summary>
    public DataGridViewRowCustomPoint(ICustomPoint customPoint, MeasureSystem measureSystem) {
      _customPoint = customPoint;
      // Must come before pInnerBuild, which reads Tag for the permanent-storage cell.
      Tag = _customPoint.Item;

      pInnerBuild(_customPoint.Item, measureSystem);
      DataGridViewCell dgvCell = new DataGridViewTextBoxCell();
      Cells.Add(dgvCell);
      dgvCell.Value = ((AbstractType)((NetworkItem)_customPoint.Item).Type).Length;
      dgvCell.Style.ForeColor = System.Drawing.SystemColors.WindowText;
      dgvCell.Style.SelectionForeColor = System.Drawing.SystemColors.WindowText;
      dgvCell.Style.BackColor = System.Drawing.SystemColors.ButtonFace;
      dgvCell.Style.SelectionBackColor = System.Drawing.SystemColors.ButtonFace;
      dgvCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight;
      dgvCell.ReadOnly = true;

      // Only this on-the-network checkbox is left editable; every other cell in the row is
      // read-only.
      dgvCell = new DataGridViewCheckBoxCellExt();
      Cells.Add(dgvCell);
      dgvCell.Value = ((CustomPoint)customPoint).OnTheNetwork;
      dgvCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
    }

    /// <summary>
    /// Row for an item that is not yet a custom point: it has the same six cells, but the checkbox
    /// starts unchecked.
    /// </summary>
    public DataGridViewRowCustomPoint(INetworkItem item, MeasureSystem measureSystem) {
      Tag = item;

      pInnerBuild(item, measureSystem);

      DataGridViewCell dgvCell = new DataGridViewTextBoxCell();
      Cells.Add(dgvCell);
      dgvCell.Value = ((AbstractType)((NetworkItem)item).Type).Length;
      dgvCell.Style.ForeColor = System.Drawing.SystemColors.WindowText;
      dgvCell.Style.SelectionForeColor = System.Drawing.SystemColors.WindowText;
      dgvCell.Style.BackColor = System.Drawing.SystemColors.ButtonFace;
      dgvCell.Style.SelectionBackColor = System.Drawing.SystemColors.ButtonFace;
      dgvCell.Style.Alignment = DataGridViewContentAlignment.MiddleRight;
      dgvCell.ReadOnly = true;

      dgvCell = new DataGridViewCheckBoxCellExt();
      Cells.Add(dgvCell);
      dgvCell.Value = false;
      dgvCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
    }

    public ICustomPoint CustomPoint {
      get {
        return _customPoint;
      }
      set {
        _customPoint = value;
      }
    }

    /// <summary>
    /// Appends the four leading cells (indexes 0 to 3) in greyed, read-only style. The icon is
    /// img_cp for a permanent input, img_in for any other input and img_out for every other
    /// direction. The unit is the label registered for measureSystem when the type is an
    /// INumericType, and an empty string otherwise.
    /// </summary>
    private void pInnerBuild(INetworkItem item, MeasureSystem measureSystem) {
      DataGridViewCell dgvCell = new DataGridViewTextBoxWithImageCell();
      Cells.Add(dgvCell);

      dgvCell.Style.ForeColor = System.Drawing.SystemColors.WindowText;
      dgvCell.Style.SelectionForeColor = System.Drawing.SystemColors.WindowText;
      dgvCell.Style.BackColor = System.Drawing.SystemColors.ButtonFace;
      dgvCell.Style.SelectionBackColor = System.Drawing.SystemColors.ButtonFace;
      dgvCell.ReadOnly = true;

      if (item.Direction == eDirection.Input) {
        ((DataGridViewTextBoxWithImageCell)dgvCell).Image = item.IsPermanent ? Resources.img_cp : Resources.img_in;
      } else {
        ((DataGridViewTextBoxWithImageCell)dgvCell).Image = Resources.img_out;
      }


      dgvCell.Value = ((NetworkItem)item).CompleteName;

      dgvCell = new DataGridViewTextBoxCell();
      Cells.Add(dgvCell);
      dgvCell.Value = item.Type.ToString();
      dgvCell.Style.ForeColor = System.Drawing.SystemColors.WindowText;
      dgvCell.Style.SelectionForeColor = System.Drawing.SystemColors.WindowText;
      dgvCell.Style.BackColor = System.Drawing.SystemColors.ButtonFace;
      dgvCell.Style.SelectionBackColor = System.Drawing.SystemColors.ButtonFace;
      dgvCell.ReadOnly = true;

      dgvCell = new DataGridViewTextBoxCell();
      Cells.Add(dgvCell);
      if (((NetworkItem)item).Type is INumericType) {
        INumericType aux = (INumericType)((NetworkItem)item).Type;
        dgvCell.Value = aux.UnitsOfMeasures[(eMeasureSystem)measureSystem].Unit.Label;
      } else {
        dgvCell.Value = "";
      }
      dgvCell.Style.ForeColor = System.Drawing.SystemColors.WindowText;
      dgvCell.Style.SelectionForeColor = System.Drawing.SystemColors.WindowText;
      dgvCell.Style.BackColor = System.Drawing.SystemColors.ButtonFace;
      dgvCell.Style.SelectionBackColor = System.Drawing.SystemColors.ButtonFace;
      dgvCell.ReadOnly = true;

      dgvCell = new DataGridViewCheckBoxCellExt();
      Cells.Add(dgvCell);
      ((DataGridViewCheckBoxCellExt)dgvCell).Enable = false;
      dgvCell.Value = ((NetworkItem)Tag).IsPermanent;
      dgvCell.Style.ForeColor = System.Drawing.SystemColors.WindowText;
      dgvCell.Style.SelectionForeColor = System.Drawing.SystemColors.WindowText;
      dgvCell.Style.BackColor = System.Drawing.SystemColors.ButtonFace;
      dgvCell.Style.SelectionBackColor = System.Drawing.SystemColors.ButtonFace;
      dgvCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
      dgvCell.ReadOnly = true;
    }
  }

}
