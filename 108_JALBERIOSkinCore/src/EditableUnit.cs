using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing.Design;
using System.Globalization;
using System.Reflection;
using System.Windows.Forms;
using JALBERIO.Common.UoM;
using JALBERIO.Common.Items;
using JALBERIO.Common.Items.Providers;

namespace JALBERIO.Skin.Core
{
    /// <summary>
    /// Class for present unit objects.
    /// </summary>
    public abstract class EditableUnit : ICustomTypeDescriptor
    {
        #region SERVICE FIELDS
        /// <summary>
        /// Const string for invalid attributes.
        /// </summary>
        public const string INVALID = "Invalid";

        /// <summary>
        /// Const string for null value.
        /// </summary>
        public const string NULL = "***";

        /// <summary>
        /// Refer como vai formatar os campos individuais.
        /// </summary>
        private eMeasureSystem mUnitMode = eMeasureSystem.US;

        /// <summary>
        /// Timer for refreshing items of the unit.
        /// </summary>
        private Timer mPollingTimer;

        /// <summary>
        /// Avoids cache reading on init.
        /// </summary>
        private bool mInitConditions;

        /// <summary>
        /// Holds the condition store for data querying.
        /// </summary>
        private ConditionStore mConditionStore;

        // If the device is offline, all inputs are ignored.
        private bool mIgnoreMode;

        // If there are categories, the PropertyGrid hides the toolbar. It should be displayed.
        private bool mHasCategories;

        // If we are checking consistence, we don't display new consistencies in grid.
        private bool mCheckingConsistence;

        // Just a bool flag to disable the ForceConsistency method to be called when 
        // one refresh read occur
        private bool mSuspendRefreshConsistenciesEvent;

        // The grid that displays this unit.
        private PropertyGrid mGrid;

        // Indicates if the unit is active.
        [Browsable(false)]
        private bool mActive;

        // Indicates if all items have valid values.
        private bool mIsConsistent;

        // The polling interval in milliseconds.
        private int mPollInterval;

        // When true, reads are taken from cache while conditions are refreshed.
        private bool mUpdatingConditions;

        // The value of the most recent read.
        private object mRecentRead;

        // The custom property descriptors built for the grid.
        private PropertyDescriptor[] mNewProps;

        // A value is being typed in the grid's value box: set by a key typed there, cleared by Return or Escape,
        // by its write or by another row selected.
        private bool mTyping;
        #endregion

        #region DYNAMIC CONFIGURATION
        /// <summary>
        /// Indicates an event for refreshing consistencies.
        /// </summary>
        public event EventHandler RefreshConsistencies;

        /// <summary>
        /// Indicates an event that all conditions aren't valid.
        /// </summary>
        public event InvalidConditionHandler ConditionsError;

        /// <summary>
        /// Notifies when there are errors at write operation.
        /// </summary>
        public event WriteFailedHandler WriteFailed;

        /// <summary>
        /// Notifies when perform a read.
        /// </summary>
        public event ReadFailedHandler ReadFailed;

        /// <summary>
        /// It's not possible in compact framework to get reflection and dynamic 
        /// type descriptor attributes procedures properties collection like in .NET3.5+.
        /// If you need to modify the dynamic property values, handle this event.
        /// </summary>
        public event EventHandler QueryPolledItems;

        /// <summary>
        /// Gets or sets the PropertyGrid object.
        /// </summary>
        [Browsable(false)]
        public PropertyGrid Grid
        {
            get { return mGrid; }
            set
            {
                mGrid = value;
                mInitConditions = true;
                // Assigning SelectedObject makes the grid read every property at once, so
                // mInitConditions is raised around it so each Read also refreshes the conditions
                // for its reference from cache. It must be lowered afterwards or later reads would
                // keep refreshing conditions.
                mGrid.SelectedObject = this;
                mInitConditions = false;
                // The toolbar is shown only when some property has a Category, because categorized
                // sorting is only useful with the toolbar visible.
                mGrid.ToolbarVisible = mHasCategories;
                if (mHasCategories) mGrid.PropertySort = PropertySort.CategorizedAlphabetical;
                mGrid.SelectedGridItemChanged += delegate { mTyping = false; };
                ListenToTyping(mGrid);
            }
        }

        /// <summary>
        /// Sets the unit as active and performs a grid refresh.
        /// </summary>
        internal bool Active
        {
            get { return mActive; }
            set
            {
                mActive = value;
                if (mActive && Grid != null)
                {
                    Grid.Refresh();
                }
                if (mPollingTimer != null)
                {
                    // The timer runs only while the unit is active, the interval is positive and
                    // IgnoreNoCache is off. Any other state stops it.
                    if (value && PollingInterval > 0 && !mIgnoreNoCache)
                    {
                        mPollingTimer.Start();
                    }
                    else
                    {
                        mPollingTimer.Stop();
                    }
                }
            }
        }

        /// <summary>
        /// Indicates if all items has valid values.
        /// </summary>
        [Browsable(false)]
        public bool IsConsistent { get { return mIsConsistent; } }

        /// <summary>
        /// Gets or sets the polling time for refresh event.
        /// </summary>
        [Browsable(false)]
        internal int PollingInterval
        {
            get { return mPollInterval; }
            set
            {
                mPollInterval = value;
                if (mPollingTimer != null)
                {
                    if (value > 0)
                    {
                        mPollingTimer.Interval = value;
                        // A positive interval restarts the timer only for an active unit. Zero or
                        // a negative value always stops it.
                        if (Active && !mIgnoreNoCache)
                            mPollingTimer.Start();
                    }
                    else
                    {
                        mPollingTimer.Stop();
                    }
                }
            }
        }

        /// <summary>
        /// Indicates measures system or unit mode.
        /// </summary>
        [Browsable(false)]
        internal JALBERIO.Common.UoM.eMeasureSystem Unit
        {
            get { return mUnitMode; }
            set
            {
                mUnitMode = value;
                if (Grid != null)
                    Grid.Refresh();
            }
        }

        /// <summary>
        /// Gets the condition store.
        /// </summary>
        [Browsable(false)]
        internal ConditionStore ConditionStore { get { return mConditionStore; } }

        /// <summary>
        /// Refers when the TAConnect is disconnected and attributes via expireable 
        /// providers will be unavailable. As this Autopilot unit is so complex, the 
        /// perfomance of the grid will be affect by try many timeouts in each timer tick
        /// and the app will lost many requests. Because it, this flag will tells completly 
        /// to desconsider the timer while TAConnect provider isn't there.
        /// </summary>
        [Browsable(false)]
        internal static bool IgnoreNoCache { get { return mIgnoreNoCache; } set { mIgnoreNoCache = value; } }

        /// <summary>
        /// This flag is static, so it turns uncached reads and polling off for every unit at once.
        /// </summary>
        private static bool mIgnoreNoCache = false;
        #endregion

        #region DATA ACCESS
        /// <summary>
        /// Validates and writes a value to the referenced item.
        /// </summary>
        protected void Write(string propertyName, string reference, object value)
        {
            // While a failed read or write has been cancelled, every write is dropped. The
            // "SchedulerItem" property is never written through the channel.
            if (mIgnoreMode || propertyName == "SchedulerItem") return;
            mTyping = false;

            try
            {
                // Validates before writing.
                this.IsValid(GetType().GetProperty(propertyName), value);

                DataProxy proxy = mConditionStore.Channel;
                proxy.Write(reference, value);
                // Conditions are refreshed only after the write succeeds, so that read-only and
                // visibility states follow the new value.
                RefreshConditions(reference);

                if (RefreshConsistencies != null && !mSuspendRefreshConsistenciesEvent)
                    OnRefreshConsistencies();
            }
            catch (Exception ex)
            {
                if (WriteFailed != null)
                {
                    ExceptionArgs earg = new ExceptionArgs(ex);
                    WriteFailed(this, earg);
                    // A handler that sets Cancel puts the unit in ignore mode, and every later
                    // Read and Write is skipped until ResetIgnoreState. With no handler attached,
                    // a failure is swallowed silently.
                    mIgnoreMode = earg.Cancel;
                }
            }
        }

        /// <summary>
        /// Reads the value of the referenced item.
        /// </summary>
        protected object Read(string propertyName, string reference)
        {
            PropertyInfo prop = GetType().GetProperty(propertyName);
            // In ignore mode every read returns null, and the grid validation then reports null
            // through GetNullValueDetails.
            if (mIgnoreMode) return null;

            // The "SchedulerItem" property returns the item itself from the provider instead of
            // its value.
            if (propertyName == "SchedulerItem")
                return GetReferencedItem(reference);

            DataProxy proxy = mConditionStore.Channel;

            // While conditions are updated, reads come from cache only.
            if (mUpdatingConditions)
            {
                // This runs during a grid refresh started by RefreshConditions. Reading from the
                // device here would trigger another condition refresh in the middle of the one
                // already running, so reads use the cache only. mRecentRead is left unchanged on
                // this path.
                proxy.Mode = ProxyMode.Cache;
                object cached = proxy.Read(reference, prop);
                return ConvertTo(propertyName, cached);
            }

            bool noCache = NoCache(prop);
            // The proxy mode is set on every read, because the channel is shared and the previous
            // caller may have left it in either mode.
            proxy.Mode = noCache ? ProxyMode.TransparentSingleRead : ProxyMode.Cache;
            object value = proxy.Read(reference, prop);
            // A failed read comes back as an Exception object, not as a thrown error. It still
            // flows through the conversion and is returned to the grid as the value.
            if (value is Exception && ReadFailed != null)
            {
                ExceptionArgs earg = new ExceptionArgs((Exception)value);
                ReadFailed(this, earg);
                mIgnoreMode = earg.Cancel;
            }

            // Enums are written back to the cache as int, and numbers may be rounded to their
            // step. This happens before the value is stored as RecentRead.
            value = EnsureWellFormed(proxy, value, propertyName, reference);

            if (mInitConditions)
            {
                // Conditions are evaluated from cache during the initial load, so that one grid
                // population does not issue a device read for every condition. The previous mode
                // is then restored.
                ProxyMode previous = proxy.Mode;
                proxy.Mode = ProxyMode.Cache;
                RefreshConditions(reference);
                proxy.Mode = previous;
            }

            // GetNullValueDetails later uses this value to explain why the last read failed.
            mRecentRead = value;
            return ConvertTo(propertyName, value);
        }

        /// <summary>
        /// Gets the value of the most recent read.
        /// </summary>
        internal object RecentRead { get { return mRecentRead; } }

        /// <summary>
        /// Retrieves the item pointed by the reference.
        /// </summary>
        private IItem GetReferencedItem(string reference)
        {
            return mConditionStore.Channel.Provider.RetrieveItem(reference);
        }

        /// <summary>
        /// Raises the refresh consistencies event.
        /// </summary>
        protected void OnRefreshConsistencies()
        {
            if (RefreshConsistencies != null)
                RefreshConsistencies(this, EventArgs.Empty);
        }
        #endregion

        #region CONSTRUCTOR
        /// <summary>
        /// Builds a new unit.
        /// </summary>
        /// <param name="conditionStore">Condition store instance to determine non-cache contexts.</param>
        public EditableUnit(ConditionStore conditionStore)
        {
            // Sets the condition store instance.
            mConditionStore = conditionStore;

            // Checks if there's a no cache attribute in some property.
            // Builds a polling timer and register it with event.
            foreach (PropertyInfo prop in GetType().GetProperties())
            {
                // First, check for cache expiration attribute.
                if (prop.IsDefined(typeof(NoCacheAttribute), false) && mPollingTimer == null)
                {
                    // One shared timer serves all NoCache properties. Units without such a
                    // property never poll, and then the Active and PollingInterval setters do
                    // nothing to a timer.
                    mPollingTimer = new Timer();
                    mPollingTimer.Tick += new EventHandler(mPollingTimer_Tick);
                }

                // Check if there is a category. This changes some refresh configurations on grid.
                if (prop.IsDefined(typeof(CategoryAttribute), false) && !mHasCategories)
                    mHasCategories = true;
            }
        }
        #endregion

        /// <summary>
        /// Controls the visualization from primary / secondary specloader attrs.
        /// </summary>
        protected abstract string[] GetPropertiesOrder();

        /// <summary>
        /// Validates all items and sets out of range attributes.
        /// </summary>
        internal void ForceConsistency()
        {
            // Each write performed by the setters below would otherwise raise
            // RefreshConsistencies. The event is raised once, in the finally block.
            mSuspendRefreshConsistenciesEvent = true;

            try
            {
                // Loop all properties, overwriting writable with the property value.
                object val, wrongValue;
                bool hasInfo;
                foreach (PropertyInfo prop in GetType().GetProperties())
                {
                    hasInfo = prop.IsDefined(typeof(DisplayDetailsAttribute), false);
                    try
                    {
                        val = prop.GetValue(this, null); // Tries to read desired value
                    }
                    catch
                    {
                        // If one property fails to read, it is set to its default and the whole
                        // loop stops. Properties after it are not corrected, and the grid is not
                        // refreshed.
                        wrongValue = DetectDefaultValue(prop); // Forces write locally

                        try
                        {
                            prop.SetValue(this, wrongValue, null); // Sets new default
                        }
                        catch
                        { }

                        return;
                    }
                    // With getValid true, a value outside the limits is clamped. For example, 120
                    // with Min 0 and Max 100 becomes 100. An unknown enum value becomes the first
                    // defined member, and a string that is too short or too long becomes Min
                    // dashes.
                    if (hasInfo)
                    {
                        // Correct the value to write within limits and step compatibility.
                        bool isValid = ValidateProperty(prop, val, true, out wrongValue);

                        // Forces write locally
                        prop.SetValue(this, wrongValue, null);
                    }
                }
            }
            finally
            {
                mSuspendRefreshConsistenciesEvent = false;
                OnRefreshConsistencies();
            }

            // Refreshes the grid.
            if (Grid != null) Grid.Refresh();
        }

        /// <summary>
        /// Checks if all items has valid values.
        /// </summary>
        /// <returns>True if all values are valid.</returns>
        public bool CheckConsistence()
        {
            // Performs check process.
            mCheckingConsistence = true;
            // Checking stops at the first invalid value. mCheckingConsistence stops
            // EnsureWellFormed from rounding values to their step while they are being checked.
            mIsConsistent = true;

            // Loop all properties, checking if there's at least one invalid value.
            // Exits if founds some ocurrence.
            object val, defaultValue;
            bool hasInfo;
            DisplayDetailsAttribute details;
            foreach (PropertyInfo prop in GetType().GetProperties())
            {
                hasInfo = prop.IsDefined(typeof(DisplayDetailsAttribute), false);
                if (hasInfo)
                {
                    details = (DisplayDetailsAttribute)prop.GetCustomAttributes(
                        typeof(DisplayDetailsAttribute), false)[0];
                    // Read returns null in ignore mode. ValidateProperty must then handle a null
                    // value.
                    val = Read(prop.Name, details.Reference);
                    if (val is Exception)
                    {
                        mIsConsistent = false;
                        break;
                    }
                    else
                    {
                        // Because getValid is true, step errors do not throw here. Only limits and
                        // enum membership decide the result.
                        if (!ValidateProperty(prop, val, true, out defaultValue)) // check validity from property instead of re-read all.
                        {
                            mIsConsistent = false;
                            break;
                        }
                    }
                }
            }

            // Exits check process.
            mCheckingConsistence = false;

            // Returns consistence.
            return mIsConsistent;
        }

        #region INTERNALS ACTIONS
        /// <summary>
        /// Refresh property grid descriptors, according to conditions store.
        /// </summary>
        private void RefreshPropertiesConditions()
        {
            CustomDescriptor desc;
            DisplayDetailsAttribute props;
            bool sig;
            foreach (PropertyDescriptor p in mNewProps)
            {
                desc = (CustomDescriptor)p;
                props = (DisplayDetailsAttribute)
                    desc.Attributes[typeof(DisplayDetailsAttribute)];

                if (props != null && props.Condition != null)
                {
                    sig = mConditionStore.FromName(props.Condition).Signaled;
                    // When EnabledOn is true, the property is editable only while its condition is
                    // signaled. When it is false, the property is editable only while the
                    // condition is not signaled.
                    desc.SetReadOnly = props.EnabledOn ? !sig : sig;
                }
            }
        }

        /// <summary>
        /// Filters the properties that are visible according to their conditions.
        /// </summary>
        private PropertyDescriptorCollection FilterVisibleProperties(PropertyDescriptor[] propertyList)
        {
            ArrayList temp = new ArrayList();
            foreach (PropertyDescriptor p in propertyList)
            {
                Attribute attr = p.Attributes[typeof(VisibilityAttribute)];
                if (attr != null)
                {
                    VisibilityAttribute visibleAttr = (VisibilityAttribute)attr;
                    bool sig = mConditionStore.FromName(visibleAttr.Condition).Signaled;
                    // Properties without a VisibilityAttribute are always shown. The rest are
                    // shown according to the current signal of their condition.
                    if (visibleAttr.Include(sig))
                        temp.Add(p);
                }
                else
                {
                    temp.Add(p);
                }
            }

            PropertyDescriptor[] visibleSet = (PropertyDescriptor[])temp.ToArray(typeof(PropertyDescriptor));
            return new PropertyDescriptorCollection(visibleSet);
        }

        /// <summary>
        /// Refresh conditions and update the grid on refresh mode.
        /// </summary>
        private void RefreshConditions(string reference)
        {
            bool changed = mConditionStore.Refresh(reference);
            // If the condition store is invalid and a ConditionsError handler exists, the grid is
            // not refreshed.
            if (CheckConditionsStatus()) return;

            // Refresh the grid.
            if (changed && Grid != null && Active)
                try
                {
                    // mUpdatingConditions makes the reads during this refresh come from cache. The
                    // finally block clears it even if the refresh throws.
                    mUpdatingConditions = true; // Disables reads.
                    Grid.Refresh();
                }
                finally
                {
                    mUpdatingConditions = false; // Enable reads.
                }
        }

        /// <summary>
        /// Refresh the grid, reading all properties.
        /// </summary>
        private void mPollingTimer_Tick(object sender, EventArgs e)
        {
            if (mGrid != null)
            {
                try
                {
                    // Just to avoid grid refresh out of focus
                    bool focus = mGrid.ContainsFocus;
                    // The refresh makes the grid re-read each property, and NoCache properties
                    // read from the device. ContainsFocus is captured, but nothing reads it.
                    // The refresh puts the values read back in the grid's value box: it waits while
                    // a value is being typed there.
                    if (!mTyping)
                        mGrid.Refresh();

                    // Sets the cache property into the condition store
                    mConditionStore.Channel.Mode = ProxyMode.Cache;
                    mConditionStore.Refresh();
                    CheckConditionsStatus();

                    // Checks the consistency of unit and triggers Refresh Consistency.
                    bool busyValue = mIsConsistent;
                    // RefreshConsistencies is raised only when the consistency result changes
                    // between ticks, and not on every tick.
                    CheckConsistence();
                    if (mIsConsistent != busyValue && RefreshConsistencies != null)
                        RefreshConsistencies(this, EventArgs.Empty);
                }
                catch { }
            }

            // Queries the polled items for grid updation out of context.
            else if (QueryPolledItems != null)
                QueryPolledItems(this, EventArgs.Empty);
        }

        /// <summary>
        /// A key typed in the grid's value box (a text box among the control's children) marks a value being typed.
        /// Return and Escape end it: the value box handles them itself, and raises only PreviewKeyDown for them.
        /// </summary>
        private void ListenToTyping(Control control)
        {
            control.KeyPress += delegate(object sender, KeyPressEventArgs e) { mTyping = sender is TextBox && e.KeyChar != '\r' && e.KeyChar != (char)Keys.Escape; };
            control.PreviewKeyDown += delegate(object sender, PreviewKeyDownEventArgs e) { if (e.KeyCode == Keys.Return || e.KeyCode == Keys.Escape) mTyping = false; };
            foreach (Control child in control.Controls)
                ListenToTyping(child);
        }

        /// <summary>
        /// Checks if the conditions are invalid.
        /// </summary>
        private bool CheckConditionsStatus()
        {
            // If the store is invalid but no ConditionsError handler is attached, this returns
            // false and callers go on as if the conditions were valid.
            if (mConditionStore.Invalid && ConditionsError != null)
            {
                ExceptionArgs earg = new ExceptionArgs(mConditionStore.InvalidException);
                ConditionsError(this, earg);
                return true;
            }

            // Returns false for verifications.
            return false;
        }

        /// <summary>
        /// Performs read from value and ensures that is a valid type.
        /// </summary>
        private object EnsureWellFormed(DataProxy proxy, object value, string propertyName, string reference)
        {
            // Checks for errors.
            if (value is Exception) { return value; }

            // Gets the property info.
            PropertyInfo source = this.GetType().GetProperty(propertyName);

            // It's enum.
            if (source.PropertyType.BaseType == typeof(Enum))
            {
                // Checks NaN
                if (float.IsNaN(Convert.ToSingle(value)))
                    return value;

                // Enum values are stored as int so the cache and the grid converter see the
                // underlying number and not the raw device type.
                int enumValue = Convert.ToInt32(value);
                proxy.WriteCache(reference, enumValue);
                return enumValue;
            }

            // It's string.
            if (source.PropertyType == typeof(string))
            {
                return value;
            }

            // It's numeric.
            if (float.IsNaN(Convert.ToSingle(value)))
                return value;

            if (mCheckingConsistence)
            {
                return value;
            }
            // During a consistency check the raw value is kept, so that a value off its step is
            // reported and not silently corrected.
            return ToValidStep(proxy, value, source, reference);
        }

        /// <summary>
        /// Adjusts the value to accomplish step multiple limits.
        /// </summary>
        private object ToValidStep(DataProxy proxy, object value, PropertyInfo property, string reference)
        {
            UnitsAttribute units = null;
            if (Unit == JALBERIO.Common.UoM.eMeasureSystem.SI)
            {
                // Sets measure details for primary.
                if (property.IsDefined(typeof(JALBERIO.Skin.Core.PrimaryAttribute), true))
                {
                    units = (UnitsAttribute)property.
                        GetCustomAttributes(typeof(JALBERIO.Skin.Core.PrimaryAttribute), true)[0];
                }
            }
            else
            {
                // Sets measure details for secondary.
                if (property.IsDefined(typeof(JALBERIO.Skin.Core.SecondaryAttribute), true))
                {
                    units = (UnitsAttribute)property.
                        GetCustomAttributes(typeof(JALBERIO.Skin.Core.SecondaryAttribute), true)[0];
                }
            }
            if (units != null)
            {
                // Checks if the value is a step multiple and is inside the limits.
                if (!IsValidStep(value, units))
                {
                    // Calculates the step by roundings.
                    double number = Convert.ToDouble(value);
                    // Values outside Min and Max are returned unchanged and are left for the limit
                    // checks to report.
                    if (number < units.Min || number > units.Max) return value;

                    int stepPrecision = 0; string stepStr;
                    // The step precision is the number of digits after the decimal point of Step
                    // in invariant form. For example, Step 0.25 gives a precision of 2.
                    string[] nums = units.Step.ToString(CultureInfo.InvariantCulture).Split('.');
                    if (nums.Length > 1)
                        stepPrecision = nums[1].Length;

                    // Rounds the value to the valid min/max step precision.
                    double num = Math.Round(number, stepPrecision);

                    // Calculates the valid value to be compatible with step configuration.
                    float mult = (float)Math.Round(Convert.ToSingle(num / units.Step), stepPrecision);

                    // Proofs the math precision, returning compatible number with step format.
                    if (mult - ((int)mult) != 0.0)
                        return Math.Round(units.Step * Convert.ToInt32(mult), stepPrecision);
                    else
                        return num;
                }
                return value;
            }

            // Just write the same supplied value if has no step metadata attribute compatible.
            else return value;
        }

        /// <summary>
        /// Gets the default attribute values.
        /// </summary>
        private object DetectDefaultValue(PropertyInfo propInfo)
        {
            bool hasPrimary = propInfo.IsDefined(typeof(PrimaryAttribute), false);
            if (hasPrimary)
            {
                PrimaryAttribute att = propInfo.GetCustomAttributes(
                    typeof(PrimaryAttribute), true)[0] as PrimaryAttribute;

                // Min from the Primary attribute is used even when the unit shows Secondary
                // values.
                return att.Min; // Primary attribute has precedence.
            }
            if (propInfo.PropertyType.BaseType == typeof(Enum))
            {
                object el = Enum.GetValues(propInfo.PropertyType).GetValue(0);
                return el;
            }
            // Properties that are neither Primary nor enums get an empty string. Setting that on a
            // numeric property throws, and the caller ignores that error.
            return String.Empty;
        }

        /// <summary>
        /// Checks if the property is an enum.
        /// </summary>
        private bool CheckEnum(string propertyName)
        {
            PropertyInfo prop = GetType().GetProperty(propertyName);
            return prop.PropertyType.IsEnum;
        }

        /// <summary>
        /// Converts the read value to type if necessary.
        /// </summary>
        private object ConvertTo(string propertyName, object value)
        {
            bool isEnum = CheckEnum(propertyName);
            bool error = value is Exception;

            if (!isEnum || error)
                return value;

            return Convert.ToInt32(value);
        }
        #endregion

        #region EXTERNAL ACTIONS
        /// <summary>
        /// Clears the ignoring state.
        /// </summary>
        public void ResetIgnoreState()
        {
            mIgnoreMode = false;
        }

        public void Reload()
        {
            if (mGrid != null)
            {
                // This forces a full re-read with condition evaluation, like the first assignment
                // of Grid.
                mInitConditions = true;
                mGrid.Refresh();
                mInitConditions = false;
            }
        }

        internal void IsValid(PropertyInfo source, object value)
        {
            object defaultValue;
            bool valid = ValidateProperty(source, value, false, out defaultValue);
            if (!valid)
            {
                // The caller Write catches this exception and reports it through WriteFailed.
                throw new ArgumentOutOfRangeException(source.Name);
            }
        }
        #endregion

        /// <summary>
        /// Modes for in-context validation.
        /// </summary>
        internal enum ValidMode
        {
            /// <summary>
            /// The value is fine.
            /// </summary>
            Ok,

            /// <summary>
            /// The value is not in format (mainly NaN);
            /// </summary>
            Invalid,

            /// <summary>
            /// The value is out of limits.
            /// </summary>
            OutOfRange,

            /// <summary>
            /// The value is fine, bug unavailable, timeout read.
            /// </summary>
            Timeout,

            /// <summary>
            /// Reference is broken.
            /// </summary>
            BadReference,

            /// <summary>
            /// Any reason you want.
            /// </summary>
            Network,

            /// <summary>
            /// Reference points to nowhere.
            /// </summary>
            ReferenceNotFound,

            /// <summary>
            /// Something really bad happened.
            /// </summary>
            Fail,
        }

        /// <summary>
        /// Indicates if the write is permitted by om3013 UIs.
        /// </summary>
        internal static ValidMode IsValid(ITypeDescriptorContext context)
        {
            EditableUnit unit = (EditableUnit)context.Instance;
            UnitsAttribute source = unit.GetInfos(context);
            Type sourceType = context.PropertyDescriptor.PropertyType;

            // Properties without units, other than enums, always pass, whatever their value.
            if (source == null && sourceType.BaseType != typeof(Enum))
            {
                // Returning true for properties without units, including primitive types or objects.
                return ValidMode.Ok;
            }

            // Check if is an enum properly.
            if (sourceType.BaseType == typeof(Enum))
            {
                object val = context.PropertyDescriptor.GetValue(context.Instance);
                // A null value means the read produced no value. The kind of failure is taken from
                // the last read of the unit, not from this property's own read.
                if (val == null) return GetNullValueDetails(unit);
                if (Enum.IsDefined(sourceType, Convert.ToInt32(val))) return ValidMode.Ok;
                else return ValidMode.OutOfRange;
            }

            if (sourceType == typeof(string))
            {
                string val = (string)context.PropertyDescriptor.GetValue(context.Instance);
                if (val == null) return GetNullValueDetails(unit);
                if (val.Length >= source.Min && val.Length <= source.Max) return ValidMode.Ok;
                else return ValidMode.OutOfRange;
            }

            if (sourceType == typeof(float) || sourceType == typeof(int))
            {
                object val = context.PropertyDescriptor.GetValue(context.Instance);
                if (val == null) return GetNullValueDetails(unit);

                // The value is rounded to the unit's Decimals before the range check, so 99.996
                // with 2 decimals becomes 100.00 and passes a Max of 100.
                float number = GetFormattedValue(context, val);
                if (float.IsNaN(number)) return ValidMode.Invalid;
                if (number >= source.Min && number <= source.Max) return ValidMode.Ok;
                else return ValidMode.OutOfRange;
            }
            // Any other property type with units, such as double, is always reported as out of
            // range.
            return ValidMode.OutOfRange; // Any other condition is a validation fault.
        }

        /// <summary>
        /// Gets and formats the inited value from grid context.
        /// </summary>
        private static float GetFormattedValue(ITypeDescriptorContext context, object rawValue)
        {
            // Sets conditions for generating valid format.
            EditableUnit source = (EditableUnit)context.Instance;
            UnitsAttribute unit = source.GetInfos(context);

            // Don't cases, because already done by framework.
            return (float)Math.Round(Convert.ToDouble(rawValue), unit.Decimals);
        }

        /// <summary>
        /// Formats the inited value from grid context using a specific property.
        /// </summary>
        private static float GetFormattedValue(EditableUnit instance, PropertyInfo property, object rawValue)
        {
            // Sets conditions for generating valid format.
            UnitsAttribute unit;
            if (instance.Unit == eMeasureSystem.SI)
            {
                // This indexing throws if the property lacks the attribute for the current measure
                // system.
                unit = (UnitsAttribute)property.GetCustomAttributes(typeof(PrimaryAttribute), true)[0];
            }
            else
            {
                unit = (UnitsAttribute)property.GetCustomAttributes(typeof(SecondaryAttribute), true)[0];
            }

            // Don't cases, because already done by framework.
            return (float)Math.Round(Convert.ToDouble(rawValue), unit.Decimals);
        }

        // Gets null details from that property.
        internal static ValidMode GetNullValueDetails(EditableUnit unit)
        {
            object err = unit.RecentRead;
            if (err is Exception)
            {
                if (err is JALBERIO.Common.Items.Providers.TimeoutException)
                    return ValidMode.Timeout;
                if (err is JALBERIO.Common.Items.Providers.NetworkException)
                    return ValidMode.Network;
                if (err is JALBERIO.Common.Items.Providers.ReferenceNotFoundException)
                    return ValidMode.ReferenceNotFound;
                if (err is UriFormatException)
                    return ValidMode.BadReference;

                return ValidMode.Fail;
            }

            // A non-exception RecentRead that is NaN means the device reported an invalid value
            // rather than a failed read.
            if (float.IsNaN(Convert.ToSingle(err)))
                return ValidMode.Invalid;

            else
                return ValidMode.Fail;
        }

        // Gets infos from unit, considering mode.
        internal UnitsAttribute GetInfos(ITypeDescriptorContext context)
        {
            if (Unit == eMeasureSystem.SI)
            {
                return (UnitsAttribute)context.PropertyDescriptor.Attributes[typeof(PrimaryAttribute)];
            }
            return (UnitsAttribute)context.PropertyDescriptor.Attributes[typeof(SecondaryAttribute)];
        }

        internal static bool IsInvalid(object value)
        {
            // Converts to string.
            if (value.GetType() == typeof(float))
            {
                // Proposital; I don't want checks for null value.
                float val = Convert.ToSingle(value);
                return float.IsNaN(val);
            }
            return false;
        }

        /// <summary>
        /// Indicates if value is no cache.
        /// </summary>
        internal static bool NoCache(PropertyInfo property)
        {
            // Here is the no cache stopper.
            if (IgnoreNoCache)
            {
                // When IgnoreNoCache is set, every property is treated as cached, so reads never
                // block on an unavailable provider.
                return false;
            }

            // Here is the normal no cache procedure.
            return property.IsDefined(typeof(NoCacheAttribute), true);
        }

        /// <summary>
        /// Gets no cache interval of a property.
        /// </summary>
        internal static int GetNoCacheInterval(PropertyInfo property)
        {
            if (NoCache(property))
            {
                NoCacheAttribute attr = (NoCacheAttribute)
                    property.GetCustomAttributes(typeof(NoCacheAttribute), false)[0];

                if (attr != null)
                    return attr.ExpireInterval;
            }
            // -1 means the property is read from cache.
            return -1;
        }

        /// <summary>
        /// Validates value to write using source metadata.
        /// </summary>
        internal bool ValidateProperty(PropertyInfo source, object value, bool getValid, out object validValue)
        {
            validValue = null;
            bool valid = false;

            Type sourceType = source.PropertyType;
            UnitsAttribute unit = null;
            if (Unit == eMeasureSystem.SI)
            {
                if (source.IsDefined(typeof(PrimaryAttribute), true))
                    unit = (UnitsAttribute)source.GetCustomAttributes(typeof(PrimaryAttribute), true)[0];
            }
            else if (source.IsDefined(typeof(SecondaryAttribute), true))
                unit = (UnitsAttribute)source.GetCustomAttributes(typeof(SecondaryAttribute), true)[0];

            // A property's own type is never exactly typeof(Enum), so this check never throws for
            // an enum property.
            if (unit == null && sourceType == typeof(Enum))
                throw new ArgumentOutOfRangeException(source.Name);

            if (sourceType.BaseType == typeof(Enum))
            {
                float preFormat = Convert.ToSingle(value);
                if (!float.IsNaN(preFormat))
                {
                    valid = Enum.IsDefined(sourceType, Convert.ToInt32(value));
                    if (valid) { if (getValid) validValue = value; } // Aqui quando for valid, usa o valor calculado aqui
                    // When getValid is true and the value is not defined, the first defined member
                    // is substituted.
                    if (!valid) { if (getValid) validValue = Enum.GetValues(sourceType.UnderlyingSystemType).GetValue(0); } // Aqui quando for inválido, usa o primeiro item válido somente.
                }
            }

            if (sourceType == typeof(string))
            {
                string val = (string)value;
                // For strings, Min and Max bound the length. A string property without units throws
                // here, and a null value is invalid.
                valid = val != null && val.Length >= unit.Min && val.Length <= unit.Max;

                // Gets first valid item.
                if (!valid) { if (getValid) validValue = new string('-', (int)unit.Min); }
                if (valid)
                {
                    if (getValid)
                    {
                        validValue = val;
                    }
                }
            }

            if (sourceType == typeof(int) || sourceType == typeof(float))
            {
                // Apply restrictions if metadata exists.
                float preFormat = GetFormattedValue(this, source, value);

                // The exception is when the write will set an invalid value locally.
                if (float.IsNaN(preFormat) && unit.HasInvalid)
                {
                    valid = true; // NaN values are allowed if has invalid flag.
                }
                else if (!float.IsNaN(preFormat))
                {
                    valid = (preFormat >= unit.Min && preFormat <= unit.Max);
                    if (valid) { if (getValid) validValue = value; }
                    if (!valid)
                    {
                        // Returns the valid value under limits.
                        if (getValid)
                        {
                            // Clamping compares the rounded value, so the replacement is exactly
                            // Min or Max.
                            if (preFormat < unit.Min)
                                validValue = Convert.ChangeType(unit.Min, sourceType, CultureInfo.InvariantCulture);
                            if (preFormat > unit.Max)
                                validValue = Convert.ChangeType(unit.Max, sourceType, CultureInfo.InvariantCulture);
                        }
                    }

                    // Peformas step validation
                    if (preFormat >= unit.Min && preFormat <= unit.Max)
                    {
                        bool stepOk = IsValidStep(value, unit);
                        if (!getValid)
                        {
                            // A step error throws only on the write path, where getValid is false.
                            // The consistency check and ForceConsistency never see it.
                            if (!stepOk)
                                throw new InvalidStepException(string.Format(
                                    "{0} is not a valid step multiple.", value));

                            // Found some inconsistence in value; return false;
                            valid = (!stepOk) ? false : valid;
                        }
                    }
                }
            }
            return valid;
        }

        /// <summary>
        /// Indicates if a step is valid according to min and max values.
        /// </summary>
        internal static bool IsValidStep(object value, UnitsAttribute units)
        {
            // Every value currently counts as a step multiple, so ToValidStep never rounds and the
            // step exception is never thrown.
            return true;
        }

        private string FixDuplicatedNames(string name, PropertyDescriptor[] newProps)
        {
            int occurrences = 0;
            foreach (PropertyDescriptor p in newProps)
            {
                // The array is filled in order, so the first null marks the end of the descriptors
                // built so far.
                if (p == null) break;
                if (p.DisplayName == name) occurrences++;
            }
            if (occurrences > 0)
            {
                // The grid merges rows with the same display name. Each repeat gets one more
                // trailing space, so it looks the same but stays a separate row. For example, the
                // third "Speed" gets 2 spaces.
                return name + new string(' ', occurrences);
            }
            return name;
        }

        #region ICUSTOMTYPEDESCRIPTOR IMPLEMENTATION
        PropertyDescriptorCollection ICustomTypeDescriptor.GetProperties(Attribute[] filter)
        {
            int ptr = 0; // The new props pointer.

            // Creates properties descriptors collection their first time.
            if (mNewProps == null)
            {
                // Sets the reference data for special grid processing.
                PropertyDescriptorCollection source = TypeDescriptor.GetProperties(GetType(), filter);
                // GetPropertiesOrder sets the row order. Names it does not list are sorted after
                // the listed ones.
                source = source.Sort(GetPropertiesOrder());
                mNewProps = new PropertyDescriptor[source.Count];

                // Now, create an Edit Unit descriptors.
                for (int ix = 0; ix < source.Count; ix++)
                {
                    PropertyDescriptor pd = source[ix];

                    // Gets the display properties info.
                    Attribute a = pd.Attributes[typeof(DisplayDetailsAttribute)];
                    DisplayDetailsAttribute details = a as DisplayDetailsAttribute;

                    // Sets all properties according to details (if some).
                    string nm = details != null ? details.Text : "?";
                    bool ro = details != null ? details.ReadOnly : false;

                    // Creates the new descriptor and sets name.
                    mNewProps[ptr] = new CustomDescriptor(pd, filter);
                    try
                    {
                        // Sets attributes to descriptor.
                        CustomDescriptor cd = mNewProps[ptr] as CustomDescriptor;
                        cd.NewDisplayName = FixDuplicatedNames(nm, mNewProps);
                        cd.SetReadOnly = ro;
                    }
                    catch { throw; }
                    ptr++;
                }

                // Gets the visible properties of initilization and return.
                return FilterVisibleProperties(mNewProps);
            }
            else
            {
                //  Refreshes condition properties and returns.
                RefreshPropertiesConditions();
                return FilterVisibleProperties(mNewProps);
            }
        }

        AttributeCollection ICustomTypeDescriptor.GetAttributes()
        {
            return TypeDescriptor.GetAttributes(this, true);
        }

        String ICustomTypeDescriptor.GetClassName()
        {
            return TypeDescriptor.GetClassName(this, true);
        }

        String ICustomTypeDescriptor.GetComponentName()
        {
            return TypeDescriptor.GetComponentName(this, true);
        }

        TypeConverter ICustomTypeDescriptor.GetConverter()
        {
            return TypeDescriptor.GetConverter(this, true);
        }

        EventDescriptor ICustomTypeDescriptor.GetDefaultEvent()
        {
            return TypeDescriptor.GetDefaultEvent(this, true);
        }

        EventDescriptorCollection ICustomTypeDescriptor.GetEvents(Attribute[] attributes)
        {
            return TypeDescriptor.GetEvents(this, attributes, true);
        }

        EventDescriptorCollection ICustomTypeDescriptor.GetEvents()
        {
            return TypeDescriptor.GetEvents(this, true);
        }

        PropertyDescriptor ICustomTypeDescriptor.GetDefaultProperty()
        {
            return TypeDescriptor.GetDefaultProperty(this, true);
        }

        PropertyDescriptorCollection ICustomTypeDescriptor.GetProperties()
        {
            return TypeDescriptor.GetProperties(this, true);
        }

        object ICustomTypeDescriptor.GetEditor(Type editorBaseType)
        {
            return TypeDescriptor.GetEditor(this, editorBaseType, true);
        }

        object ICustomTypeDescriptor.GetPropertyOwner(PropertyDescriptor pd)
        {
            return this;
        }
        #endregion
    }
}
