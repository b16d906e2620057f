using System;
using System.ComponentModel;

namespace JALBERIO.Skin.Core
{
    /// <summary>
    /// This will be the custom descriptor that converts the properties to pluggable components.
    /// </summary>
    public class CustomDescriptor : PropertyDescriptor
    {
        #region members
        /// <summary>
        /// Wrapped descriptor that every member except read-only state and display name delegates
        /// to.
        /// </summary>
        PropertyDescriptor baseProp;
        private bool _mode;
        private string mDispName;
        #endregion

        #region constructors and destructors
        //----------------------------------------------------------
        public CustomDescriptor(PropertyDescriptor baseProp, Attribute[] filter) : base(baseProp)
        {
            this.baseProp = baseProp;
            // The display name is copied once here, so later changes go through NewDisplayName
            // only.
            mDispName = base.DisplayName;
        }
        //----------------------------------------------------------

        #endregion

        #region properties
        //---------------------------------------------------------
        /// <summary>
        ///  returns isreadonly infomation.
        /// </summary>
        public override bool IsReadOnly
        {
            get
            {
                return _mode;
            }
        }

        /// <summary>
        /// Write-only setter that controls what IsReadOnly returns.
        /// </summary>
        public bool SetReadOnly
        {
            set
            {
                _mode = value;
            }
        }

        /// <summary>
        /// returns the name of the property.
        /// </summary>
        public override string Name
        {
            get
            {
                return baseProp.Name;
            }
        }
        //---------------------------------------------------------
        #endregion

        //---------------------------------------------------------
        public override string DisplayName
        {
            get
            {
                return mDispName;
            }

        }

        /// <summary>
        /// Write-only setter that replaces the name shown in the grid without changing Name.
        /// </summary>
        public string NewDisplayName
        {
            set
            {
                mDispName = value;
            }
        }
        //---------------------------------------------------------

        #region methods

        /// <summary>
        /// inherited method from base class to check whether passed 
        /// compoenent can reset property value.
        /// </summary>
        public override bool CanResetValue(object component)
        {
            // just return the result based on base class call.
            return baseProp.CanResetValue(component);
        }

        /// <summary>
        /// inherited method from base class returning the parent type 
        /// of this instance.
        /// </summary>
        public override Type ComponentType
        {
            get { return baseProp.ComponentType; }
        }

        /// <summary>
        ///  inherited method from base class
        ///  returns the component value.
        /// </summary>
        public override object GetValue(object component)
        {
            try
            {
                object retVal = baseProp.GetValue(component);
                return retVal;
            }
            catch
            {
                return null;
            }
        }

        /// <summary>
        /// inherited method from base class returns the type of the 
        /// corresponding property.
        /// </summary>
        public override Type PropertyType
        {
            get { return baseProp.PropertyType; }
        }

        /// <summary>
        /// inherited method from base class resets the value of the 
        /// specified property.
        /// </summary>
        public override void ResetValue(object component)
        {
            baseProp.ResetValue(component);
        }

        /// <summary>
        /// inherited method from base class sets the value of the 
        /// specified property.
        /// </summary>
        public override void SetValue(object component, object Value)
        {
            baseProp.SetValue(component, Value);
        }

        /// <summary>
        /// inherited method from base class indicates a value indicating 
        /// whether the value of property should be persisted.
        /// </summary>
        public override bool ShouldSerializeValue(object component)
        {
            return baseProp.ShouldSerializeValue(component);
        }
        #endregion
    }
}
