/*
 * Builds display points for a page from strings, preferences, systems, string sources, application
 * items and date/time point types, and pairs each point with a data point made from the same
 * object. CreatePoints places a list of items one below another from the page's starting location
 * and asks the page whether each can be added, collecting error flags and the items that failed.
 * CreatePoint first calls CreateDataPoint and returns null when that does. It then picks the point
 * class by testing the object's runtime type in the same order CreateDataPoint does. Numeric items
 * are screened by IsSNVTSupported and get one representation per selected measurement system from
 * BuildNumericRepresentation.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using JALBERIO.Common.Items;
using JALBERIO.Common.Types;
using JALBERIO.FX.Displays.Pages;
using JALBERIO.Common.Displays.Pages;
using JALBERIO.Common.Displays.Points;
using JALBERIO.Common.Displays.Accounts;
using JALBERIO.Common.Displays;
using JALBERIO.Common.UoM;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.FX.Displays.Defaults;
using JALBERIO.FX.Displays.Languages;

namespace JALBERIO.FX.Displays.Points
{
    /// <summary>
    /// Implements IPointsBuilder. Every setting it reads (points info, characters, languages,
    /// accounts, selected unit systems) comes through the one display application held below, so
    /// results follow that application's current state.
    /// </summary>
    [Serializable]
    public class PointsBuilder : IPointsBuilder
    {
        /// <summary>
        /// Display application shared by all methods; every lookup of point types, text and limits
        /// goes through its Display.
        /// </summary>
        private IDisplayApplication _displayAppl = null;

        #region Constructor

        /// <summary>
        /// Internal, so instances are created inside this assembly with the display application
        /// they will read from.
        /// </summary>
        internal PointsBuilder(IDisplayApplication displayApp)
        {
            _displayAppl = displayApp;
        }

        #endregion

        #region Methods

        /// <summary>
        /// Returns the points that the page accepts or that only lack room; each rejected item ends
        /// up in errorItems, and errors combines one flag per kind of failure.
        /// </summary>
        public IList<IPoint> CreatePoints(Location pointLocation,
            Boolean automaticFitting,
            IList<IApplicationItem> appItems,
            IPage iPage,
            out PointCreationErrors errors,
            out IList<IApplicationItem> errorItems)
        {
            errors = PointCreationErrors.None;
            errorItems = new List<IApplicationItem>();
            // The page must be the concrete Page type, because GetInitLocation, CheckAdding and
            // GetRowIncrement are called on it directly.
            Page page = iPage as Page;

            Location initLocation = page.GetInitLocation(pointLocation);

            List<IPoint> tmpPoints = null;
            tmpPoints = new List<IPoint>();

            // The column stays fixed for the whole list; only the row moves.
            Int32 column = initLocation.X;
            Int32 row = initLocation.Y;


            foreach (IApplicationItem appItem in appItems)
            {
                // Each item is tried at the current row. A rejected item does not advance the row,
                // so the next item is tried at the same place. With start row 3, increment 2 and
                // the second of three items rejected: row 3, then row 5 rejected, then the third
                // at row 5.
                Location loc = new Location(column, row);
                IPoint tmpPoint = CreatePoint(loc, appItem);
                PointAddingErrors test = PointAddingErrors.None;
                // The page reports a single PointAddingErrors value for this point, and the switch
                // below maps it onto the matching PointCreationErrors flag.
                page.CheckAdding(tmpPoint, out test);
                Boolean ok = false;

                // A value not listed in this switch leaves ok false, so the item is dropped
                // without a flag or an entry in errorItems.
                switch (test)
                {
                    case PointAddingErrors.None:
                        ok = true;
                        break;

                    // Lack of room is reported but not fatal: the point is still kept and
                    // returned, and the item is also listed in errorItems.
                    case PointAddingErrors.NoRoom:
                    case PointAddingErrors.TooMuchPoints:
                        ok = true;
                        errors |= PointCreationErrors.NoRoom;
                        errorItems.Add(appItem);
                        break;

                    // This and the cases after it reject the point, so it is neither adjusted nor
                    // returned.
                    case PointAddingErrors.AlreadyExists:
                        errors |= PointCreationErrors.AlreadyExists;
                        errorItems.Add(appItem);
                        break;

                    case PointAddingErrors.BackgroundNotEmpty:
                        errors |= PointCreationErrors.BackgroundNotEmpty;
                        errorItems.Add(appItem);
                        break;

                    case PointAddingErrors.NoAccessRight:
                        errors |= PointCreationErrors.NoAccessRight;
                        errorItems.Add(appItem);
                        break;

                    case PointAddingErrors.NoAccount:
                        errors |= PointCreationErrors.NoAccount;
                        errorItems.Add(appItem);
                        break;

                    case PointAddingErrors.NoBackground:
                        errors |= PointCreationErrors.NoBackground;
                        errorItems.Add(appItem);
                        break;

                    case PointAddingErrors.ReadOnly:
                        errors |= PointCreationErrors.ReadOnly;
                        errorItems.Add(appItem);
                        break;

                    case (PointAddingErrors.ElementMaxNbrReached):
                        errors |= PointCreationErrors.ElementMaxNbrReached;
                        errorItems.Add(appItem);
                        break;

                    case (PointAddingErrors.NotAllowed):
                        errors |= PointCreationErrors.NotAllowed;
                        errorItems.Add(appItem);
                        break;
                }

                // Kept points include those flagged NoRoom or TooMuchPoints.
                if (ok == true)
                {
                    // Defaults for the display are applied to the point before it is returned,
                    // with automaticFitting passed through.
                    DefaultsManager.AdjustPoint(this._displayAppl.Display, tmpPoint, automaticFitting);
                    tmpPoints.Add(tmpPoint);

                    // The page decides how far apart rows are, so spacing follows the page rather
                    // than the point's own size.
                    row += page.GetRowIncrement();
                }
            }

            return tmpPoints;
        }


        /// <summary>
        /// Returns null when no data point can be built, or when an application item has a
        /// scheduler type other than NoScheduler.
        /// </summary>
        public IPoint CreatePoint(Location pointLocation, Object obj)
        {
            // The data point is built first. A null from it, such as for a read-only or
            // unsupported application item, stops point creation here.
            IDataPoint tmpDataPoint = this.CreateDataPoint(obj);

            if (tmpDataPoint == null)
            {
                return null;
            }

            IPoint tmpPoint = null;
            // Maximum point length from the display, used as the point length for every kind below
            // and also as the value length for preference, system and enum points.
            Int32 maxLength = this._displayAppl.Display.PointsInfo.MaxPointLength;

            PointsInfo pointsInfo = this._displayAppl.Display.PointsInfo as PointsInfo;
            Int32 col = pointLocation.X;
            Int32 row = pointLocation.Y;

            // A requested column or row before the starting column or row configured for the
            // display moves up to it; one at or after it is kept. For example, StartingRow 2 with a
            // requested row of 0 gives row 2, and with a requested row of 7 keeps row 7.
            if (pointsInfo.StartingColumn > col)
            {
                col = pointsInfo.StartingColumn;
            }

            if (pointsInfo.StartingRow > row)
            {
                row = pointsInfo.StartingRow;
            }
            pointLocation = new Location(col, row);

            // String is tested first so a plain text label always becomes a TextPoint.
            if (obj is String)
            {
                IPointType text = this._displayAppl.Display.PointsInfo.GetPointType(PointTypeEnum.Text);
                tmpPoint = new TextPoint(text, pointLocation, maxLength, tmpDataPoint);
            }

            else if (obj is IPreference)
            {
                // Preference associated to a point on the instance
                IPointType preferenceType = this._displayAppl.Display.PointsInfo.GetPointType(PointTypeEnum.Preference);
                // Preference points pass maxLength for both lengths instead of MaxDatasize.
                tmpPoint = new PreferencePoint(preferenceType,
                    pointLocation, maxLength,
                    maxLength,
                    tmpDataPoint);
            }

            else if (obj is ISystem)
            {
                // System associated to a point on the instance
                IPointType systemType = this._displayAppl.Display.PointsInfo.GetPointType(PointTypeEnum.System);
                tmpPoint = new SystemPoint(systemType,
                    pointLocation,
                    maxLength,
                    maxLength,
                    tmpDataPoint);
            }

            else if (obj is IStringSource)
            {
                // Information Source associated to a point on the instance
                IPointType infoType = this._displayAppl.Display.PointsInfo.GetPointType(PointTypeEnum.Information);
                tmpPoint = new InfoPoint(infoType,
                    pointLocation,
                    maxLength,
                    this._displayAppl.Display.PointsInfo.MaxDatasize, tmpDataPoint);
            }

            else if (obj is IApplicationItem)
            {
                // Numeric, Enumerated, Discrete or Boolean Application Item associated to a point on the instance
                IApplicationItem tmpAppItem = obj as IApplicationItem;
                // Only items without a scheduler get a point; for any other scheduler type
                // tmpPoint stays null and null is returned.
                eSchedulerType schedType = tmpAppItem.Type.TypeInfo.SchedulerType;

                if (eSchedulerType.NoScheduler == schedType)
                {
                    // A type that is not an enum is treated as numeric, and _getPointType chooses
                    // N1, N2 or N4 from its length.
                    IEnumType enumType = tmpAppItem.Type as IEnumType;

                    if (enumType == null)
                    {
                        INumericType numericType = tmpAppItem.Type as INumericType;
                        IPointType pointType = this._getPointType(numericType);
                        tmpPoint = new NumericPoint(pointType,
                            pointLocation,
                            maxLength,
                            this._displayAppl.Display.PointsInfo.MaxDatasize,
                            tmpDataPoint);
                    }

                    else
                    {
                        IPointType pointType = this._displayAppl.Display.PointsInfo.GetPointType(PointTypeEnum.Enum);
                        tmpPoint = new EnumPoint(pointType,
                            pointLocation,
                            maxLength,
                            maxLength,
                            tmpDataPoint);
                    }

                    (tmpDataPoint as ControlDataPoint).ReadOnly = tmpAppItem.ReadOnly;
                    (tmpDataPoint as ControlDataPoint).IsDisplayWritable = !tmpAppItem.ReadOnly;
                }
            }

            else if (obj is IDateTimePointType)
            {
                // The date/time point type object is itself the point's type, so no lookup in
                // PointsInfo is needed.
                IDateTimePointType date = obj as IDateTimePointType;
                tmpPoint = new DateTimePoint(date,
                    pointLocation,
                    maxLength,
                    this._displayAppl.Display.PointsInfo.MaxValueLength, tmpDataPoint);
            }

            return tmpPoint;
        }

        /// <summary>
        /// Non-numeric types always count as supported. A numeric type counts as supported when
        /// some compatible unit, in any selected measurement system, is accepted by its numeric
        /// point type. With no selected systems the result is false.
        /// </summary>
        internal Boolean IsSNVTSupported(IType type)
        {
            INumericType numType = type as INumericType;

            if (numType == null)
            {
                return true;
            }

            // Length 1 selects N1 and every other length selects N2, so a 4-byte type is checked
            // against N2 here, while BuildNumericRepresentation uses N4 for it.
            PointTypeEnum pointType = PointTypeEnum.N4;
            if (numType.Length == 1)
            {
                pointType = PointTypeEnum.N1;
            }
            else
            {
                pointType = PointTypeEnum.N2;
            }
            INumericPointType _unusedPointType = (INumericPointType)this._displayAppl.Display.PointsInfo.GetPointType(pointType);

            // Returns at the first supported unit found; the order of systems and units only
            // affects speed, not the result.
            foreach (eMeasureSystem s in this._displayAppl.SelectedUoMSystems)
            {
                List<ISystemUoM> units = numType.CompatibleUnits[s];
                foreach (ISystemUoM i in units)
                {
                    if (_unusedPointType.IsSupported(i.UnitID))
                    {
                        return true;
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// Builds a standalone date or time point of the given kind. Unlike the object overload,
        /// the location is used as given, without moving it to the starting column or row.
        /// </summary>
        public IPoint CreatePoint(Location pointLocation, PointTypeEnum type)
        {
            // Only Date and Time are accepted, because only those point types are cast to
            // IDateTimePointType.
            if ((type == PointTypeEnum.Date) || (type == PointTypeEnum.Time))
            {
                IDateTimePointType dateType = (IDateTimePointType)this._displayAppl.Display.PointsInfo.GetPointType(type);
                IDataPoint tmpDataPoint = this.CreateDataPoint(dateType);
                return new DateTimePoint(dateType, pointLocation,
                    this._displayAppl.Display.PointsInfo.MaxPointLength,
                    this._displayAppl.Display.PointsInfo.MaxValueLength, tmpDataPoint);
            }

            else
            {
                // Any other point type is rejected with an ArgumentException naming the type
                // parameter.
                throw new ArgumentException("Wrong type", "type");
            }
        }

        /// <summary>
        /// Builds the data point behind a display point from the object's runtime type. Returns
        /// null for read-only or unsupported application items, and for objects of none of the
        /// listed types.
        /// </summary>
        public IDataPoint CreateDataPoint(Object obj)
        {
            IDataPoint tmpDataPoint = null;
            IDisplay display = this._displayAppl.Display;
            IAccountsInfo accountsInfo = display.AccountsInfo;

            if (obj is String)
            {
                // Text is flattened through the display's character set and limited to the
                // display's MaxStringLength.
                string tmpString = (this._displayAppl.Display.CharactersInfo as CharactersInfo).GetFlat(obj as String, this._displayAppl.Display.MaxStringLength);
                tmpDataPoint = new TextDataPoint(tmpString, this._displayAppl as DisplayApplication);
            }

            else if (obj is IPreference)
            {
                // The preference must be the concrete Preference type; FirmwareCode, TextId and
                // PreferenceStatuses are read from it.
                Preference attribute = obj as Preference;

                // FirmwareCode 1 marks a language preference, whose statuses become
                // LanguagePreferenceStatus entries instead of plain logic statuses.
                if (attribute.FirmwareCode == 1)
                {
                    // Language point
                    ObservableSet<ILanguagePreferenceStatus> languagePreferences = new ObservableSet<ILanguagePreferenceStatus>();
                    // Statuses start without a name; only the first gets a name and language
                    // below.
                    foreach (IEnumStatus preference in attribute.PreferenceStatuses)
                    {
                        ILanguagePreferenceStatus language = new LanguagePreferenceStatus(null, preference.Value, false, this._displayAppl as DisplayApplication);

                        languagePreferences.Add(language);
                    }
                    // The first status is the selected default and stands for the master language,
                    // named after its description.
                    languagePreferences[0].IsSelected = true;
                    languagePreferences[0].AssociatedLanguage = this._displayAppl.MasterLanguage;
                    languagePreferences[0].Name = this._displayAppl.Languages.GetMasterLanguage().Description;

                    String currentLanguage = this._displayAppl.MasterLanguage;
                    // The label is looked up in the master language by the preference's TextId
                    // and, unlike the other preference branch, is not flattened afterwards.
                    string tmpString = (this._displayAppl.Display.LanguagesInfo as LanguagesInfo).GetApplicationTextString(currentLanguage, 9, (int)attribute.TextId);

                    tmpDataPoint = new LanguagePreferenceDataPoint(tmpString,
                        attribute, accountsInfo.GetLevel(0), languagePreferences, this._displayAppl as DisplayApplication);
                }
                else
                {
                    ObservableSet<IEnumStatus> preferences = new ObservableSet<IEnumStatus>();
                    foreach (PreferenceEnumStatus preference in attribute.PreferenceStatuses)
                    {
                        String currentLanguage = this._displayAppl.MasterLanguage;
                        String s = preference.Name;
                        // Status names are taken as stored unless the status has a TextId of 0 or
                        // more and the preference's FirmwareCode is not 0. For example, with
                        // FirmwareCode 0 every stored name is kept even when a TextId is set.
                        if (preference.TextId > -1 && attribute.FirmwareCode != 0)
                        {
                            s = (this._displayAppl.Display.LanguagesInfo as LanguagesInfo).GetApplicationTextString(currentLanguage, 9, (int)preference.TextId);
                        }
                        IEnumStatus status = new LogicStatus(s, preference.Value, false, this._displayAppl as DisplayApplication);
                        preferences.Add(status);
                    }
                    // The first status is selected by default.
                    preferences[0].IsSelected = true;


                    // The label is looked up by TextId in the master language and then flattened
                    // to the display's maximum string length.
                    string tmpString = (this._displayAppl.Display.LanguagesInfo as LanguagesInfo).GetApplicationTextString(this._displayAppl.MasterLanguage, 9, (int)attribute.TextId);
                    tmpString = (this._displayAppl.Display.CharactersInfo as CharactersInfo).GetFlat(tmpString, this._displayAppl.Display.MaxStringLength);

                    tmpDataPoint = new PreferenceDataPoint(
                        tmpString,
                        attribute, accountsInfo.GetLevel(0), preferences, this._displayAppl as DisplayApplication);
                }
            }

            else if (obj is ISystem)
            {
                // Systems must be the concrete SystemItem type; their Min and Max bound the data
                // point, and their label comes from text group 8 rather than 9 used for
                // preferences.
                SystemItem attribute = obj as SystemItem;
                string tmpString = (this._displayAppl.Display.LanguagesInfo as LanguagesInfo).GetApplicationTextString(this._displayAppl.MasterLanguage, 8, (int)attribute.TextId);

                tmpDataPoint = new SystemDataPoint(tmpString,
                    attribute, accountsInfo.GetLevel(0),
                    attribute.Min, attribute.Max,
                    _displayAppl as DisplayApplication);
            }

            else if (obj is IStringSource)
            {
                // String sources need no label lookup; the source object is handed straight to the
                // data point.
                tmpDataPoint = new StringDataPoint(obj as IStringSource, this._displayAppl as DisplayApplication);
            }

            else if (obj is IApplicationItem)
            {
                IApplicationItem item = obj as IApplicationItem;
                // Items whose numeric type has no unit supported in any selected system get no
                // data point, and so no point either.
                Boolean isSupported = this.IsSNVTSupported(item.Type);
                if (isSupported == false)
                {
                    return null;
                }
                if (item.Type.TypeInfo.EditingType == eEditingType.Readonly)
                {
                    return null; // A discret point output NCI has the type chosen in NCI by build service because the type is not given from LON by app mngr 
                    // As a result the Read Only -> do not create anything
                }


                // Application items split into enum types and everything else, which is treated as
                // numeric.
                IEnumType enumType = item.Type as IEnumType;
                
                if (enumType == null)
                {
                    INumericType numType = item.Type as INumericType;
                    PointsInfo pointsInfo = (PointsInfo)display.PointsInfo;
                    // Decimals and the value range come from PointsInfo for this numeric type and
                    // are shared by every representation built below.
                    int decimals = pointsInfo.GetMaxDecimals(numType);
                    double max = pointsInfo.GetMax(numType);
                    double min = pointsInfo.GetMin(numType);
                    ObservableSet<INumericRepresentation> representations = new ObservableSet<INumericRepresentation>();
                    // The item's first unit of measure is the unit in which min and max are
                    // expressed, and each representation converts from it.
                    IBaseUnit startingUoM = numType.UnitsOfMeasures[0].Unit;
                    foreach (eMeasureSystem s in this._displayAppl.SelectedUoMSystems)
                    {
                        NumericRepresentation dtp = this.BuildNumericRepresentation(numType, s, startingUoM, min, max, decimals, display.PointsInfo.MaxDatasize);
                        // The representation for the first selected measurement system is both
                        // selected and the default.
                        if (representations.Count == 0)
                        {
                            dtp.IsSelected = true;
                            dtp.IsDefault = true;
                        }
                        representations.Add(dtp);
                    }

                    String tmpString = (this._displayAppl.Display.CharactersInfo as CharactersInfo).GetFlat(item.Name, this._displayAppl.Display.MaxStringLength);
                    // The fixed unit text is flattened like any other string before it is given to
                    // the data point.
                    String unitString = (this._displayAppl.Display.CharactersInfo as CharactersInfo).GetFlat("Inv", this._displayAppl.Display.MaxStringLength);

                    tmpDataPoint = new NumericDataPoint(tmpString, item, accountsInfo.GetLevel(0), false, unitString, display.PointsInfo.MaxDatasize, decimals, max, min, this._displayAppl as DisplayApplication);
                    (tmpDataPoint as NumericDataPoint).SetRepresentations(representations);
                }

                else
                {
                    IOverridableItem tmpItem = item;
                    // A type override, when set, supplies the states instead of the item's own
                    // enum type.
                    IType value = tmpItem.TypeOverride;
                    IStates _states = enumType.States;

                    if (value != null)
                    {
                        _states = (value as IEnumType).States;
                    }

                    ObservableSet<IEnumStatus> statuses = new ObservableSet<IEnumStatus>();
                    // Each state name is flattened for the display. The state value is kept
                    // unchanged, so the statuses map back onto the item's values.
                    foreach (IState state in _states)
                    {
                        String s = this._displayAppl.Display.CharactersInfo.GetFlat(state.Name);
                        IEnumStatus status = new EnumStatus(s, state.Value, true, this._displayAppl as DisplayApplication, false);
                        statuses.Add(status);
                    }

                    String tmpString = (this._displayAppl.Display.CharactersInfo as CharactersInfo).GetFlat(item.Name, this._displayAppl.Display.MaxStringLength);
                    tmpDataPoint = new EnumDataPoint(tmpString, item, accountsInfo.GetLevel(0), statuses, this._displayAppl as DisplayApplication);
                }

                (tmpDataPoint as ControlDataPoint).IsDisplayWritable = !item.ReadOnly;
            }

            else if (obj is IDateTimePointType)
            {
                IDateTimePointType dateType = obj as IDateTimePointType;
                // Date and time values have no decimals.
                int decimals = 0;
                int max = 2; // 99 max
                // Date points get a max of 4, while any other date/time type (Time) keeps 2.
                if (dateType.Id == PointTypeEnum.Date)
                {
                    max = 4;
                }
                tmpDataPoint = new DateTimeDataPoint(dateType.Name, decimals, max, dateType.Formats, dateType.Separators, this._displayAppl as DisplayApplication);
            }

            return tmpDataPoint;
        }

        /// <summary>
        /// Builds the representation of a numeric type for one measurement system: it chooses the
        /// unit, the neutral point type from the byte length, converts the range and picks the unit
        /// label.
        /// </summary>
        internal NumericRepresentation BuildNumericRepresentation(INumericType numType, eMeasureSystem s, IBaseUnit startingUoM, double min, double max, int decimals, int maxDataSize)
        {
            // The first compatible unit of the system is the fallback. A unit with the same ID as
            // the starting unit replaces it, so no conversion changes the values when the system
            // already uses that unit.
            ISystemUoM unit = numType.CompatibleUnits[s][0];
            foreach (ISystemUoM u in numType.CompatibleUnits[s])
            {
                if (u.Unit.ID == startingUoM.ID)
                {
                    unit = u;
                    break;
                }
            }

            PointTypeEnum pointType;
            PointsInfo pointInfo = this._displayAppl.Display.PointsInfo as PointsInfo;
            INumericPointType neutralType;

            // Length 1 gives N1, length 2 gives N2, and any other length gives N4.
            if (numType.Length == 1)
            {
                neutralType = pointInfo.GetPointType(PointTypeEnum.N1) as INumericPointType;
                pointType = PointTypeEnum.N1;
            }

            else if (numType.Length == 2)
            {
                neutralType = pointInfo.GetPointType(PointTypeEnum.N2) as INumericPointType;
                pointType = PointTypeEnum.N2;
            }

            else
            {
                neutralType = pointInfo.GetPointType(PointTypeEnum.N4) as INumericPointType;
                pointType = PointTypeEnum.N4;
            }

            // When the neutral type does not accept the chosen unit, the first other unit in the
            // system with a non-negative UnitID is taken instead.
            if (neutralType.IsSupported(unit.UnitID) == false)
            {
                List<ISystemUoM> representations = numType.CompatibleUnits[s];
                foreach (ISystemUoM u in representations)
                {
                    if ((u.UnitID >= 0) && (unit.UnitID != u.UnitID))
                    {
                        unit = u;
                        break;
                    }
                }
            }

            double convertedMax = max;
            double convertedMin = min;

            // For N4 the range is kept in the starting unit. For N1 and N2, min and max are
            // converted into the chosen unit, for example the item's range converted into the
            // other system's unit of the same quantity.
            if (neutralType.Id != PointTypeEnum.N4)
            {
                convertedMax = UoMManager.GetInstance().Convert(max, startingUoM, unit.Unit);
                convertedMin = UoMManager.GetInstance().Convert(min, startingUoM, unit.Unit);
            }

            // The label is flattened. If flattening changed it, the unit's FlatLabel is tried and
            // used only when flattening leaves it unchanged; otherwise the changed flattened label
            // stays.
            String repStr = this._displayAppl.Display.CharactersInfo.GetFlat(unit.Unit.Label);
            if (!repStr.Equals(unit.Unit.Label))
            {
                // a special character was found, because repStr was changed -> use FlatLabel
                String flatLabel = this._displayAppl.Display.CharactersInfo.GetFlat(unit.Unit.FlatLabel);
                if (flatLabel.Equals(unit.Unit.FlatLabel))
                {
                    repStr = flatLabel;
                }
            }


            // The representation carries the point type chosen above, so later code can tell N1,
            // N2 and N4 representations apart.
            return new NumericRepresentation(s, repStr, convertedMin, convertedMax, decimals, maxDataSize, unit, pointType, this._displayAppl);
        }

        /// <summary>
        /// Maps a numeric type's byte length to its point type: 1 to N1, 2 to N2 and 4 to N4.
        /// </summary>
        private IPointType _getPointType(INumericType type)
        {
            IPointsInfo pointsInfo = this._displayAppl.Display.PointsInfo;
            IPointType pointType = null;

            // Any other length matches no case and returns null.
            switch (type.Length)
            {
                case 1:
                    pointType = pointsInfo.GetPointType(PointTypeEnum.N1);
                    break;

                case 2:
                    pointType = pointsInfo.GetPointType(PointTypeEnum.N2);
                    break;

                case 4:
                    pointType = pointsInfo.GetPointType(PointTypeEnum.N4);
                    break;
            }

            return pointType;
        }

        #endregion
    }
}
