namespace JALBERIO.FX.Displays.Leds
{
    using System;
    using JALBERIO.Common.Displays.Leds;
    using JALBERIO.Common.Displays;

    /// <summary>This class represents the concrete implementation of a 'ILed'</summary>
    [Serializable]
    public class Led : ILed, IFirmwareItem
    {
        #region Private fields

        /// <summary>
        /// Id and FirmwareCode are separate numbers, and either can change without the other.
        /// </summary>
        private int _id;
        private string _name;
        private int _iconId;
        private int _FirmwareCode;
        #endregion

        #region C'tors

        /// <summary>Internal c'tors. Use Factory to obtain instances</summary>
        /// <param name="id">The identifier</param>
        /// <param name="name">The names</param>
        internal Led(int id, int FirmwareCode, string name, int iconId)
        {
            this._id = id;
            this._name = name;
            this._FirmwareCode = FirmwareCode;
            this._iconId = iconId;
        }
        #endregion

        #region Public methods
        /// <summary>Gets or sets the id</summary>
        /// <value>The id</value>
        public int Id
        {
            get 
            { 
                return _id; 
            }
            set 
            { 
                _id = value;
            }
        }

        /// <summary>Gets or sets the name</summary>
        /// <value>The name</value>
        public string Name
        {
            get { return _name; }
            set { _name = value; }
        }

        /// <summary>Gets or sets the icon id</summary>
        /// <value>The id</value>
        public int IconId
        {
            get { return _iconId; }
            set { _iconId = value; }
        }
        #endregion

        /// <summary>Returns a 'System.String' that is the Name of the Led</summary>
        /// <returns>The name of the led</returns>
        public override string ToString()
        {
            // Returns the same text that ApplicationLed.Name exposes for this led.
            return _name;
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
