/*
 * Decides which point kinds a display application supports, creates points through the
 * application's points builder, and opens the right editor dialog for an existing point. The
 * constructor reads the display's points info once and folds its supported types into a bit mask,
 * which CanAdd then tests. Creation always goes through a builder taken from the application's
 * builders pool. Replacing a point swaps the application item held by its numeric or enum data
 * point for one picked in a selector dialog.
 */
using System;
using System.Collections.Generic;
using JALBERIO.Common.Displays.Pages;
using JALBERIO.Common.Displays.Points;
using JALBERIO.Common.Displays;
using System.Windows.Forms;
using JALBERIO.Common.Items;

namespace JALBERIO.FX.Displays.UI.Controls
{
    public class PointManager
    {
        private IDisplayApplication mApplication;
        private IPointsInfo mPointInfo;

        /// <summary>
        /// Bit flags of the point kinds the display supports, built once by CreatePointsMask in the
        /// constructor.
        /// </summary>
        private PointTypes mSupportedPointMask = PointTypes.None;

        /// <summary>
        /// Filled on the first call to GetCategorizedPoints and reused after that.
        /// </summary>
        private IEnumerable<IDisplayItem> mCategorizedPoints = null;

        public PointManager(IDisplayApplication application)
        {
            // A null application is rejected at once, because every later member reads its display
            // or builders pool.
            if (null == application)
                throw new ArgumentNullException("application", "Parameter cannot be null.");

            mApplication = application;
            mPointInfo = mApplication.Display.PointsInfo;

            // The mask is built once here, so CanAdd reflects the point types the display
            // supported at construction.
            CreatePointsMask();
        }

        public Boolean CanAdd(PointTypes pointType)
        {
            // True when the requested flags overlap the mask at all; for example, with a mask of
            // Text and Date, a request for Date alone or for Date together with Control both
            // return true.
            return (pointType & mSupportedPointMask) != 0;
        }

        public PreferencePoints GetPreferencePoints()
        {
            IPreferencePointType preferencePointType =
                (IPreferencePointType)mPointInfo.GetPointType(PointTypeEnum.Preference);

            return new PreferencePoints(preferencePointType);
        }

        public SystemPoints GetSystemPoints()
        {
            ISystemPointType systemPointType =
                (ISystemPointType)mPointInfo.GetPointType(PointTypeEnum.System);

            return new SystemPoints(systemPointType);
        }

        /// <summary>
        /// The display's item list is read on the first call only, and the same reference is
        /// returned on every later call.
        /// </summary>
        internal IEnumerable<IDisplayItem> GetCategorizedPoints()
        {
            if (null == mCategorizedPoints)
                mCategorizedPoints = mApplication.Display.AvailableDisplayableItems;

            return mCategorizedPoints;
        }

        public DialogResult EditPoint(IPoint pointToEdit)
        {
            // The dialog is chosen by the point's type id, and each editor receives the
            // application together with the point.
            switch (pointToEdit.Type.Id)
            {
                // Animation, Frame and Sound points, like any id without a case here, fall through
                // to DialogResult.No without showing a dialog.
                case PointTypeEnum.Animation: break;

                case PointTypeEnum.Date:
                case PointTypeEnum.Time:
                    return EditDateTimePoint(pointToEdit);

                case PointTypeEnum.Preference:
                case PointTypeEnum.Enum:
                    {
                        return EditEnumOrPreferencePoint(pointToEdit);
                    }

                case PointTypeEnum.Frame: break;

                case PointTypeEnum.N1:
                case PointTypeEnum.N2:
                case PointTypeEnum.N4:
                case PointTypeEnum.Float:
                case PointTypeEnum.Numeric:
                    {
                        return EditNumericPoint(pointToEdit);
                    }

                case PointTypeEnum.Sound: break;

                case PointTypeEnum.System:
                    {
                        return EditSystemPoint(pointToEdit);
                    }

                case PointTypeEnum.Text:
                    {
                        return EditTextPoint(pointToEdit);
                    }
            }

            return DialogResult.No;
        }

        public bool ReplacePoint(IPoint pointToEdit)
        {
            // The selector is opened in points mode with the replace work mode and limited to the
            // type of the item the point references now.
            IPointPageSelector dialog = PointPageSelector.GetDialog();
            IApplicationItem oldItem = GetPointReferencedItem(pointToEdit);

            dialog.SetContent(mApplication, 
                              PointPageSelectionModes.Points, 
                              WorkMode.FoldersAndPagesReplace,
                              oldItem.Type);

            if (pointToEdit != null)
            {
                // The current item is highlighted by its key only when the data point is an
                // IControlApplicationItem.
                if (pointToEdit.DataPoint is IControlApplicationItem)
                {
                    dialog.HighLightElement((pointToEdit.DataPoint as IControlApplicationItem).ItemKey);
                }
            }

            DialogResult result = dialog.ShowDialog();

            // The point is changed only when the dialog returns OK, and only then is true
            // returned; any other result leaves it as it was.
            if (result == DialogResult.OK)
            {
                SetPointReferencedItem(pointToEdit, dialog.ApplicationItem);

                return true;
            }

            return false;
        }

        private void SetPointReferencedItem(IPoint pointToEdit, IApplicationItem newItem)
        {
            // The numeric data point is tried first and the enum one second, the same order
            // GetPointReferencedItem uses; any other data point throws.
            INumericDataPoint numericType = pointToEdit.DataPoint as INumericDataPoint;

            if (numericType != null)
            {
                numericType.ReferencedItem = newItem;
            }
            else
            {
                IEnumDataPoint enumType = pointToEdit.DataPoint as IEnumDataPoint;

                if (enumType != null)
                {
                    enumType.ReferencedItem = newItem;
                }
                else
                    throw new System.InvalidProgramException("No replaceable type found.");
            }
        }

        /// <summary>
        /// Returns the item held by a numeric or enum data point, and throws for any other kind, so
        /// ReplacePoint only works on those two.
        /// </summary>
        private IApplicationItem GetPointReferencedItem(IPoint pointToEdit)
        {
            INumericDataPoint numericType = pointToEdit.DataPoint as INumericDataPoint;

            if (numericType != null)
                return numericType.ReferencedItem;
            else
            {
                IEnumDataPoint enumType = pointToEdit.DataPoint as IEnumDataPoint;

                if (enumType != null)
                    return enumType.ReferencedItem;
                else
                    throw new System.InvalidProgramException("No valid type to evaluate found.");
            }
        }

        private DialogResult EditNumericPoint(IPoint pointToEdit)
        {
            IPointView editor = new NumericPointEditor();

            return editor.ShowDialog(mApplication, pointToEdit);
        }

        private DialogResult EditSystemPoint(IPoint pointToEdit)
        {
            IPointView editor = new SystemPointEditor();

            return editor.ShowDialog(mApplication, pointToEdit);
        }

        private DialogResult EditEnumOrPreferencePoint(IPoint pointToEdit)
        {
            IPointView editor = new EnumOrPreferencePointEditor();

            return editor.ShowDialog(mApplication, pointToEdit);
        }
        private DialogResult EditDateTimePoint(IPoint pointToEdit)
        {
            IPointView editor = new DateTimePointEditor();

            return editor.ShowDialog(mApplication, pointToEdit);
        }
        private DialogResult EditEnumPoint(IPoint pointToEdit)
        {
            IPointView editor = new EnumOrPreferencePointEditor();

            return editor.ShowDialog(mApplication, pointToEdit);
        }

        private DialogResult EditTextPoint(IPoint pointToEdit)
        {
            IPointView editor = new TextPointEditor();

            return editor.ShowDialog(mApplication, pointToEdit);
        }

        /// <summary>
        /// Maps a PointTypes value to a builder call: None gives null, and IconAndImages or any
        /// unlisted value throws ArgumentException.
        /// </summary>
        public IPoint CreatePoint(PointTypes pointType, object associatedItem, Location location)
        {
            switch (pointType)
            {
                case PointTypes.None:
                    return null;

                case PointTypes.Date:
                    return GetBuilder().CreatePoint(location, PointTypeEnum.Date);

                case PointTypes.Time:
                    return GetBuilder().CreatePoint(location, PointTypeEnum.Time);

                // These three kinds build the point from the caller's associated item, while Date,
                // Time and Text build it from a point type id or a fixed string and ignore that
                // item.
                case PointTypes.Control: 
                case PointTypes.Preference:
                case PointTypes.System:
					return GetBuilder().CreatePoint(location, associatedItem);

                case PointTypes.Text:
                    return GetBuilder().CreatePoint(location, "Text");

                case PointTypes.IconAndImages:
                    break;
            }

            throw new ArgumentException("Unsupported point type.");
        }

        public IPoint CreatePoint(PointTypes pointType, object associatedItem)
        {
            // Places the new point at location (0, 0).
            return CreatePoint(pointType, associatedItem, new Location(0, 0));    
        }

        public IList<IPoint> CreateControlPoints(
            Location location,
            Boolean automaticFitting,
            IList<IApplicationItem> items,
            IPage hostingPage,
            out PointCreationErrors errors,
            out IList<IApplicationItem> errorItems)
        {
            // Any failures come back through the errors and errorItems out parameters.
            return GetBuilder().CreatePoints(
                location,
                automaticFitting,
                items,
                hostingPage,
                out errors,
                out errorItems);
        }

        private IPointsBuilder GetBuilder()
        {
            // A builder is requested from the pool on each call, and none is kept in a field.
            return mApplication.BuildersPool.GetBuilder<IPointsBuilder>();
        }
 
        private void CreatePointsMask()
        {
            // Each supported point type sets its matching flag; Enum, N1, N2, Float and Numeric
            // all map to the single Control flag, so CanAdd cannot tell them apart.
            foreach (IPointType pointType in mPointInfo.SupportedPointTypes)
            {
                if (pointType.Id == PointTypeEnum.Text)
                    mSupportedPointMask |= PointTypes.Text;

                if (pointType.Id == PointTypeEnum.Date)
                    mSupportedPointMask |= PointTypes.Date;

                if (pointType.Id == PointTypeEnum.Time)
                    mSupportedPointMask |= PointTypes.Time;

                if (pointType.Id == PointTypeEnum.Preference)
                    mSupportedPointMask |= PointTypes.Preference;

                if (pointType.Id == PointTypeEnum.System)
                    mSupportedPointMask |= PointTypes.System;
                    
                // IconAndImages is added for dashboard displays without any matching point type
                // id.
                if( mApplication.Display.Category == DisplayCategoryEnum.Dashboard )
                    mSupportedPointMask |= PointTypes.IconAndImages;

                if (pointType.Id == PointTypeEnum.Enum
                    || pointType.Id == PointTypeEnum.N1
                    || pointType.Id == PointTypeEnum.N2
                    || pointType.Id == PointTypeEnum.Float
                    || pointType.Id == PointTypeEnum.Numeric)
                    mSupportedPointMask |= PointTypes.Control;
            }
        }
    }
}
