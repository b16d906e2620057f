/*
 * Row comparer that hands every comparison to BaseRowComparer unchanged, passing the sort order,
 * column index and a null third argument.
 */
using System;
using System.Windows.Forms;

namespace JALBERIO.FX.UI.LON.Control
{
	internal class FixedMapRowComparer : BaseRowComparer
	{
		#region Construction
		public FixedMapRowComparer(SortOrder sortOrder, Int32 nColumn) : base(sortOrder, nColumn, null)
		{
			;
		}

		#endregion Construction

		#region Methods
		public override Int32 Compare(Object x, Object y)
		{
			Int32 iResult = base.Compare(x, y);

			return iResult;
		}
		#endregion Methods
	}
}
