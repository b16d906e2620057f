/*
 * Scheduler editor contract: a settable default value, a read-only new value, write-only status
 * and day arrays, a title and a default size.
 */
using System.Drawing;
using JALBERIO.Common.Types;

namespace JALBERIO.UI.Editors.Items.Schedulers
{
	interface IScheduler
	{
		IValue DefaultValue { get; set;	}
		IValue NewValue { get; }
		string[] StatusLabel { set; }
		int[] StatusValue { set; }
		Color[] StatusColor { set; }  
		string[] DayLabels { set; }
		string[] DayNames { set; }
		string Title { get; }
		Size DefaultContainerSize { get; }
	}
}
