using System;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Points;
using JALBERIO.Utilities.Collections;
using JALBERIO.Common.Displays.Accounts;
using System.Xml;
using JALBERIO.Utilities.Xml;
using JALBERIO.Common.Types;
using JALBERIO.Utilities;
using JALBERIO.Common.UoM;
using JALBERIO.FX.Profiles.Displays;

namespace JALBERIO.FX.Displays.Points
{
    /// <summary>
    /// Information regarding a display items
    /// </summary>
    [Serializable()]
    public class PointsInfo : IPointsInfo
    {
        #region Xml strings constants

        #region Single items

        /// <summary>
        /// Single item PointsInfo node
        /// </summary>
        public const String POINTSINFO_NODE = "PointsInfo";

        /// <summary>
        /// attribute for the max number of N1 points
        /// </summary>
        public const String A_POINTSINFO_MAX_N1_POINTS = "MaxN1Points";

        /// <summary>
        /// attribute for the max number of N2 points
        /// </summary>
        public const String A_POINTSINFO_MAX_N2_POINTS = "MaxN2Points";

        /// <summary>
        /// attribute for the max number of N4 points
        /// </summary>
        public const String A_POINTSINFO_MAX_N4_POINTS = "MaxN4Points";

        /// <summary>
        /// attribute for the max number of Float points
        /// </summary>
        public const String A_POINTSINFO_MAX_FLOATING_POINTS = "MaxFloatPoints";

        /// <summary>
        /// attribute for the max number of Enum points
        /// </summary>
        public const String A_POINTSINFO_MAX_ENUM_POINTS = "MaxEnumPoints";

        /// <summary>
        /// attibute for the max number of digit per point
        /// </summary>
        public const String A_POINTSINFO_MAX_DATA_SIZE = "MaxDatasize";

        /// <summary>
        /// Maximum number of decimal points managed by the current firmware version
        /// </summary>
        public const String A_POINTSINFO_MAX_DECIMAL_DIGITS = "MaxDecimalDigits";

        /// <summary>
        /// Attribute for the first usable position in a page
        /// </summary>
        public const String A_POINTSINFO_STARTING_COLUMN = "StartingColumn";

        /// <summary>
        /// Attribute for the first usable line in a page
        /// </summary>
        public const String A_POINTSINFO_STARTING_ROW = "StartingRow";

        /// <summary>
        /// Attribute for enabling/disabling the possibility to edit the UoM Labels
        /// </summary>
        public const String A_POINTSINFO_CAN_EDIT_UOM_LABEL = "CanEditUoM";

        /// <summary>
        /// Maximum number of schedulers to be admitted in Device Diff Page
        /// </summary>
        public const String A_POINTSINFO_MAX_SCHEDULERS_LENGTH = "MaxSchedulersLength";

        /// <summary>
        /// Maximum number of characters for Point value, useful for the PrettyView Preview
        /// </summary>
        public const String A_POINTSINFO_MAX_POINT_VALUE_LENGTH = "MaxValueLength";

        #endregion

        #region Multiple items

        /// <summary>
        /// Node for the conversion function
        /// </summary>
        public const String CONVERSION_FUNCTION_NODE = "ConversionFunctions/ConversionFunction";

        /// <summary>
        /// Attribute for the firmware code of the Conversion function
        /// </summary>
        public const String A_CONVERSION_FUNCTION_FW_CODE = "FWCode";

        /// <summary>
        /// Attribute for the Id of the Conversion function
        /// </summary>
        public const String A_CONVERSION_FUNCTION_ID = "ID";

        /// <summary>
        /// Node for the UoM Systems
        /// </summary>
        public const String UoM_SYSTEM_NODE = "SupportedUoMSystems/UoMSystem";

        /// <summary>
        /// Attribute for the Id of an UoMSystems
        /// </summary>
        public const String A_UoM_SYSTEM_ID = "ID";

        /// <summary>
        /// attribute for the dateformants record (day, month, year)
        /// </summary>
        public const String DATE_FORMATS_NODE = "PointTypes/DateFormats/Format";

        /// <summary>
        /// Node for single point data points
        /// </summary>
        public const String POINTTYPE_NODE = "PointTypes/PointType";

        /// <summary>
        /// attibute for a point type id
        /// </summary>
        public const String A_POINTTYPE_ID = "ID";

        /// <summary>
        /// attribute for a point type
        /// </summary>
        public const String A_POINTTYPE_TYPE = "Type";

        /// <summary>
        /// attribute for a point type
        /// </summary>
        public const String A_POINTTYPE_FirmwareCode = "FWCode";

        /// <summary>
        /// Preference to node 
        /// </summary>
        public const String PREFERENCE_NODE = "Preferences/Preference";

        /// <summary>
        /// Prefernce Id
        /// </summary>
        public const String A_PREFERENCE_ID = "ID";

        /// <summary>
        /// Preference code
        /// </summary>
        public const String A_PREFERENCE_CODE = "Code";

        /// <summary>
        /// Preference name
        /// </summary>
        public const String A_PREFERENCE_NAME = "Name";

        /// <summary>
        /// Preference Text ID
        /// </summary>
        public const String A_PREFERENCE_TEXT_ID = "TextId";

        /// <summary>
        /// Preference Text ID
        /// </summary>
        public const String A_PREFERENCE_STATUS_TEXT_ID = "TextId";

        /// <summary>
        /// Preference category ID
        /// </summary>
        public const String A_PREFERENCE_CATEGORY_ID = "CategoryId";

        /// <summary>
        /// Attribute for indicatring the order of the preference in the menu
        /// </summary>
        public const String A_PREFERENCE_ORDER_IN_MENU = "OrderInMenu";

        /// <summary>
        /// System items node
        /// </summary>
        public const String SYSTEM_NODE = "Systems/System";

        /// <summary>
        /// System id
        /// </summary>
        public const String A_SYSTEM_ID = "ID";

        /// <summary>
        /// System code
        /// </summary>
        public const String A_SYSTEM_CODE = "Code";

        /// <summary>
        /// System name
        /// </summary>
        public const String A_SYSTEM_NAME = "Name";

        /// <summary>
        /// System Text Id
        /// </summary>
        public const String A_SYSTEM_TEXT_ID = "TextId";

        /// <summary>
        /// System category ID
        /// </summary>
        public const String A_SYSTEM_CATEGORY_ID = "CategoryId";

        /// <summary>
        /// Attribute for indicatring the order of the system in the menu
        /// </summary>
        public const String A_SYSTEM_ORDER_IN_MENU = "OrderInMenu";

        /// <summary>
        /// System min
        /// </summary>
        public const String A_SYSTEM_MIN = "Min";

        /// <summary>
        /// System max
        /// </summary>
        public const String A_SYSTEM_MAX = "Max";

        /// <summary>
        /// States node
        /// </summary>
        public const String STATE_NODE = "States/State";

        /// <summary>
        /// Attribute for the Value of the status
        /// </summary>
        public const String A_STATE_CODE = "Value";

        /// <summary>
        /// Attribute for the name of the status
        /// </summary>
        public const String A_STATE_NAME = "Name";

        /// <summary>
        /// groups node
        /// </summary>
        public const String GROUP_NODE = "Groups/Group";

        /// <summary>
        /// Attribute for the value of the group
        /// </summary>
        public const String A_GROUP_CODE = "Value";

        /// <summary>
        /// Attribute for the name of the group
        /// </summary>
        public const String A_GROUP_NAME = "Name";

        /// <summary>
        /// list of months
        /// </summary>
        public const String A_MONTHS_NAME = "Months";

        /// <summary>
        /// list of days
        /// </summary>
        public const String A_DAYS_NAME = "Days";

        /// <summary>
        /// format node
        /// </summary>
        public const String FORMAT_NODE = "Formats/Format";

        /// <summary>
        /// Attribute for the Value of the format
        /// </summary>
        public const String A_FORMAT_CODE = "Value";

        /// <summary>
        /// Attribute for the Mask of the value format
        /// </summary>
        public const String A_FORMAT_MASK = "Mask";

        /// <summary>
        /// Attribute for the Value of the category id for the date time point type
        /// </summary>
        public const String A_DT_CATEGORY_ID = "CategoryId";

        /// <summary>
        /// Attribute for indicating order ID for the date Time Point type
        /// </summary>
        public const String A_DT_ORDER_IN_MENU = "OrderInMenu";

        /// <summary>
        /// Separators node
        /// </summary>
        public const String SEPARATOR_NODE = "Separators/Separator";

        /// <summary>
        /// Attribute for the Value of the separator
        /// </summary>
        public const String A_SEPARATOR_CODE = "Value";

        /// <summary>
        /// Attribute for the value of the separator
        /// </summary>
        public const String A_SEPARATOR_VALUE = "Char";


        #endregion

        #region APD

        /// <summary>
        /// Attribute and node names used when points and schedulers are written to or read from the
        /// point document; the serializers refer to these names, so renaming one changes the stored
        /// format.
        /// </summary>
        public const String APD_POINTS = "Points";

        public const String APD_POINT = "Point";

        public const String APD_POINT_ID = "Id";

        public const String APD_POINT_TYPE = "TypeId";

        public const String APD_POINT_NAME = "Name";

        public const String APD_POINT_NAME_LOCATION = "Location";

        public const String APD_POINT_VALUE = "Value";

        /// <summary>
        /// Same text as APD_POINT_NAME_LOCATION: the name, value and unit labels each keep their
        /// position in a "Location" attribute under their own node.
        /// </summary>
        public const String APD_POINT_VALUE_LOCATION = "Location";

        public const String APD_POINT_UOM = "UoM";

        public const String APD_POINT_UOM_LOCATION = "Location";

        public const String APD_DATAPOINT = "DataPoint";

        public const String APD_DATAPOINT_LABEL = "LabelId";

        public const String APD_DATAPOINT_READONLY = "ReadOnly";

        public const String APD_DATAPOINT_PWDLEVEL = "PwdLevelId";

        public const String APD_DATAPOINT_APPITEMID = "AppItemKey";

        public const String APD_DATAPOINT_SNVT = "SNVT";

        public const String APD_DATAPOINT_SEND_INVALID = "SendInvalid";

        public const String APD_DATAPOINT_INVALIDLABEL = "InvalidLabelId";

        public const String APD_DATAPOINT_DATASIZE = "Size";

        public const String APD_DATAPOINT_MIN = "Min";

        public const String APD_DATAPOINT_MAX = "Max";

        public const String APD_DATAPOINT_OBJECT_KEY = "ObjItemKey";

        public const String APD_DATAPOINT_REPRESENTATIONS = "Representations";

        public const String APD_DATAPOINT_REPRESENTATION = "Representation";

        public const String APD_DATAPOINT_DECIMAL_DIGITS = "DecDigits";

        public const String APD_DATAPOINT_UOM_SYSTEM = "UoMSystem";

        public const String APD_DATAPOINT_UOM_LABEL = "UoMLabelId";

        public const String APD_DATAPOINT_UOM_CONVERSION = "ConversionId";

        public const String APD_DATAPOINT_REPRESENTATION_SELECTED = "Selected";

        public const String APD_DATAPOINT_STATUSES = "States";

        public const String APD_DATAPOINT_STATUS = "State";

        /// <summary>
        /// State entries use "Value" for their code and "TextId" for their caption, the same names
        /// the States/State node of the point types uses.
        /// </summary>
        public const String APD_DATAPOINT_STATUS_ID = "Value";

        public const String APD_DATAPOINT_STATUS_NAME = "TextId";

        public const String APD_DATAPOINT_LANGUAGE_ID = "LanguageId";

        public const String APD_DATAPOINT_STATUS_ISDEFAULT = "IsDefault";

        public const String APD_DATAPOINT_FORMATID = "FormatId";

        public const String APD_DATAPOINT_SEPARATORID = "SeparatorId";

        public const String APD_DATAPOINT_PREFERENCEID = "PreferenceId";

        public const String APD_DATAPOINT_SYSTEMID = "SystemId";

        public const String APD_SCHEDULERS = "Schedulers";

        public const String APD_SCHEDULER = "Scheduler";

        public const String APD_SCHEDULER_ACTIVE = "IsActive";

        public const String APD_SCHEDULER_TEXT_ID = "TextId";

        public const String APD_SCHEDULER_RELATEDPOINT = "AppItemKey";

        public const String APD_SCHEDULER_SNVT = "SNVT";

        public const String APD_SCHEDULER_EDITPWD = "EditPwdLevelId";

        public const String APD_SCHEDULER_VIEWPWD = "ViewPwdLevelId";
        #endregion

        #endregion

        #region Members

        /// <summary>
        /// Maximum number of N1 points
        /// </summary>
        private int _maxN1Points;

        /// <summary>
        /// Maximum number of N2 points
        /// </summary>
        private int _maxN2Points;

        /// <summary>
        /// Maximum number of N4 points 
        /// </summary>
        private int _maxN4Points;

        /// <summary>
        /// Maximum number of floating points
        /// </summary>
        private int _maxFloatPoints;

        /// <summary>
        /// Maximum number of Logic (enum) points
        /// </summary>
        private int _maxLogicPoints;

        /// <summary>
        /// Maximum size of point
        /// </summary>
        private int _maxDatasize;

        /// <summary>
        /// Maximum length of a point
        /// </summary>
        private int _maxPointLength;

        /// <summary>
        /// Maximum decimal digits for point
        /// </summary>
        private int _maxDecimalDigits;

        /// <summary>
        /// Starting column
        /// </summary>
        private int _startingColumn;

        /// <summary>
        /// Starting row
        /// </summary>
        private int _startingRow;

        /// <summary>
        /// Can edit Uom
        /// </summary>
        private bool _canEditUomLabel;

        /// <summary>
        /// Maximum number of scheduler items assignable to a Device XXX Page
        /// </summary>
        private int _maxSchedulersLength;

        /// <summary>
        /// Maximum value size
        /// </summary>
        private int _maxValueLength;

        /// <summary>
        /// Supported device point types
        /// </summary>
        private ObservableSet<IPointType> _supportedPointTypes;

        /// <summary>
        /// Supported UoM systems
        /// </summary>
        private ObservableSet<eMeasureSystem> _supportedUoMSystems;

        #endregion

        #region C-Tor

        /// <summary>
        /// Construct a Point info with the suppiled information
        /// </summary>
        /// <param name="maxN1">Maximum number of N1 points</param>
        /// <param name="maxN2">Maximum number of N2 points</param>
        /// <param name="maxN4">Maximum number of N4 points</param>
        /// <param name="maxFloat">Maximum number of floating points</param>
        /// <param name="maxLogic">Maximum number of logic points</param>
        /// <param name="maxDataSize">Maximum data size for points</param>
        /// <param name="maxDecimalDigits">Maximum number of decimals</param>
        /// <param name="maxPointLength">Maximum length of point</param>
        /// <param name="startingColumn">Starting column</param>
        /// <param name="startingRow">starting row</param>
        /// <param name="maxSchedulersLength">Maximum number of schedulers assignable to a device xxx page</param>
        /// <param name="maxValueLength">Maximum value size</param>
        /// <param name="canEditUoMLabel">Can edit UoM Label</param>
        /// <param name="supportedPoints">Collections of supported point types</param>
        /// <param name="supportedUoMSystems">Supported Measure Systems</param>
        internal PointsInfo(int maxN1, int maxN2, int maxN4, int maxFloat, int maxLogic, int maxDataSize, int maxDecimalDigits, int maxPointLength, int startingColumn, int startingRow, int maxSchedulersLength, int maxValueLength, bool canEditUoMLabel, ObservableSet<IPointType> supportedPoints, ObservableSet<eMeasureSystem> supportedUoMSystems)
        {
            // Values are stored exactly as passed, with no range check, so a zero or negative
            // limit passes straight through to callers and to GetMin and GetMax.
            _maxN1Points = maxN1;
            _maxN2Points = maxN2;
            _maxN4Points = maxN4;
            _maxFloatPoints = maxFloat;
            _maxLogicPoints = maxLogic;
            _maxDatasize = maxDataSize;
            _maxPointLength = maxPointLength;
            _maxDecimalDigits = maxDecimalDigits;
            _startingColumn = startingColumn;
            _startingRow = startingRow;

            // The sets are kept by reference, not copied, so later changes by whoever built them
            // show up here and in SupportedPointTypes.
            _supportedPointTypes = supportedPoints;
            _supportedUoMSystems = supportedUoMSystems;
            _canEditUomLabel = canEditUoMLabel;

            _maxSchedulersLength = maxSchedulersLength;
            _maxValueLength = maxValueLength;
        }
     
        #endregion

        #region IPointInfo Members
        /// <summary>
        /// Gets the maximum number of N1 points
        /// </summary>
        public int MaxN1Points
        {
            get 
            {
                return _maxN1Points;
            }
        }

        /// <summary>
        /// Gets the maximum number of N2 points
        /// </summary>
        public int MaxN2Points
        {
            get
            {
                return _maxN2Points;
            }
        }

        /// <summary>
        /// Gets the maximum number of N4 points
        /// </summary>
        public int MaxN4Points
        {
            get
            {
                return _maxN4Points;
            }
        }

        /// <summary>
        /// Gets the maximum number of floating points
        /// </summary>
        public int MaxFloatPoints
        {
            get
            {
                return _maxFloatPoints;
            }
        }

        /// <summary>
        /// Gets the maximum number of ENUM points
        /// </summary>
        public int MaxLogicPoints
        {
            get
            {
                return _maxLogicPoints;
            }
        }

        /// <summary>
        /// Gets the maximum datasize of a point
        /// </summary>
        public int MaxDatasize
        {
            get
            {
                return _maxDatasize;
            }
        }
        /// <summary>
        /// Gets the maximum number of schedulers available
        /// </summary>
        public int MaxSchedulersLength
        {
            get
            {
                return _maxSchedulersLength;
            }
        }

        /// <summary>
        /// Gets the maximum length of a point
        /// </summary>
        public int MaxPointLength
        {
            get
            {
                return _maxPointLength;
            }
        }

        /// <summary>
        /// Gets the maximum length of a label (>0 for Pretty View displays)
        /// </summary>
        public int MaxValueLength
        {
            get
            {
                return _maxValueLength;
            }
        }

        /// <summary>
        /// Gets the maximum decimal points a point can have
        /// </summary>
        public int MaxDecimalPoints
        {
            get
            {
                return _maxDecimalDigits;
            }
        }

        /// <summary>
        /// Gets the supported point types
        /// </summary>
        public ObservableSet<IPointType> SupportedPointTypes
        {
            get
            {
                return _supportedPointTypes;
            }
        }

        /// <summary>
        /// Gets the supported measure systems
        /// </summary>
        public ObservableSet<eMeasureSystem> SupportedUoMSystems
        {
            get
            {
                return _supportedUoMSystems;
            }
        }
       
        /// <summary>
        /// Gets a point type with the given id
        /// </summary>
        /// <param name="type">Type Id of the point type to find</param>
        /// <returns>PointType object or null if no point type was found</returns>
        public IPointType GetPointType(PointTypeEnum type)
        {
            // Returns the first supported type whose Id matches, or null when none matches; if the
            // set holds two entries with the same Id, only the first is found.
            return _supportedPointTypes.Find(delegate(IPointType x) { return x.Id == type; });
        }

        /// <summary>
        /// Gets a boolean value for enabling/disabling the UoM label edit for user
        /// </summary>
        public bool CanEditUoMLabel
        {
            get
            {
                return _canEditUomLabel;
            }
        }
        #endregion

        #region Internal properties

        /// <summary>
        /// Gets the starting column for a display item creation
        /// </summary>
        internal int StartingColumn
        {
            get
            {
                return _startingColumn;
            }
        }

        /// <summary>
        /// Gets the starting row for a display item creation
        /// </summary>
        internal int StartingRow
        {
            get
            {
                return _startingRow;
            }
        }
        #endregion

        #region Private Methods

        /// <summary>
        /// Gets the maximum number of decimals to be displayed for a numeric type
        /// </summary>
        /// <param name="numType">Numeric Type of the information to query</param>
        /// <returns>an integer value</returns>
        internal int GetMaxDecimals(INumericType numType)
        {
            // 99 acts as "no limit from the type" when numType is null, so the result then equals
            // _maxDecimalDigits.
            int decimals = 99;
            if (numType != null)
            {
                // Only the unit entry for the primary system is used, so the decimals of other
                // measure systems never count here. The indexer may fail when the type has no such
                // entry.
                decimals = numType.UnitsOfMeasures[eMeasureSystem.SI].Decimals;
            }

            // Never more than the display allows: a type with 3 decimals on a display with
            // _maxDecimalDigits 2 gives 2.
            return Math.Min(decimals, _maxDecimalDigits);
        }

        /// <summary>
        /// Gets the minimum value available
        /// </summary>
        /// <param name="numType">Numeric Type of the information to query</param>
        /// <returns>a double value</returns>
        internal double GetMin(INumericType numType)
        {
            // One digit fewer than the data size, so the minus sign fits in the same width. With
            // _maxDatasize 4 this builds "999", and the parse gives -999.
            String allNines = new String('9', _maxDatasize - 1);
            // A _maxDatasize of 1 gives an empty string, so the text parsed is "-" alone and
            // Double.Parse throws FormatException. A value of 0 or less makes the String
            // constructor throw first.
            double fromDataSize = Double.Parse("-" + allNines);

            // Without a numeric type the lower bound is 0, so the result is never negative in that
            // case.
            double fromType = 0.0;
            if (numType != null)
            {
                fromType = numType.Min.InternalValue;
            }

            // The tighter, that is larger, of the two lower bounds wins: a type min of -50 with a
            // size bound of -999 gives -50.
            double min = Math.Max(fromDataSize, fromType);

            return min;
        }
        /// <summary>
        /// Gets the maximum value available
        /// </summary>
        /// <param name="numType">Numeric Type of the information to query</param>
        /// <returns>a double value</returns>
        internal double GetMax(INumericType numType)
        {
            // All digits are free for a positive value: _maxDatasize 4 gives 9999. A size of 0
            // gives an empty string, and Double.Parse throws on it.
            String allNines = new String('9', _maxDatasize);
            double fromDataSize = Double.Parse(allNines);

            // Double.MaxValue makes the size-derived bound win when there is no numeric type.
            double fromType = Double.MaxValue;
            if (numType != null)
            {
                fromType = numType.Max.InternalValue;
            }

            // The smaller upper bound wins: a type max of 120000 with data size 4 gives 9999.
            double max = Math.Min(fromDataSize, fromType);

            return max;
        }

        #endregion

        /// <summary>
        /// True only for the N1, N2, N4 and float point types; logic, scheduler, preference, system
        /// and date types are not numeric.
        /// </summary>
        internal static bool IsNumericPoint(PointTypeEnum type)
        {
            bool isNumeric = false;

            switch (type)
            {
                case (PointTypeEnum.N1):
                case (PointTypeEnum.N2):
                case (PointTypeEnum.N4):
                case (PointTypeEnum.Float):
                    isNumeric = true;
                    break;
                default:
                    isNumeric = false;
                    break;
            }
            return isNumeric;
        }

        /// <summary>
        /// Numeric types plus logic points and the three scheduler types count as control points.
        /// Preference, system and date/time types do not.
        /// </summary>
        internal static bool IsControlPoint(PointTypeEnum type)
        {
            bool isControlPoint = false;

            switch (type)
            {
                case (PointTypeEnum.N1):
                case (PointTypeEnum.N2):
                case (PointTypeEnum.N4):
                case (PointTypeEnum.Float):
                case (PointTypeEnum.Enum):
                case (PointTypeEnum.WeekScheduler):
                case (PointTypeEnum.ExceptionDay):
                case (PointTypeEnum.OnOffScheduler):
                    isControlPoint = true;
                    break;
                default:
                    isControlPoint = false;
                    break;
            }

            return isControlPoint;
        }
    }
}
