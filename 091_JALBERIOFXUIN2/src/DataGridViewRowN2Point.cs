/*
 * Builds one DataGridView row for an N2 point grid, with nine cells whose order matches
 * eColumnType. pInnerBuild adds the shared read-only name, type, unit and permanent cells. The
 * constructor for an existing IN2Point then adds an editable on-the-network checkbox, short and
 * long name boxes, a region cell and a number cell. Output points get a region drop-down filled
 * from the XML profile for the given device name and firmware; other points show the region as
 * read-only text. The constructor for a bare item fills the same columns with an unchecked box and
 * blank, greyed, read-only cells, and leaves Point null.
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
  public class DataGridViewRowN2Point : DataGridViewRow {

    /// <summary>
    /// Cell indexes, which match only while the constructors add cells in exactly this order.
    /// </summary>
    public enum eColumnType {
      Name = 0,
      Type=1,
      Unit=2,
      PermanentStorage=3,
      OnTheNetwork=4,
      ShortName=5,
      LongName=6,
      Region=7,
      Number=8,
    }

    /// <summary>
    /// Null for placeholder rows built from a bare item until the Point property sets it.
    /// </summary>
    private IN2Point _point = null;

    /// <summary>
    /// Casts point to N2Point to read OnTheNetwork and Region, so other IN2Point implementations
    /// throw InvalidCastException here.
    /// </summary>
    public DataGridViewRowN2Point(IN2Point point, MeasureSystem measureSystem, string deviceName, string firmware) {
      string[] regions = null;
      DataGridViewCell dgvCell = null;

      _point = point;
      Tag = _point.Item;

      pInnerBuild(_point.Item, measureSystem);

      dgvCell = new DataGridViewCheckBoxCellExt();
      Cells.Add(dgvCell);
      dgvCell.Value = ((N2Point)point).OnTheNetwork;
      dgvCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter;


      dgvCell = new DataGridViewTextBoxCell();
      Cells.Add(dgvCell);
      dgvCell.Value = point.ShortName;
      ((DataGridViewTextBoxCell)dgvCell).MaxInputLength = 8;

      dgvCell = new DataGridViewTextBoxCell();
      Cells.Add(dgvCell);
      dgvCell.Value = point.LongName;
      ((DataGridViewTextBoxCell)dgvCell).MaxInputLength = (int)24;



      // Only output items ask the profile for their allowed regions. Inputs keep regions null and
      // get the read-only text cell, and so does an output whose profile returns null.
      if (_point.Item.Direction == eDirection.Output) {
        XmlConfigurationN2Profile profile = XmlConfigurationN2Profile.GetInstance(deviceName, firmware);
        regions = profile.GetRegionSupportedByItem(_point.Item);
      }
      if (regions != null) {
        // Each supported region name becomes a choice, the point's current region name is
        // preselected, and the cell stays editable.
        dgvCell = new DataGridViewComboBoxCell();
        for (int a = 0; a < regions.Length; a++) {
          ((DataGridViewComboBoxCell)dgvCell).Items.Add(regions[a]);
        }
        dgvCell.Value = ((N2Point)point).Region.Name;
        Cells.Add(dgvCell);
        dgvCell.ReadOnly = false;
      } else {
        dgvCell = new DataGridViewTextBoxCell();
        Cells.Add(dgvCell);
        dgvCell.ReadOnly = true;
        dgvCell.Value = ((N2Point)point).Region.Name;
        dgvCell.Style.BackColor = System.Drawing.SystemColors.ButtonFace;
      }

      dgvCell = new DataGridViewTextBoxCell();
      Cells.Add(dgvCell);
      // Blank when ObjectNumber equals ushort.MaxValue; otherwise it shows PRNNumber as text, with
      // input capped at 3 characters.
      dgvCell.Value = (point.ObjectNumber == ushort.MaxValue ? "" : Convert.ToString(point.PRNNumber));
      dgvCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
      ((DataGridViewTextBoxCell)dgvCell).MaxInputLength = 3;

    }

    /// <summary>
    /// Placeholder row for an item that has no N2 point. The unchecked checkbox and the blank,
    /// read-only, greyed cells keep all nine columns, so column indexes line up with full rows.
    /// </summary>
    public DataGridViewRowN2Point(INetworkItem item, MeasureSystem measureSystem) {

      Tag = item;

      pInnerBuild(item, measureSystem);

      DataGridViewCell dgvCell = new DataGridViewCheckBoxCellExt();
      Cells.Add(dgvCell);
      dgvCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
      dgvCell.Value = false;

      dgvCell = new DataGridViewTextBoxCell();
      Cells.Add(dgvCell);
      dgvCell.Value = "";
      dgvCell.Style.BackColor = System.Drawing.SystemColors.ButtonFace;
      dgvCell.ReadOnly = true;
      ((DataGridViewTextBoxCell)dgvCell).MaxInputLength = 8;

      dgvCell = new DataGridViewTextBoxCell();
      Cells.Add(dgvCell);
      dgvCell.Value = "";
      dgvCell.Style.BackColor = System.Drawing.SystemColors.ButtonFace;
      dgvCell.ReadOnly = true;
      ((DataGridViewTextBoxCell)dgvCell).MaxInputLength = (int)24;

      dgvCell = new DataGridViewTextBoxCell();
      Cells.Add(dgvCell);
      dgvCell.Value = "";
      dgvCell.Style.BackColor = System.Drawing.SystemColors.ButtonFace;
      dgvCell.ReadOnly = true;

      dgvCell = new DataGridViewTextBoxCell();
      Cells.Add(dgvCell);
      dgvCell.Value = "";
      dgvCell.Style.BackColor = System.Drawing.SystemColors.ButtonFace;
      dgvCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
      dgvCell.ReadOnly = true;
      ((DataGridViewTextBoxCell)dgvCell).MaxInputLength = 3;

    }

    public IN2Point Point {
      get {
        return _point;
      }
      set {
        _point = value;
      }
    }

    /// <summary>
    /// Appends cells 0 to 3. The icon is img_cp for a permanent input, img_in for other inputs and
    /// img_out otherwise. The unit is the label for measureSystem when the type is numeric, and
    /// blank otherwise. The permanent flag is read from item directly, so this method does not
    /// depend on Tag.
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
      if (item.Type is INumericType) {
        INumericType aux = (INumericType) item.Type;
        dgvCell.Value = aux.UnitsOfMeasures[(eMeasureSystem)measureSystem].Unit.Label;
      }else{
        dgvCell.Value = "";
      }
      dgvCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
      dgvCell.Style.ForeColor = System.Drawing.SystemColors.WindowText;
      dgvCell.Style.SelectionForeColor = System.Drawing.SystemColors.WindowText;
      dgvCell.Style.BackColor = System.Drawing.SystemColors.ButtonFace;
      dgvCell.Style.SelectionBackColor = System.Drawing.SystemColors.ButtonFace;
      dgvCell.ReadOnly = true;

      dgvCell = new DataGridViewCheckBoxCellExt();
      Cells.Add(dgvCell);
      ((DataGridViewCheckBoxCellExt)dgvCell).Enable = false;
      dgvCell.Value = item.IsPermanent;
      dgvCell.Style.ForeColor = System.Drawing.SystemColors.WindowText;
      dgvCell.Style.SelectionForeColor = System.Drawing.SystemColors.WindowText;
      dgvCell.Style.BackColor = System.Drawing.SystemColors.ButtonFace;
      dgvCell.Style.SelectionBackColor = System.Drawing.SystemColors.ButtonFace;
      dgvCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter;
      dgvCell.ReadOnly = true;
    }
  }


}
