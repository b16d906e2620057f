using System;
using System.Windows.Forms;

using JALBERIO.FX.Profiles.BACnet.Interfaces;
using JALBERIO.UI.UserControls.TableDataGridView;

namespace JALBERIO.FX.UI.BACnet
{
    /// <summary>
    /// Asks how many objects of a template to add; objNums holds the number after OK.
    /// </summary>
    public partial class AddRangeFrm : Form
    {
        public int objNums;

        public AddRangeFrm(JALBERIOGridRow oTemplateRow)
        {
            InitializeComponent();
            IBACnetObjTemplate oTemplate = oTemplateRow.BoundItem as IBACnetObjTemplate;
            if (oTemplate != null)
                this.Text = "Add " + oTemplate.Name;
        }

        private void btnOk_Click(object sender, EventArgs e)
        {
            objNums = (int)numObjects.Value;
            this.DialogResult = DialogResult.OK;
            this.Close();
        }
    }
}
