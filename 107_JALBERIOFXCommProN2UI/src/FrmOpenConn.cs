using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using System.Resources;
using System.Threading;

using JALBERIO.FXCommProN2.Client;
using JALBERIO.FXCommProN2.Server.Interfaces;

namespace JALBERIO.FXCommProN2.UI
{
    public partial class FrmOpenConn : Form
    {
        ///<summary>
        ///This enumerate represents messages id
        ///for this form
        ///</summary>
        private enum eConnFormMsg
        {
            KEY_CONNFRM_COM_OCCUPIED,
            KEY_CONNFRM_NO_TEL_NUMBER
        }

        //parameters passed to the dialing thread
        private class ConnectionParams
        {
            /// <summary>
            /// The thread start method takes a single object, so the interface and the number
            /// travel together in this class.
            /// </summary>
            public IN2NetworkInterface NetworkInterface;
            public string Number;

            public ConnectionParams(IN2NetworkInterface iface, string num)
            {
                NetworkInterface = iface;
                Number = num;
            }
        }

        private IN2Client _client;

        private ConnGroupBox _connGrBox;
        private int _Y;                 //current Y of the std ConnGroupBox
        private const int NUMBER_OF_BOXES = 5;
        private const int LowestPos = 10;
        private const int ConnGrBoxHeight = 75;

        private int ConnGrBoxWidth;

        IN2NetworkInterface _selectedInterface;
        ConnectionType _connType;
        string _telNumber;
        eBaudRate _baudRate;

        bool _canClose;

        ResourceManager _rsM;

        FormWaitForDialing _frmWait;

        public FrmOpenConn(List<IN2NetworkInterface> ifaces, ResourceManager rsM, ref IN2Client client)
        {
            InitializeComponent();

            this._client = client;

            this._rsM = rsM;

           
           

            // The group boxes are 35 pixels narrower than panel1 to leave margins, so a 400-pixel
            // panel gives 365-pixel boxes.
            ConnGrBoxWidth = (this.panel1.Width - 20) - 15;
                

            int iLastFormWidth = this.Width;
            // Cancel sits 15 pixels from the form's right edge, and Connect sits 10 pixels left of
            // Cancel. With a 400-pixel form and 75-pixel buttons, Cancel is placed at x=310 and
            // Connect at x=225.
            int iNewbtConnectPos = iLastFormWidth - 15 - btCancel.Width;
            int iNewbtCancelPos = iLastFormWidth - 25 - btCancel.Width - btConnect.Width;

            Point temp = new Point(iNewbtConnectPos, btCancel.Location.Y);

            btCancel.Location = temp;

            // Both buttons take Cancel's Y, so they stay on one row.
            temp = new Point(iNewbtCancelPos, btCancel.Location.Y);

            btConnect.Location = temp;
            
            this._canClose = false;

            //set texts we will need from resource file
            this.Text = this._rsM.GetString("KEY_CONNFRM_HEADER");
            this.btCancel.Text = this._rsM.GetString("KEY_CONNFRM_BTCANCEL");
            this.btConnect.Text = this._rsM.GetString("KEY_CONNFRM_BTCONNECT");

            btConnect.Enabled = true;

            Boolean firstLine = true;

            int count = 0; // count
            int completeHeight = _Y;

            //for every interface
            foreach (IN2NetworkInterface ifiterator in ifaces)
            {
                //ConnGroupBox contiene un Radio Button y un textBox
                _connGrBox = new ConnGroupBox(ifiterator, ConnGrBoxWidth, this._rsM, firstLine);

                // Boxes are stacked 75 pixels apart from a 10-pixel offset, so box n has its top
                // at 10 + 75*n.
                _connGrBox.Location = new Point(LowestPos, LowestPos + _Y);
                _connGrBox.Height = ConnGrBoxHeight;
                _connGrBox.Width = ConnGrBoxWidth;

                _connGrBox.RadioBtnHasChanged += new ConnGroupBox.RadioBtnHasChangedHandler(_connGrBox_RadioBtnHasChanged);

                panel1.Controls.Add(_connGrBox);
                count++;
                _Y = _Y + ConnGrBoxHeight;
                // The form only grows for the first NUMBER_OF_BOXES boxes; boxes after the fifth
                // are added to panel1 beyond the visible height. Three boxes give 225+75+5=305;
                // seven boxes stop at 375+75+5=455.
                if (count <= NUMBER_OF_BOXES)
                {
                    completeHeight = _Y + ConnGrBoxHeight + 5;
                }

                //first line is the selected by actually coded
                //here we have the first radioButton selected
                if (firstLine)
                {
                    firstLine = false;
                }
            }
            // The extra 102 pixels are for the header and the button row. An empty list leaves
            // completeHeight at 0, so the form is 102 pixels high.
            this.Height = completeHeight + (40 + 32 + 30);
         
        }

        //returns selected interface
        public IN2NetworkInterface SelectedInterface
        {
            get { return (this._selectedInterface); }
            set { this._selectedInterface = value; }
        }

        //returns the type of connection requested
        public ConnectionType ConnType
        {
            get { return (this._connType); }
            set { this._connType = value; }
        }

        //returns baud rate
        public eBaudRate BaudRate
        {
            get { return (this._baudRate); }
            set { this._baudRate = value; }
        }

        //returns telephone number
        public string TelNumber
        {
            get { return (this._telNumber); }
            set { this._telNumber = value; }
        }

        public bool CanClose
        {
            get { return _canClose; }
        }

        //open serial port
        //try to open the serial port selected for this connection
        // in the network client object
        private void btConnect_Click(object sender, EventArgs e)
        {

            //look for the selected one (Yes, here the enumerator tricks again!!!)
            foreach (Control ctrl in this.panel1.Controls)
            {
                // The change handler clears isSelected on every other box, so normally only one
                // box matches here.
                if (ctrl is ConnGroupBox && ((ConnGroupBox)ctrl).isSelected)
                {
                    if (((ConnGroupBox)ctrl).SelectedNetworkInterface.IsDialUp)
                    {//check if the interface is DialUp,
                        // and all the parameters needed to use it

                       this.ConnType = ConnectionType.DialUpConnection;
                       this.BaudRate = (eBaudRate)((ConnGroupBox)ctrl).BaudRate;

                        // Only an exactly empty number is rejected. The dialog then stays open
                        // with nothing selected.
                        if (((ConnGroupBox)ctrl).TelNumber == "")//check if it is the tel. number
                        {
                            //if not, show this message
                            MessageBox.Show(Utils.GetTextFromKey(_rsM,
                                        eConnFormMsg.KEY_CONNFRM_NO_TEL_NUMBER.ToString() ), Utils.GetTextFromKey(_rsM,
                                        "KEY_MSGBOX_ERROR" ), MessageBoxButtons.OK, MessageBoxIcon.Asterisk);

                        }
                        else
                        { //if the tel. number exist
                            //get the number
                            this.SelectedInterface = ((ConnGroupBox)ctrl).SelectedNetworkInterface;

                            this.TelNumber = ((ConnGroupBox)ctrl).TelNumber;

                            // The port is opened before dialing. On failure OpenSerialPort has
                            // already shown a message and cleared _selectedInterface, so _canClose
                            // stays false.
                            if (! OpenSerialPort(this.SelectedInterface
                                     , this.ConnType, this.BaudRate))
                            {
                                break;
                            }
                            else
                            {
                               
                                try
                                {
                                    //create and start thread
                                    Thread thread = new Thread(this.threadConnect);
                                    ConnectionParams param 
                                        = new ConnectionParams(this._selectedInterface, this.TelNumber);
                                    //digamos al cliente en el formulario, que indique la requerida informacion
                                    // The wait dialog and its handle exist before the thread starts, so
                                    // the thread's close or failure always reaches it (through ShowDialog's loop).
                                    this._frmWait = new FormWaitForDialing(this._rsM
                                                ,this._selectedInterface,TelNumber);
                                    IntPtr waitHandle = this._frmWait.Handle;
                                    thread.Start(param);

                                    this.Refresh();

                                    // This blocks the click handler until the wait dialog closes,
                                    // while dialing continues on the worker thread.
                                    this._frmWait.ShowDialog();

                                }
                                catch (NetworkException xn)
                                {
                                    //error when trying to open serial port
                                    MessageBox.Show(Utils.GetTextFromKey(this._rsM, xn.Message),
                                            Utils.GetTextFromKey(this._rsM,
                                            "KEY_MSGBOX_ERROR"), MessageBoxButtons.OK, MessageBoxIcon.Error);

                                    this._selectedInterface = null;

                                    break;

                                }

                                
                            }

                        }
                         

                    }
                    else
                    {
                        this.ConnType = (ConnectionType)((ConnGroupBox)ctrl).ConnType;
                        // Non-modem connections clear the number, so callers never read one left
                        // from an earlier modem choice.
                        this.TelNumber = "";

                        this.BaudRate = (eBaudRate)((ConnGroupBox)ctrl).BaudRate;

                        // This must be set before OpenSerialPort, which opens SelectedInterface
                        // rather than its iFace argument.
                        this.SelectedInterface = ((ConnGroupBox)ctrl).SelectedNetworkInterface;

                        OpenSerialPort(this.SelectedInterface
                                     , this.ConnType, this.BaudRate);
                    }


                }//if(ctrl is ConnGroupBox...
               
            }//foreach

            // Every failure path nulls _selectedInterface, so _canClose is set only after a
            // successful open.
            if (this._selectedInterface != null)
            {
                this._canClose = true;
            }
   

        }

        //this thread method is for being able to cancel
        //communications while a modem is dialing
        private void threadConnect(object obj)
        {
            ConnectionParams param = (ConnectionParams)obj;

            try
            {
                //comunication speed and time out
                this._client.SetNetworkParameters(NetworkTimeout.DialUp, 5);

                // Connect blocks only this worker thread, so the wait dialog stays responsive.
                this._client.Connect(param.Number);

                //show communication formwait close
                if (this._frmWait != null)
                {
                   _frmWait.CloseDialog();
                }
            }
            catch(Exception ex)
            {
                try
                {
                    // Only the modem path starts this thread, hence the fixed connection type.
                    // Errors from Close are swallowed so the dial failure still reaches the wait
                    // dialog.
                    this._client.Close(param.NetworkInterface, ConnectionType.DialUpConnection);

                }
                catch
                {

                }
                // A NetworkException shows a generic localized text, while any other exception
                // shows its raw message.
                if (ex is NetworkException)
                {
                    _frmWait.SetDialFail(Utils.GetTextFromKey(this._rsM, "KEY_DWN_PRG_ERRS_NOT_HANDLED"));
                }
                else
                {
                    _frmWait.SetDialFail(ex.Message);
                }

                //nos quedamos sin interfaz
                this._selectedInterface = null;

            }
            
        }

        //help function to open serial port
        //wraper of the Client.Open() function
        private bool OpenSerialPort(IN2NetworkInterface iFace,
                                    ConnectionType ConnType,
                                    eBaudRate BaudRate )
        {
            try
            {
                this._client.Open(this.SelectedInterface, ConnType, BaudRate);

                return (true);
            }
            catch (NetworkException ex)
            {
                //we did not stablish any communication flow since 
                //we received an exception
                try
                {
                    // Errors from Close are ignored so the user still gets the open-failure
                    // message.
                    this._client.Close(this.SelectedInterface, ConnType);

                }
                catch
                {
                }

                //so we need to inactivate this interface
                //and be sure the value is null
                this._selectedInterface = null;

                // Only Connection_Fail has its own text. Every other network error is reported as
                // a port-open failure.
                eNetworkError err = ex.NetworkError;
                //something wrong!!!
                if (err == eNetworkError.KEY_NET_ERROR_FAIL_CONNECT)
                {
                    MessageBox.Show(Utils.GetTextFromKey(this._rsM, "KEY_NET_ERROR_CONNECTION_FAIL"),
                        Utils.GetTextFromKey(this._rsM, "KEY_MSGBOX_ERROR"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
                else
                {
                    MessageBox.Show(Utils.GetTextFromKey(this._rsM, "KEY_NET_ERROR_FAIL_OPEN_PORT"),
                        Utils.GetTextFromKey(this._rsM, "KEY_MSGBOX_ERROR"), MessageBoxButtons.OK, MessageBoxIcon.Error);
                }

                return(false);
            }
        }

        private void btCancel_Click(object sender, EventArgs e)
        {
            // Cancelling marks the form closable even though no interface is selected.
            this._canClose = true;
        }

        private void FrmOpenConn_FormClosing(object sender, FormClosingEventArgs e)
        {            
            this._canClose = true;
        }

        /// <summary>
        /// eLook for the selected one in order to make the butConnet enabled.
        private void _connGrBox_RadioBtnHasChanged(object sender )
        {
            //eLook for the selected one (Yes, here the enumerator tricks again!!!)
            foreach (Control ctrl in this.panel1.Controls)
            {
                // sender must be a ConnGroupBox, since it is cast without a check.
                if ((ctrl is ConnGroupBox) && (ctrl != (ConnGroupBox)sender))
                {
                    ((ConnGroupBox)ctrl).isSelected = false;
                }
            }
            
            btConnect.Enabled = true;
            // Enter triggers Connect again once a box is chosen.
            this.AcceptButton = this.btConnect;
        }

        /// <summary>
        /// To resize the windows form according to the interfaces obtained.
        private int GetGroupBoxWidth(List<IN2NetworkInterface> ifaces)
        {
            int tamaño = 0;
            foreach (IN2NetworkInterface ifiterator in ifaces)
            {
                if (tamaño < ifiterator.Name.Length)
                {
                    tamaño = ifiterator.Name.Length;
                }

            }
            // The width is 160 pixels per character of the longest interface name, so an
            // 8-character name gives 1280. An empty list gives 0.
            return (tamaño * 160);

        }
    }
}
