/*
 * Orders application tasks by the string form of their ObjectValue, so a sorted list follows that
 * text.
 */
using System;
using System.Collections.Generic;

using JALBERIO.Common.Displays.Buttons;

namespace JALBERIO.FX.Displays.Buttons
{
    internal class TasksComparer : IComparer<IApplicationTask>
    {
        /// <summary>
        /// Compares the specified iApplicationTasks.
        /// </summary>
        /// <param name="x">The iApplicationTask</param>
        /// <param name="y">The iApplicationTask</param>
        /// <returns></returns>
        public int Compare(IApplicationTask x, IApplicationTask y)
        {
            // A null task compares as the empty string, so nulls sort before any task with
            // non-empty text.
            string strX = x == null ? "" : (x as ApplicationTask).ObjectValue;
            string strY = y == null ? "" : (y as ApplicationTask).ObjectValue;
            return (strX).CompareTo(strY);
        }
    }
}
