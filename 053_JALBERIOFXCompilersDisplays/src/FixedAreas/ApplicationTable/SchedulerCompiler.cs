/*
 * Serializes the application's active schedulers into three hex streams, one each for calendar
 * (exception-day), on/off and week schedulers, and stores them on the application's scheduler
 * container. PageCompiler later reads those streams to build one scheduler page per type that has
 * active schedulers. Each record begins with the scheduler's firmware type code, a 00 selector
 * byte and the packed view/edit password levels; the remaining fields differ by type. The three
 * passes are independent and each overwrites only its own stream, leaving an empty string when no
 * active scheduler of that type exists.
 */
using System;
using System.Text;

using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Schedulers;
using JALBERIO.Common.Displays.Compilers;
using JALBERIO.Common.Application.Compiler;
using JALBERIO.Common.Displays.Points;

namespace JALBERIO.FX.Compilers.Displays.FixedAreas.ApplicationTable
{
    internal class SchedulerCompiler: IAreaCompiler
    {
        #region Constructor
            
        /// <summary>
        /// Caches the character info and scheduler container from the application; SetApplication
        /// refreshes both, while the compiling dictionary kept here supplies each scheduler's
        /// application reference.
        /// </summary>
        public SchedulerCompiler(IDisplayApplication app, ICompilingDictionary compDictionary)
        {
            _application = app;
            _ctrlAppDictionary = compDictionary;
            _charsInfo = _application.Display.CharactersInfo as ICompilableCharactersInfo;
            _schedulerContainer = (app as ICompilableDisplayApplication).SchedulersContainer;
        }
        #endregion

        #region Public methods
        public void Compile()
        {
            this._compileCalendarScheduler();
            this._compileOnOffScheduler();
            this._compileWeekScheduler();
        }
        #endregion

        #region Private methods

        /// <summary>
        /// One on/off record per active on/off scheduler, in the application's scheduler order:
        /// type code, selector, levels, status count with alternate flag, ENUM_STATUS offset,
        /// application reference, MENU offset.
        /// </summary>
        private void _compileOnOffScheduler()
        {
            StringBuilder _onOffStreamSB = new StringBuilder();
            Int32 levels, alternate;

            foreach (IApplicationScheduler sch in this._application.ApplicationSchedulers)
            {
                if ((sch.Type.Id == PointTypeEnum.OnOffScheduler) && sch.IsActive)
                {
                    ICompilableScheduler compilableSch = sch as ICompilableScheduler;
                    _onOffStreamSB.Append(_charsInfo.ToHex((sch.Type as IFirmwareItem).FirmwareCode, 2));
                    _onOffStreamSB.Append("00"); // Dummy selector
                    // The view level Id fills the high four bits and the edit level Id the low
                    // four, e.g. view 2 and edit 3 give 0x23 (35).
                    levels = (sch.ViewPasswordLevel.Id << 4) | sch.EditPasswordLevel.Id;
                    _onOffStreamSB.Append(_charsInfo.ToHex(levels, 2));
                    // Status count with bit 7 set for alternate schedulers, e.g. 3 alternating
                    // statuses give 131 (0x83).
                    alternate = compilableSch.Statuses.Count;
                    if (compilableSch.IsAlternate)
                    {
                        alternate = alternate | 128;
                    }
                    _onOffStreamSB.Append(_charsInfo.ToHex(alternate, 2));
                    _onOffStreamSB.Append((compilableSch as ICompilableScheduler).GetOffset(eDBTableType.ENUM_STATUS));
                    _onOffStreamSB.Append(this._ctrlAppDictionary.GetApplicationReference(compilableSch.ItemKey));
                    _onOffStreamSB.Append((sch as ICompile).GetOffset(eDBTableType.MENU));
                }
            }
            this._schedulerContainer.OnOffSchedulerStream = _onOffStreamSB.ToString();
        }

        /// <summary>
        /// Week records put the group count before the application reference and MENU offset, then
        /// the ENUM_STATUS offset and the alternate byte, then one MENU offset and value pair per
        /// group; the field order differs from on/off records.
        /// </summary>
        private void _compileWeekScheduler()
        {
            StringBuilder _weekStreamSB = new StringBuilder();
            Int32 statusNumber, levels, alternate;

            foreach (IApplicationScheduler sch in this._application.ApplicationSchedulers)
            {
                if ((sch.Type.Id == PointTypeEnum.WeekScheduler) && sch.IsActive)
                {
                    ICompilableWeekScheduler compilableSch = sch as ICompilableWeekScheduler;
                    statusNumber = compilableSch.Groups.Count; 
                    _weekStreamSB.Append(_charsInfo.ToHex((sch.Type as IFirmwareItem).FirmwareCode, 2));
                    _weekStreamSB.Append("00"); // Dummy selector
                    levels = (sch.ViewPasswordLevel.Id << 4) | sch.EditPasswordLevel.Id;
                    _weekStreamSB.Append(_charsInfo.ToHex(levels, 2));
                    _weekStreamSB.Append(_charsInfo.ToHex(statusNumber, 2));
                    _weekStreamSB.Append(this._ctrlAppDictionary.GetApplicationReference(compilableSch.ItemKey));
                    _weekStreamSB.Append((sch as ICompile).GetOffset( eDBTableType.MENU));
                    _weekStreamSB.Append((compilableSch as ICompilableScheduler).GetOffset(eDBTableType.ENUM_STATUS));

                    alternate = compilableSch.Statuses.Count;
                    if (compilableSch.IsAlternate)
                    {
                        alternate = alternate | 128;
                    }
                    _weekStreamSB.Append(_charsInfo.ToHex(alternate, 2));

                    // One entry per group in list order; the count written above is the same
                    // Groups.Count, so the count and the entries agree.
                    for (Int32 i = 0; i < statusNumber; i++ )
                    {
                        IEnumStatus group = compilableSch.Groups[i];
                        _weekStreamSB.Append((group as ICompile).GetOffset(eDBTableType.MENU));
                        _weekStreamSB.Append(_charsInfo.ToHex(group.Value, 2));
                    }

                }
            }
            this._schedulerContainer.WeekSchedulerStream = _weekStreamSB.ToString();
        }
        
        /// <summary>
        /// Calendar records carry the plain status count with no alternate flag, then the
        /// ENUM_STATUS offset and reference, then twelve month-name and seven weekday MENU offsets.
        /// </summary>
        private void _compileCalendarScheduler()
        {
            StringBuilder _calendarStreamSB = new StringBuilder();
            Int32 levels;

            foreach (IApplicationScheduler sch in this._application.ApplicationSchedulers)
            {
                if ((sch.Type.Id == PointTypeEnum.ExceptionDay) && sch.IsActive)
                {
                    ICompilableCalendarScheduler compilableSch = sch as ICompilableCalendarScheduler;
                    _calendarStreamSB.Append(_charsInfo.ToHex((sch.Type as IFirmwareItem).FirmwareCode, 2));
                    _calendarStreamSB.Append("00"); // Dummy selector
                    levels = (sch.ViewPasswordLevel.Id << 4) | sch.EditPasswordLevel.Id;
                    _calendarStreamSB.Append(_charsInfo.ToHex(levels, 2));
                    _calendarStreamSB.Append(_charsInfo.ToHex(compilableSch.Statuses.Count, 2));
                    _calendarStreamSB.Append((compilableSch as ICompilableCalendarScheduler).GetOffset(eDBTableType.ENUM_STATUS));
                    _calendarStreamSB.Append(this._ctrlAppDictionary.GetApplicationReference(compilableSch.ItemKey));
                    // Reads exactly twelve month names and seven weekdays by position, so both
                    // collections need at least that many entries.
                    for (Int32 i = 0; i < 12; i++)
                    {
                        IEnumStatus item = compilableSch.MonthNames[i];
                        _calendarStreamSB.Append((item as ICompile).GetOffset(eDBTableType.MENU));
                    }
                    for (Int32 i = 0; i < 7; i++)
                    {
                        IEnumStatus item = compilableSch.WeekDays[i];
                        _calendarStreamSB.Append((item as ICompile).GetOffset(eDBTableType.MENU));
                    }
                }
            }
            // Overwrites the previous calendar stream; PageCompiler uses it only when at least one
            // calendar scheduler is active.
            this._schedulerContainer.CalendarSchedulerStream = _calendarStreamSB.ToString();
        }
        #endregion

        #region IAreaCompiler Members
        /// <summary>
        /// Do not use this method because it should be called if and only if
        /// all compilers of the application exits and the Header Area was
        /// compiled.
        /// </summary>
        /// <param name="logEnabled">Not used</param>
        /// <returns>null</returns>
        public StringBuilder Compile(Boolean logEnabled)
        {
            // Same three passes as the parameterless Compile; the results go to the scheduler
            // container, not the return value.
            this._compileCalendarScheduler();
            this._compileOnOffScheduler();
            this._compileWeekScheduler();
            return null;
        }

        /// <summary>
        /// This compiler does not implement a log yet.
        /// </summary>
        /// <param name="type">The format type required.</param>
        /// <returns>null</returns>
        public StringBuilder GetLog(eLogFormat type)
        {
            return null;
        }

        /// <summary>
        /// Set Application to Compile
        /// </summary>
        /// <param name="app">IDisplayApplication</param>
        public void SetApplication(IDisplayApplication app)
        {
            // Only the application, character info and container are replaced; the compiling
            // dictionary from the constructor stays.
            _application = app;
            _charsInfo = _application.Display.CharactersInfo as ICompilableCharactersInfo;
            _schedulerContainer = (app as ICompilableDisplayApplication).SchedulersContainer;
        }
        #endregion

        #region Private fields

        private IDisplayApplication _application;
        private ICompilableSchedulerContainer _schedulerContainer;
        /// <summary>
        /// Resolves each scheduler's ItemKey to the application reference written into its record.
        /// </summary>
        private ICompilingDictionary _ctrlAppDictionary;
        private ICompilableCharactersInfo _charsInfo;

        #endregion
    }
}
