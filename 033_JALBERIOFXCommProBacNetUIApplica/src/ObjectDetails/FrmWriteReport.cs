/*
 * Shows a small dialog that reports a failed BACnet WriteProperty: the object's name or instance
 * number, the property identifier and the error reason. Callers pass the object, property id and
 * error code to the constructor or to SetReportInfo, which stores them and fills the labels.
 * Listeners on _formClosing are told whenever the form closes, including through the Close button.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

// BCL C# Local Packages
using DevComponents.DotNetBar;
using JALBERIO.BACnet.Core;
using JALBERIO.FXCommProBacNet.UI.Application.Properties;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;

namespace JALBERIO.FXCommProBacNet.UI.Application.ObjectDetails
{
    public partial class FrmWriteReport : Form
    {
        private ICommProObject _ICommProObj;
        /// <summary>
        /// These defaults stay until SetReportInfo runs, so the parameterless constructor leaves
        /// the property and reason labels empty.
        /// </summary>
        private int _propId = -1;
        private int _errorCode = -1000;

        /// <summary>
        /// Raised from the FormClosing handler, so listeners hear of every close, whether from the
        /// Close button or the window frame.
        /// </summary>
        internal event EventHandler _formClosing;

        // Constructor
        public FrmWriteReport()
        {
            InitializeComponent();
            // Runs after InitializeComponent so its title replaces the designer's "FrmWriteReport"
            // text.
            _init();
        }

        // Constructor
        // param: propId - BACnet property identifier
        // param: errorCode - BACnet standard error code
        public FrmWriteReport(ICommProObject ICommProObj, int propId, int errorCode)
            : this()
        {
            SetReportInfo(ICommProObj, propId, errorCode);
        }

        internal void SetReportInfo(ICommProObject ICommProObject, int PropertyId, int ErrorCode)
        {
            _ICommProObj = ICommProObject;
            _propId = PropertyId;
            _errorCode = ErrorCode;
            _setUIReportInfo();
        }

        private void _init()
        {
            this.Text = "BACnet Writeproperty Report";
            this.Icon = Resources.Warning;
            this.FormClosing += FrmWriteReport_FormClosing;
        }

        // form closing
        void FrmWriteReport_FormClosing(object sender, FormClosingEventArgs e)
        {
            // The delegate is copied to a local before the null check, so an unsubscribe between
            // the check and the call cannot leave it null.
            EventHandler handler = _formClosing;
            if (handler != null)
            {
                handler(this, new EventArgs());
            }
        }

        // show report info - object properties and error message
        private void _setUIReportInfo()
        {
            // When the object's name is empty, the instance number taken from its object
            // identifier is shown instead.
            if (_ICommProObj.Name().Length > 0)
            {
                _groupBox.Text = "BACnet Object: " + _ICommProObj.Name();
            } else 
            {
                _groupBox.Text = "BACnet Object: " + CommProUtility.GetObjInstanceFromObjIdentifier(_ICommProObj.BACnetObjectIdentifier()).ToString();
            }
            // Casting to an enum and calling ToString gives the member name, and a value with no
            // matching member prints as its digits.
            _lbPropertyValue.Text = ((eBACnetPropertyIdentifier)_propId).ToString();
            _lbReasonValue.Text = ( (ReportBacNetStandardError)_errorCode).ToString();
        }

        private void _btnClose_Click(object sender, EventArgs e)
        {
            this.Close();
        }
    }
}
