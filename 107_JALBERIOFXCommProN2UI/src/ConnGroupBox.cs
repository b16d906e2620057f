/*
 * Shows one network interface as a selectable row on a connection form. Each row has a radio
 * button labelled with the interface, a baud-rate list, and either a phone-number box (dial-up
 * interfaces) or a connection-type list (other interfaces). Control positions are worked out from
 * the group width before any control is built. Clicking the radio button, or focusing any input,
 * raises RadioBtnHasChanged with this group as sender, so the parent can react. The parent then
 * reads the interface, number, connection type and baud rate through the public properties.
 */
using System;
using System.Text;
using System.Windows.Forms;
using JALBERIO.FXCommProN2.Client;
using JALBERIO.FXCommProN2.Server.Interfaces;
using System.Resources;
using System.Drawing;

namespace JALBERIO.FXCommProN2.UI
{
    //Main control for Connection Form
    public class ConnGroupBox : GroupBox
    {
        //Coordinate holes
        int RdSelectXPos;
        int RdSelectYPos;
        int MtbTelNumbXPos;
        int MtbTelNumbYPos;
        int CbConnTypeNumbXPos;
        int CbConnTypeNumbYPos;
        int CbBaudRateXPos;
        int CbBaudRateYPos;
        int LbEnterNumberXPos;
        int LbEnterNumberYPos;
        int LbSelectConnTypeXPos;
        int LbSelectConnTypeYPos;
        int LbSelectBaudRateXPos;
        int LbSelectBaudRateYPos;



        //Control variables
        RadioButton _rdselect;
        MaskedTextBox _mtbTelNumber;
        ComboBox _cbConnType;
        ComboBox _cbBaudRate;
        IN2NetworkInterface _iface;
        Label _lbEnterNumber;
        Label _lbSelectConnType;
        Label _lbBaudRate;

        //Constructor
        public ConnGroupBox(IN2NetworkInterface iface, int gbWidth, ResourceManager rsM, bool CheckedStatus)
        {

            _iface = iface; //Getting currently selected network interface
            // Must run before any Location is set, because every control position below is read
            // from the coordinate fields it fills.
            _CreateCoords(gbWidth);


            _rdselect = new RadioButton();
            _rdselect.AutoSize = true;
            _rdselect.UseVisualStyleBackColor = true;
            _rdselect.Location = new Point(RdSelectXPos, RdSelectYPos);
            // With no user name the label is only the interface name; otherwise it is the user
            // name, the KEY_NETVIEW_ON resource text and the name. The trailing spaces pad the
            // auto-sized radio button.
            if (((INetworkInterface)iface).UserName == "")
                _rdselect.Text = ((INetworkInterface)iface).Name + "     ";
            else
                _rdselect.Text = ((INetworkInterface)iface).UserName + rsM.GetString("KEY_NETVIEW_ON") + ((INetworkInterface)iface).Name + "     ";
            _rdselect.TextAlign = ContentAlignment.MiddleLeft;

            _rdselect.Checked = CheckedStatus;
            isSelected = CheckedStatus;

            // Click is used rather than CheckedChanged, so only a user click notifies the parent,
            // not setting Checked in code.
            _rdselect.Click += new EventHandler(_rdselect_Click);

            _lbBaudRate = new Label();
            _lbBaudRate.Text = rsM.GetString("KEY_CONNFRM_LBSELECTBAUDRATE");
            _lbBaudRate.Location = new Point(LbSelectBaudRateXPos, LbSelectBaudRateYPos);

            _cbBaudRate = new ComboBox();
            _cbBaudRate.Width = 100;
            _cbBaudRate.DropDownStyle = ComboBoxStyle.DropDownList;
            _cbBaudRate.Location = new Point(CbBaudRateXPos, CbBaudRateYPos);

            //Add to GroupBox
            this.Controls.Add(_rdselect);

            //If this is a dialup interface
            if (iface.IsDialUp == true)
            {
                _mtbTelNumber = new MaskedTextBox();
                _mtbTelNumber.Location = new Point(MtbTelNumbXPos, MtbTelNumbYPos);
                _mtbTelNumber.Width = 160;
                _mtbTelNumber.GotFocus += new EventHandler(_mtbTelNumber_GotFocus);

                _lbEnterNumber = new Label();
                _lbEnterNumber.AutoSize = true;
                _lbEnterNumber.Location = new Point(LbEnterNumberXPos, LbEnterNumberYPos);
                _lbEnterNumber.Text = rsM.GetString("KEY_CONNFRM_LBENTERNUMBER");

                //Add items in combo box
                for (int i = 0; i < 5; i++)
                {
                    eBaudRate tmpeBR = (eBaudRate)i;
                    // Drops the first nine characters of the enum member name and shows the rest,
                    // so every eBaudRate name listed must be at least nine characters long. Items
                    // are added in enum order, so a list index equals the eBaudRate value.
                    string stmpeBR = tmpeBR.ToString().Substring(9, tmpeBR.ToString().Length - 9);

                    _cbBaudRate.Items.Add(stmpeBR);
                }

                _cbBaudRate.SelectedIndex = 0;
                _cbBaudRate.GotFocus += new EventHandler(_cbBaudRate_GotFocus);

                //Add controls
                this.Controls.Add(_mtbTelNumber);
                this.Controls.Add(_lbEnterNumber);
            }//If the interface is not a dial up
            else
            {
                _cbConnType = new ComboBox();
                _cbConnType.DropDownStyle = ComboBoxStyle.DropDownList;
                _cbConnType.Location = new Point(CbConnTypeNumbXPos, CbConnTypeNumbYPos);
                _cbConnType.Items.Add(rsM.GetString("KEY_CONNFRM_CONNTYPE_N2CONN"));
                _cbConnType.Items.Add(rsM.GetString("KEY_CONNFRM_CONNTYPE_DIRCONN"));
                _cbConnType.Items.Add(rsM.GetString("KEY_CONNFRM_CONNTYPE_DISPLAY"));
                // Picks the first entry by its text. The handler is attached only afterwards, so
                // this selection does not run _cbConnType_SelectedIndexChanged while the baud-rate
                // list is still empty.
                _cbConnType.SelectedItem = rsM.GetString("KEY_CONNFRM_CONNTYPE_N2CONN");
                //HACK: combo is not fully selected (long strings), so I widen it a little more
                _cbConnType.Width += 39;
                _cbConnType.GotFocus += new EventHandler(_cbConnType_GotFocus);
                _cbConnType.SelectedIndexChanged += new EventHandler(_cbConnType_SelectedIndexChanged);

                //Add items in combo box
                for (int i = 0; i <= 2; i++)
                {
                    // Non-dial-up interfaces offer only the first three baud-rate values (0 to 2).
                    eBaudRate tmpeBR = (eBaudRate)i;
                    string stmpeBR = tmpeBR.ToString().Substring(9, tmpeBR.ToString().Length - 9);

                    _cbBaudRate.Items.Add(stmpeBR);
                }
                _cbBaudRate.SelectedIndex = 0;
                _cbBaudRate.GotFocus += new EventHandler(_cbBaudRate_GotFocus);
                _lbSelectConnType = new Label();
                _lbSelectConnType.AutoSize = true;
                _lbSelectConnType.Location = new Point(LbSelectConnTypeXPos, LbSelectConnTypeYPos);
                _lbSelectConnType.Text = rsM.GetString("KEY_CONNFRM_LBSELECTCONNTYPE");

                //Add control
                this.Controls.Add(_cbConnType);
                this.Controls.Add(_lbSelectConnType);

            }

            this.Controls.Add(_cbBaudRate);
            this.Controls.Add(_lbBaudRate);
        }

        void _cbBaudRate_GotFocus(object sender, EventArgs e)
        {
            SetFocusOnThisGroup();
        }

        void _mtbTelNumber_GotFocus(object sender, EventArgs e)
        {
            SetFocusOnThisGroup();
        }

        void _cbConnType_GotFocus(object sender, EventArgs e)
        {
            SetFocusOnThisGroup();
        }

        // disable baud rate lst if display put is selected
        void _cbConnType_SelectedIndexChanged(object sender, EventArgs e)
        {
            // The list index is cast straight to ConnectionType, so the three items must stay in
            // the enum's order.
            ConnectionType conntype = (ConnectionType)_cbConnType.SelectedIndex;

            if (conntype == ConnectionType.DisplayRemoteConnection)
            {
                // With the display connection type the baud rate is reset to the first entry and
                // locked. Choosing any other type re-enables the list but keeps the current
                // choice.
                _cbBaudRate.SelectedIndex = 0;
                _cbBaudRate.Enabled = false;
            }
            else
            {
                _cbBaudRate.Enabled = true;
            }
            return;
        }

        // set coordinates of the control
        private void _CreateCoords(int gbWidth)
        {
            RdSelectXPos = 20;
            // For example, gbWidth 500 puts the baud-rate label and list at x=340 and the middle
            // column (connection type or phone number) at x=150, in two rows at y=20 and y=40.
            LbSelectBaudRateXPos = gbWidth - 160;
            CbBaudRateXPos = gbWidth - 160;
            LbSelectConnTypeXPos = CbBaudRateXPos - 190;
            CbConnTypeNumbXPos = CbBaudRateXPos - 190;
            LbEnterNumberXPos = CbBaudRateXPos - 190;
            MtbTelNumbXPos = CbBaudRateXPos - 190;

            RdSelectYPos = 30;
            LbSelectBaudRateYPos = 20;
            CbBaudRateYPos = 40;
            LbSelectConnTypeYPos = 20;
            CbConnTypeNumbYPos = 40;
            LbEnterNumberYPos = 20;
            MtbTelNumbYPos = 40;
        }

        // implement radio button event
        // when one group has been set selected other group must set unselect!
        private void SetFocusOnThisGroup()
        {
            // The event is raised directly, so the parent must subscribe before the user can focus
            // or click anything in this group.
            RadioBtnHasChanged(this);
            // This group's radio button is checked after the parent has been notified.
            isSelected = true;
        }

        public delegate void RadioBtnHasChangedHandler(object sender);
        public event RadioBtnHasChangedHandler RadioBtnHasChanged;

        private void _rdselect_Click(object sender, EventArgs e)
        {
            RadioBtnHasChanged(this);
        }

        // following accessors help parent control access private members

        internal bool isSelected
        {
            // Selection state has no field of its own; it lives only in the radio button's Checked
            // value.
            get { return _rdselect.Checked; }
            set { _rdselect.Checked = value; }
        }

        public IN2NetworkInterface SelectedNetworkInterface
        {
            get { return _iface; }
        }

        public string TelNumber
        {
            // Only for dial-up groups; for other interfaces the masked text box is never created.
            get { return _mtbTelNumber.Text; }
        }

        public object ConnType
        {
            // Returns the connection-type index as a boxed int; meaningful only for non-dial-up
            // groups, where the list exists.
            get { return _cbConnType.SelectedIndex; }
        }

        public int BaudRate
        {
            // The index equals the eBaudRate value, because the list was filled in enum order
            // starting at 0.
            get { return _cbBaudRate.SelectedIndex; }
        }
    }
}
