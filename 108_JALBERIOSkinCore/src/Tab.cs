using System;
using System.Windows.Forms;
using JALBERIO.Common.Items.Providers;

namespace JALBERIO.Skin.Core
{
    /// <summary>
    /// Abstract class of Tab objects. In theory each Skin may provide
    /// specified derived Tabs object. Normally a Skin will provide 
    /// generic objects such as 
    /// 
    /// MultipleDimmerTab, SwitchTab, TemperatureTab, ConditionTab ...
    /// 
    /// </summary>
    /// <example>
    /// namespace Generic
    /// {
    ///    class TFSD_MultipleSensor : Tab
    ///    {
    ///       :
    ///    }
    /// }
    /// </example>
    public abstract class Tab
    {
        public event EventHandler EnabledChanged;
        
        
        #region public Tab(string name, string description, string details)
        /// <summary>
        /// Tab information initialization
        /// </summary>
        /// <param name="name">Tab's name</param>
        /// <param name="description">Tab's description</param>
        /// <param name="details">Tab's details</param>
        public Tab(string name, string description, string details)
        {
            mName = name;
            mDescription = description;
            mDetails = details;
        }
        #endregion

        #region public Tab(string name, string description, string details, int model)
        public Tab(string name, string description, string details, int model)
            : this(name, description, details)
        {
            mTabModel = (TabModel)model;
        }
        #endregion


        private string mName;

        /// <summary>
        /// Tab instance name
        /// </summary>
        public string Name
        {
            get
            {
                return mName;
            }
        }

        private string mDescription;

        /// <summary>
        /// Tab instance description
        /// </summary>
        public string Description
        {
            get
            {
                return mDescription;
            }
        }

        private string mDetails;

        /// <summary>
        /// Detail description
        /// </summary>
        public string Details
        {
            get
            {
                return mDetails;
            }
        }


        private bool mEnabled;

        /// <summary>
        /// Enable state
        /// </summary>
        public bool Enabled
        {
            get
            {
                return mCondition == null || mEnabled;
            }
        }

        #region public bool Selected

        /// <summary>
        /// Selected information
        /// </summary>
        public bool Selected
        {
            get
            {
                return EditableUnit.Active;
            }

            set
            {
                EditableUnit.Active = value;
            }
        }
        #endregion

        private SkinImages mSkinImages;

        /// <summary>
        /// SkinImages collection
        /// </summary>
        public SkinImages SkinImages
        {
            get
            {
                if (mSkinImages == null)
                {
                    mSkinImages = new SkinImages();
                }

                return mSkinImages;
            }
        }

        private EditableUnit mEditUnit;

        #region public EditableUnit EditableUnit

        /// <summary>
        /// EditableUnit object that is used. The EditableUnit object is
        /// created by a derived Tab object
        /// </summary>
        public EditableUnit EditableUnit
        {
            get
            {
                return mEditUnit;
            }
        }

        #endregion

        #region protected void SetEditableUnit (EditableUnit unit)

        /// <summary>
        /// SetEditableUnit - sets the EditableUnit object associated with the Tab object
        /// </summary>
        /// <param name="unit">An EditableUnit object</param>
        protected void SetEditableUnit(EditableUnit unit)
        {
            mEditUnit = unit;
        }

        #endregion


        private Condition mCondition;
        private bool mNotMode;

        #region protected void OnVisibleChanged ()

        /// <summary>
        /// OnVisibleChange - fires the EnabledChanged event
        /// </summary>
        protected void OnVisibleChanged()
        {
            if (EnabledChanged != null)
            {
                EnabledChanged(this, EventArgs.Empty);
            }
        }
        #endregion


        protected Condition DisabledCondition
        {
            set
            {
                mNotMode = true;
                mCondition = value;
                if (value != null)
                {
                    mCondition.Update += new EventHandler(ConditionStateHandler);
                    ConditionStateHandler(value, EventArgs.Empty);
                }
            }

            get
            {
                return mCondition;
            }
        }


        protected Condition EnabledCondition
        {
            set
            {
                mNotMode = false;
                mCondition = value;
                if (value != null)
                {
                    mCondition.Update += new EventHandler(ConditionStateHandler);
                    ConditionStateHandler(value, EventArgs.Empty);
                }
            }

            get
            {
                return mCondition;
            }
        }

        #region private void ConditionStateHandler (object sender, EventArgs e)

        /// <summary>
        /// ConditionStateHandler - event handler called when the condition event is fired
        /// </summary>
        /// <param name="sender">Condition object</param>
        /// <param name="e">Event args</param>
        private void ConditionStateHandler(object sender, EventArgs e)
        {
            Condition cond = (Condition)sender;

            bool prevState = Enabled;

            // Enable/Disable Tab Visibility
            mEnabled = mNotMode ? !cond.Signaled : cond.Signaled;

            if (Enabled != prevState)
            {
                OnVisibleChanged();
            }
        }
        #endregion


        private TabModel mTabModel;

        public TabModel TabModel
        {
            get
            {
                return mTabModel;
            }
        }


        private string mAssembly;

        /// <summary>
        /// Tab Assembly name
        /// </summary>
        public string Assembly
        {
            get
            {
                return mAssembly;
            }
        }

        private HeaderImage mHeaderImage;

        public HeaderImage HeaderImage
        {
            get
            {
                return mHeaderImage;
            }
            protected set
            {
                mHeaderImage = value;
            }
        }



        #region protected void SetAssembly (string assemblyName)

        /// <summary>
        /// Sets the AssemblyName only for derived classes
        /// </summary>
        /// <param name="assemblyName"></param>
        protected void SetAssembly (string assemblyName)
        {
            mAssembly = assemblyName;
        }
        #endregion

    }
}
