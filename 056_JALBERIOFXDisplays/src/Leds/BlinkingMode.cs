namespace JALBERIO.FX.Displays.Leds
{
    using System;
    using JALBERIO.Common.Displays;
    using JALBERIO.Common.Displays.Leds;

    /// <summary>This class represents the concrete implementation of a 'IBlinkingMode'</summary>
    [Serializable]
    public class BlinkingMode : IBlinkingMode, IFirmwareItem
    {
        #region Private fields

        private int _id;
        private string _description;
        private int _FirmwareCode;
        #endregion

        #region C'tors

        /// <summary>Internal c'tors. Use Factory to obtain instances</summary>
        /// <param name="id">The identifier</param>
        /// <param name="description">The description</param>
        internal BlinkingMode(int id, string description, int FirmwareCode)
        {
            _id = id;
            _description = description;
            _FirmwareCode = FirmwareCode;
        }
        #endregion

        #region Public methods
        /// <summary>Gets or sets the id</summary>
        /// <value>The id</value>
        public BlinkingModeEnum Id
        {
            // The cast is unchecked, so any stored int round-trips, including values with no
            // BlinkingModeEnum member.
            get { return (BlinkingModeEnum)_id; }
            set { _id = (int)value; }
        }

        /// <summary>Gets or sets the description</summary>
        /// <value>The description</value>
        public string Description
        {
            get { return _description; }
            set { _description = value; }
        }
        #endregion

        /// <summary>Returns a 'System.String' that is the description</summary>
        /// <returns>Description</returns>
        public override string ToString()
        {
            // Lists that show this object display its description, and null when none was given.
            return _description;
        }

        #region IFirmwareItem Members
        public int FirmwareCode
        {
            get
            {
                return this._FirmwareCode;
            }
            set
            {
                _FirmwareCode = value;
            }
        }
        #endregion
    }
}
