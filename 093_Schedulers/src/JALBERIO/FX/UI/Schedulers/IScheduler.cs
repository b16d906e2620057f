/*
 * Scheduler contract: a default value goes in and a new value comes out, the status and day arrays
 * can only be set, and the title and size can only be read.
 */
using JALBERIO.Common.Types;
using System.Drawing;

namespace JALBERIO.FX.UI.Schedulers
{
    public interface IScheduler
    {
        IValue DefaultValue { get; set; }
        IValue NewValue { get; }
        string[] StatusLabel { set;}
        int[] StatusValue {set;}
        Color[] StatusColor {set;}
        string[] DayLabels { set;}
        string[] DayNames {set;}
        string Title { get;}
        Size DefaultContainerSize { get; }
        
    }
}
