/*
 * Creates a scheduler editor for a type ID. The item and value overloads take the ID from the
 * type, call the string overload and then set DefaultValue. The string overload picks the
 * exception-days, occupancy or on/off scheduler, sets its size and title, and returns null for any
 * other ID.
 */
using System;
using JALBERIO.Common.Types;
using JALBERIO.Common.Items;


namespace JALBERIO.FX.UI.Schedulers
{
    public class SchedulerBuilder
    {
        public static IScheduler GetScheduler(IItem item)
        {
            // An ID the string overload does not know yields null, so assigning DefaultValue then
            // throws NullReferenceException.
            IScheduler newSchedule = GetScheduler(item.Type.ID);
            newSchedule.DefaultValue = item.Value;
            return newSchedule;
        }

        public static IScheduler GetScheduler(IValue value)
        {
            IScheduler newSchedule = GetScheduler(value.Type.ID);
            newSchedule.DefaultValue = value;
            return newSchedule;
        }


        public static IScheduler GetScheduler(string ID)
        {
            IScheduler newSchedule = null;
            string title = "";
            switch (ID)
            {
                case "SNVT_40070":
                    // Size and title are set through the concrete class because IScheduler only
                    // exposes them as getters.
                    newSchedule = new ExceptionDaysScheduler();
                    ((ExceptionDaysScheduler)newSchedule).setSize(new System.Drawing.Size(500, 500));
                    ((ExceptionDaysScheduler)newSchedule).setTitle("Exception Days Calendar");
                    break;
                case "SNVT_40050":
                case "SNVT_40051":
                case "SNVT_40060":
                case "SNVT_40061":
                    // The four IDs share one case body, so the ID is tested again to choose
                    // occupancy or on/off.
                    if ((ID == "SNVT_40050") || (ID == "SNVT_40051"))
                    {
                        newSchedule = new OccupancyScheduler();
                        ((OccupancyScheduler)newSchedule).setSize(new System.Drawing.Size(580, 270));
                        title = "Week Occupancy Scheduler";
                        // The second ID of each pair gets the same scheduler with " - Alternate"
                        // added to its title.
                        if (ID == "SNVT_40051")
                            title += " - Alternate";
                        ((OccupancyScheduler)newSchedule).setTitle(title);
                    }
                    else if ((ID == "SNVT_40060") || (ID == "SNVT_40061"))
                    {
                        newSchedule = new OnOffScheduler();
                        ((OnOffScheduler)newSchedule).setSize(new System.Drawing.Size(580, 300));
                        title = "On Off Scheduler";
                        if (ID == "SNVT_40061")
                            title += " - Alternate";
                        ((OnOffScheduler)newSchedule).setTitle(title);
                    }
                    break;
                default:
                    break;
            }
            return newSchedule;

        }
    }
}
