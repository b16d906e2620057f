/*
 * Adds a ReadOnly flag to the DataGridView cell style; the copy constructor copies both the base
 * style settings and the flag.
 */
using System.Windows.Forms;
using System.Windows.Forms.Design;
using System.ComponentModel;

namespace JALBERIO.UI.UserControls.TableDataGridView
{
	public class JALBERIOGridCellStyle:DataGridViewCellStyle
	{
		private bool _readOnly;
		
		public JALBERIOGridCellStyle()
		{
		}

		public JALBERIOGridCellStyle(JALBERIOGridCellStyle style):base(style) 
		{
			_readOnly=style._readOnly;
		}
		public bool ReadOnly
		{
			get
			{
				return _readOnly;
			}
			set
			{
				_readOnly=value;
			}
		}
	}
}
