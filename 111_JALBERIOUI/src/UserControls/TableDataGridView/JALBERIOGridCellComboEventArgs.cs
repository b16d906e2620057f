/*
 * Adds the combo box editing control to the grid cell event arguments. GetSelectedIndex reads the
 * control's SelectedIndex at the moment it is called.
 */
using System.Windows.Forms;

namespace JALBERIO.UI.UserControls.TableDataGridView
{
	public class JALBERIOGridCellComboEventArgs:JALBERIOGridCellEventArgs
	{
		private DataGridViewComboBoxEditingControl _oComboBoxEditingControl;
		
		public JALBERIOGridCellComboEventArgs(int column, int row,JALBERIOGridRow boundRow,object oValue,DataGridViewComboBoxEditingControl oComboBoxEditingControl) : base(column,row,boundRow,oValue)
		{
			_oComboBoxEditingControl=oComboBoxEditingControl;
		}
		
		public int GetSelectedIndex()
		{
			return _oComboBoxEditingControl.SelectedIndex;
		}
	}
}
