/*
 * Creates the scheduler editor that matches a value type ID, sizes it and gives it a title. The
 * item and value overloads then assign the value as the editor's `DefaultValue`, which loads it
 * into the editor.
 */
using System;

using JALBERIO.Common.Types;
using JALBERIO.Common.Items;

namespace JALBERIO.UI.Editors.Items.Schedulers
{
    internal class SchedulerBuilder
	{
        public static IScheduler GetScheduler(IItem item)
        {
            IScheduler iScheduler = GetScheduler(item.Type.ID);
            iScheduler.DefaultValue = item.Value;
            return iScheduler;
        }

        public static IScheduler GetScheduler(IValue value)
        {
            IScheduler iScheduler = GetScheduler(value.Type.ID);
            iScheduler.DefaultValue = value;
            return iScheduler;
        }

        /// <summary>
        /// Type IDs 40070, 40050/40051 and 40060/40061 are supported. Any other ID returns null,
        /// which makes the other two overloads throw when they set `DefaultValue`.
        /// </summary>
        public static IScheduler GetScheduler(String ID)
        {
            IScheduler editor = null;
            string title = "";
            switch (ID)
			{
				case "SNVT_40070":
                        editor = new ExceptionDaysScheduler();
                        ((ExceptionDaysScheduler)editor).setSize(new System.Drawing.Size(500, 500));
                        ((ExceptionDaysScheduler)editor).setTitle("Exception Days Calendar");

                        break;
					
				case "SNVT_40050":
				case "SNVT_40051":
					editor = new OccupancyScheduler();
					((OccupancyScheduler)editor).setSize(new System.Drawing.Size(580, 270));
					title = "Week Occupancy Scheduler";
					// The second ID of each pair gets " - Alternate" added to its title.
					if (ID == "SNVT_40051")
						title += " - Alternate";
					((OccupancyScheduler)editor).setTitle(title);

					break;

				case "SNVT_40060":
				case "SNVT_40061":
					editor = new OnOffScheduler();
					((OnOffScheduler)editor).setSize(new System.Drawing.Size(580, 300));
					title = "On Off Scheduler";
					if (ID == "SNVT_40061")
						title += " - Alternate";
					((OnOffScheduler)editor).setTitle(title);
					break;
			}
			return editor;
        }
	}
}
