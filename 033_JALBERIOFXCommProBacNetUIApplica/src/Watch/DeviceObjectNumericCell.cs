using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.FXCommProBacNet.Engine;

using JALBERIO.BACnet.Core;


namespace JALBERIO.FXCommProBacNet.UI.Application.Watch
{
	/// <summary>
	/// Numeric cell for an analog object. It follows the same subscribe, update and unregister
	/// pattern as DeviceObjectComboCell.
	/// </summary>
	class DeviceObjectNumericCell : JALBERIO.UI.DataGridViewCells.DataGridViewImageNumericCell
	{

        protected delegate void UpdateCellCallBack();

		protected ICommProObject	_obj;
		private DeviceObjectImageList _imageList;

        protected string KEY_VALUE_UNRELIABLE = "INVALID";
        protected string KEY_VALUE_NA = "INVALID";
        protected string KEY_VALUE_INITIAL_VALUE = " - ";
        
        public DeviceObjectNumericCell(ICommProObject obj) : base(typeof(float))
		{
			_obj		= obj;
			this.Tag	= obj;
			
			// Get the image list reference.  DO NOT DISPOSE THIS OBJECT
			_imageList	= DeviceObjectImageList.Instance();

            _obj.ObjectValueChangedEvent += new ObjectValueChangedHandler(_objectValueChangedEvent);
            
            _Init();
        }

        private void _objectValueChangedEvent(object sender)
        {
            _UpdateCell();
        }
    
		public ICommProObject Object { get { return(_obj); } }
		

		public void Validate()
		{
			_UpdateCell();
		}

        public void UnRegisterObjectValueChangedEvent()
        {
            _obj.ObjectValueChangedEvent -= new ObjectValueChangedHandler(_objectValueChangedEvent);
        }

        private void _Init()
		{
		
			this.Style.Font		= new Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			// Placeholder until the first update after the object has been explored.
			this.Value			= KEY_VALUE_INITIAL_VALUE;
			this.ReadOnly		= false;
		}

        /// <summary>
        /// The change event may come from another thread. The method marshals itself onto the
        /// grid's thread, and cells not yet in a grid are skipped until Validate is called.
        /// </summary>
        protected void _UpdateCell()
		{
		    if (this.DataGridView != null)
		    {

                // Has an invoke request been made?
                if (this.DataGridView.InvokeRequired)
                {
                    UpdateCellCallBack cb = new UpdateCellCallBack(_UpdateCell);
                    this.DataGridView.Invoke(cb);
                }
                else
                {
                    // Update the value, this should only be done when the value text is not in edit mode
                    if ((_obj.FailureState == false) && (_obj.IsExplored == true) && (this.IsInEditMode == false))
                    {
                        this.Value = _UpdateValue();
                    }

                    // Update the image
                    this.SetImage(_UpdateImage());
                }
		    }
		}

		/// <summary>
		/// Returns the present value text unchanged except for the one exact NaN spelling below.
		/// Any other spelling, such as "NaN", passes through as is.
		/// </summary>
		protected string _UpdateValue()
		{
			string value = _obj[eBACnetPropertyIdentifier.PresentValue].Value;

            // This may be hack but floats that are unreliable show "1.#QNAN".  During this write, the old values may come in and change 
            // that but we can then look at the value and data type and display KEY_VALUE_UNRELIABLE to indicate it is not valid.
            if (_obj[eBACnetPropertyIdentifier.PresentValue].Value.CompareTo("1.#QNAN") == 0 )
            {
                value = KEY_VALUE_UNRELIABLE;
            }
            return (value);
		}

        protected Image _UpdateImage()
        {
            Image result = null;

            // A network error on the owning device takes precedence over the status flags. Event
            // enrollment objects get a null image.
            if (_obj.Owner.NetworkStatus == NetworkStatus.Offline)
            {
                // If the device is not operational, display the not operational icon
                result = _imageList.GetStateImage(JALBERIO.FXCommProBacNet.UI.Application.Graphics.ImageListBuilder.eStatusIconKey.NotOperational);
            }
            else
            {
                if (_obj.Type() != eBACnetObjectTypes.EventEnrollment)
                {
                    string val = _obj[eBACnetPropertyIdentifier.StatusFlags].Value;
                    result = _imageList.StatusImage(val);
                }
            }

            return (result);
        }
	}
}
