/*
 * Holds the compiled areas of the application table, one builder per area type. Area compilers
 * such as the account and alarm data point compilers write them and read them back for logging.
 * Setting a type again replaces its builder, and reading an unset type returns a new empty builder
 * instead of null.
 */
using System.Collections.Generic;
using System.Text;
using JALBERIO.Common.Displays.Compilers;

namespace JALBERIO.FX.Compilers.Displays.FixedAreas.ApplicationTable
{
    /// <summary>
    /// This class acts like a container of a lot of StringBuilder area compiled.
    /// </summary>
    internal class ApplicationTable
    {
        #region Constants

        /// <summary>
        /// Area identifiers that a compiler writes as the first two hex digits of its area.
        /// ALARM_AREA_ID and ACCOUNT_AREA_ID are used this way by the alarm data point and account
        /// compilers.
        /// </summary>
        internal const int DEVICE_AREA_ID = 6;
        internal const int N1_AREA_ID = 7;
        internal const int N2_AREA_ID = 8;
        internal const int N4_AREA_ID = 9;
        internal const int FP_AREA_ID = 10;
        internal const int LOGIC_AREA_ID = 12;
        internal const int ALARM_AREA_ID = 13;
        internal const int ACCOUNT_AREA_ID = 14;
        internal const int FOLDER_AREA_ID = 16;
        internal const int PAGE_AREA_ID = 18;
        internal const int LED_AREA_ID = 20;
        internal const int BUTTON_AREA_ID = 22;
        internal const int MULTIPLE_BUTTON_AREA_ID = 23;
        internal const int SYSTEM_AREA_ID = 29;
        internal const int PREFERENCE_AREA_ID = 28;
        internal const int LANGUAGE_AREA_ID = 40;
        internal const int ENABLE_CONDITION_AREA_ID = 41;
        internal const int SYSTEM_STRINGS_AREA_ID = 42;
        internal const int TRENDS_AREA_ID = 43;
        internal const int RESOURCE_AREA_ID = 44;
        internal const int STRING_AREA_ID = 45;
        internal const int EVENTS_MENU_AREA = 46;

        #endregion

        #region Class members

        private Dictionary<eDBTableType, StringBuilder> _areas;
        #endregion

        #region Constructor

        internal ApplicationTable()
        {
            _areas = new Dictionary<eDBTableType, StringBuilder>();
        }

        #endregion

        #region Public Members

        /// <summary>
        /// Removing an existing entry first lets a recompile overwrite an area without Add throwing
        /// on a duplicate key.
        /// </summary>
        internal void SetArea(eDBTableType type, StringBuilder area)
        {
            if (_areas.ContainsKey(type))
            {
                _areas.Remove(type);
            }
            _areas.Add(type, area);
        }

        internal StringBuilder GetArea(eDBTableType type)
        {
            StringBuilder sb = null;
            _areas.TryGetValue(type, out sb);

            if (sb == null)
            {
                // this shouldn't have happened, but it did
                sb = new StringBuilder();
            }
            return sb;
        }

        #endregion
    }

}
