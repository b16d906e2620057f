using System;
using System.Xml.Serialization;

using JALBERIO.FXCommProBacNet.Engine;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;

namespace JALBERIO.FXCommProBacNet.UI.Application.Session.Settings
{
    /// <summary>
    /// Defines the template for every class within the Settings namepace.
    /// </summary>
    [Serializable]
    public abstract class GenericSettings : ICloneable
    {
        /// <summary>
        /// Only ever set back to false by _ResetDefaultValues and by the Clone overrides; it is not
        /// serialized, so a reloaded object always starts false.
        /// </summary>
        protected bool _resetToDef;

        /// <summary>
        /// Allow the engine manager to be updated with the current implemetation settings.
        /// </summary>
        /// <param name="EngineManager">Reference to the engine manager.</param>
        public virtual void Update(IEngineManager EngineManager)
        {
            // Subclasses that are pushed to the engine must override this; calling the base
            // version throws.
            throw new NotImplementedException("GenericSettings::Update(IEngineManager)");
        }

        /// <summary>
        /// Allow the controller object to be updated with the current implemetation settings.
        /// </summary>
        /// <param name="Controller">Reference to the controller object.</param>
        public virtual void Update(IController Controller)
        {
            // No subclass shown overrides this overload, so calling it on any of them throws.
            throw new NotImplementedException("GenericSettings::Update(IController)");
        }

        /// <summary>
        /// Returns true if the object will resetted within the next value update. (see update(...))
        /// </summary>
        [XmlIgnore]
        public bool ResetToDefault
        {
            get { return _resetToDef; }
            set
            {
                _resetToDef = value;
                // Setting true resets every member at once, and the reset clears the flag again,
                // so reading it right after a true assignment returns false.
                if (value)
                {
                    _ResetDefaultValues();
                }
            }
        }

        /// <summary>
        /// Allow to test the equality between two settings objects.
        /// </summary>
        /// <param name="obj">Reference to a settings object to test.</param>
        /// <returns>Return true if all settings members are equals</returns>
        public override bool Equals(object obj)
        {
            // Subclasses must override Equals; the base has no members to compare.
            throw new NotImplementedException("GenericSettings::Equals()");
        }

        /// <summary>
        /// See object API
        /// </summary>
        /// <returns></returns>
        public override int GetHashCode()
        {
            // Reference-based hash while Equals compares values, so equal settings can hash
            // differently and are not usable as dictionary keys.
            return base.GetHashCode();
        }

        /// <summary>
        /// Returns a deep copy of the settings
        /// </summary>
        /// <returns>Return a deep copy of the settings</returns>
        public virtual object Clone()
        {
            throw new NotImplementedException("GenericSettings::Clone()");
        }

        /// <summary>
        /// Reset every settings memeber of the object to a default value.
        /// </summary>
        protected virtual void _ResetDefaultValues()
        {
            _resetToDef = false;
        }
    }
}
