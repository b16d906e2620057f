/*
 * Extends DataGridView cell event arguments with the bound JALBERIOGridRow, an optional value and
 * a Cancel flag that handlers can set. The three-argument constructor leaves Value null, and
 * Cancel starts false.
 */
using System.Windows.Forms;

namespace JALBERIO.UI.UserControls.TableDataGridView
{
	public class JALBERIOGridCellEventArgs:DataGridViewCellEventArgs
	{
		private JALBERIOGridRow _boundRow;
		private bool _bCancel;
		private object _oValue;
		
		public JALBERIOGridCellEventArgs(int column, int row, JALBERIOGridRow boundRow,object oValue):base(column,row)
		{
			_boundRow=boundRow;
			_oValue=oValue;
		}
		public JALBERIOGridCellEventArgs(int column, int row, JALBERIOGridRow boundRow):base(column,row)
		{
			_boundRow=boundRow;
		}

		public JALBERIOGridRow BoundRow
		{
			get
			{
				return _boundRow;
			}
		}
		public object Value
		{
			get{return _oValue;}
		}
		public bool Cancel
		{
			get{return _bCancel;}
			set{_bCancel=value;}
		}
	}
}
