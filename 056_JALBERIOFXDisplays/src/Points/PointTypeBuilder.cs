using System;
using System.Collections.Generic;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Points;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.FX.Displays.Points
{
    [Serializable()]
    public class PointTypeBuilder
    {
        /// <summary>
        /// Creates a PointType object based on its id (first parameter)
        /// <para>
        /// The type of the object can be eighter PointType, NumericPointType, DateTimePointType, PreferencePointType, SystemPointType, SchedulerType, CalendarSchedulerType or OccupancySchedulerType
        /// </para>
        /// <para>
        /// <list type="bullet">
        /// <item>No additional parameters are required for the PointType object</item>
        /// <item>For the NumericPointType object the first additional parameter should be a Dictionary of integers</item>
        /// <item>For the PreferencePointType object the first additional parameter should be an ObservableSet of Preference Objects.</item>
        /// <item>For the SystemPointType object the first additional parameter should be an ObservableSet of SystemItem Objects</item>
        /// <item>For the SchedulerType object the first additional parameter should be an ObservableSet of IEnumStatus Objects, representing the States of the point</item>
        /// <item>For the CalendarSchedulerType object the first three additional parameters should be ObservableSets of IEnumStatus Objects</item>
        /// <item>For the OccupancySchedulerType object the first additional parameter should be an ObservableSet of IEnumStatus Objects, representing the States of the point
        ///     and the second additional parameter should be an ObservableSet of IEnumStatus, representing the Group Type
        /// </item>
        /// <item>For the DateTimePointType object the first and second parameters should be Dictionaries of integer keys and string values
        /// </item>
        /// </list>
        /// </para>
        /// </summary>
        /// <param name="id">Required, ID of the point, should be one of the first 15 PointTypeEnum items</param>
        /// <param name="name">Required, Name of the PointType Object in string form. Usually this is the string form of the enum</param>
        /// <param name="FirmwareCode">Required, Firmware Code of the Point Type</param>
        /// <param name="par">Optional, additional parameters depending on the point type</param>
        /// <returns>PointType Object</returns>
        public IPointType CreatePointType(int id, string name, int FirmwareCode, params object[] par)
        {
            IPointType createdPoint = null;

            // The id is cast without a range check. An unknown value falls to the default branch
            // and yields a plain PointType.
            switch ((PointTypeEnum)id)
            {
                case (PointTypeEnum.OnOffScheduler):
                    // Only the presence of the entry is checked. A par[0] of the wrong type
                    // passes, because "as" turns it into null.
                    if (par == null || par.Length < 1)
                    {
                        throw new DisplayException("No SchedulerStates associated to the SchedulerType!");
                    }
                    createdPoint = new SchedulerPointType(id, name, FirmwareCode, par[0] as ObservableSet<IEnumStatus>);
                    break;
                case (PointTypeEnum.ExceptionDay):
                    // Calendar schedulers need three state sets, in the order in which they are
                    // passed on to the constructor.
                    if (par == null || par.Length < 3)
                    {
                        throw new DisplayException("No SchedulerStates associated to the SchedulerType!");
                    }
                    createdPoint = new CalendarSchedulerPointType(id, name, FirmwareCode, par[0] as ObservableSet<IEnumStatus>, par[1] as ObservableSet<IEnumStatus>, par[2] as ObservableSet<IEnumStatus>);
                    break;
                case (PointTypeEnum.WeekScheduler):
                    // Occupancy schedulers need the states first and the groups second.
                    if (par == null || par.Length < 2)
                    {
                        throw new DisplayException("No SchedulerStates Or Groups associated to the SchedulerType!");
                    }
                    createdPoint = new OccupancySchedulerPointType(id, name, FirmwareCode, par[0] as ObservableSet<IEnumStatus>, par[1] as ObservableSet<IEnumStatus>);
                    break;
                case (PointTypeEnum.Preference):
                    if (par == null || par.Length < 1)
                    {
                        throw new DisplayException("No Preferences associated to the PreferenceType!");
                    }
                    createdPoint = new PreferencePointType(id, name, FirmwareCode, par[0] as ObservableSet<IPreference>);
                    break;
                case (PointTypeEnum.System):
                    if (par == null || par.Length < 1)
                    {
                        throw new DisplayException("No System items associated to the SystemType!");
                    }
                    createdPoint = new SystemPointType(id, name, FirmwareCode, par[0] as ObservableSet<ISystem>);
                    break;
                case (PointTypeEnum.Time):
                case (PointTypeEnum.Date):
                    if (par == null || par.Length < 2)
                    {
                        throw new DisplayException("No formats associated to the DateTime Type!");
                    }
                    // Date and time types are always given the SystemGroup category and menu order
                    // 0 here, whatever the source data says.
                    createdPoint = new DateTimePointType(id, name, FirmwareCode, par[0] as Dictionary<int, String>, par[1] as  Dictionary<int, String>, DisplayItemCategory.SystemGroup, 0);
                    break;
                case (PointTypeEnum.N1):
                case (PointTypeEnum.N2):
                case (PointTypeEnum.N4):
                case (PointTypeEnum.Float):
                    // Unlike the other branches, par is not checked here: a null or empty par
                    // throws a .NET exception instead of a DisplayException. A non-dictionary
                    // par[0] passes as null.
                    createdPoint = new NumericPointType(id, name, FirmwareCode, par[0] as Dictionary<int, int>);
                    break;
                default:
                    // Types that need no extra data ignore any values passed in par.
                    createdPoint = new PointType(id, name, FirmwareCode);
                    break;
            }
            return createdPoint;
        }
    }
}
