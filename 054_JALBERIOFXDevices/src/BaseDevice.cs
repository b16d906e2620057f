/*
 * Holds the identity every device shares: name, category, description, icon and tag. The
 * constructors set them once, and IBaseDevice exposes them read-only. The two shorter constructors
 * chain to the four-argument one, which fills a missing description with an empty string and a
 * missing icon with null.
 */
using System;
using System.Drawing;

using JALBERIO.Common.Devices;

namespace JALBERIO.FX.Devices
{
    [Serializable]
    public abstract class BaseDevice : IBaseDevice 
    {
        #region private Data members

        private string _msName;
        private string _msCategory;
        private string _msDescription;
        /// <summary>
        /// This field is private and assigned only in the constructor, so Tag returns an empty
        /// string for every BaseDevice and every derived device.
        /// </summary>
        private string _msTag;
        private Icon _moIcon;

        #endregion
       
        // Constructors
        public BaseDevice(string name, string category)
                            : this(name,category,"",null) 
        {  }
        public BaseDevice(string name, string category, string description)
                            : this(name, category, description, null) 
        {  }
        public BaseDevice(string name, string category, string description, Icon icon)
        {
            _msName = name;
            _msCategory = category;
            _msDescription = description;
            _moIcon = icon;
            _msTag = string.Empty;
        }

        #region IBaseDevice Members

        public string Name
        {
            get { return this._msName; }
        }

        public string Category
        {
            get { return this._msCategory; }
        }

        public string Description
        {
            get { return this._msDescription; }
        }

        public string Tag
        {
            get { return this._msTag; }
        }

        public Icon Icon
        {
            get { return this._moIcon; }
        }
        #endregion
    }
}
