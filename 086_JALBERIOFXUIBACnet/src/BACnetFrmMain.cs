/*
 * Hosts a profile grid and a properties grid, each backed by a manager object that the constructor
 * creates and sets as that grid's table model. User actions from the buttons and menus are
 * forwarded to public delegate fields that the owner of the form supplies. The call order is
 * fixed: the designer builds the controls, _initControls creates the managers, and
 * _associateEvents wires the handlers. On Load the profile is read into the grids. Closing with
 * OK, Apply and documentation generation all first ask the CheckMissingLink callback and stop when
 * it returns false.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

using DevComponents.DotNetBar;

using JALBERIO.BACnet.Core;
using JALBERIO.UI.UserControls.TableDataGridView;
using JALBERIO.Common.Utilities;
using JALBERIO.FX.Profiles.BACnet.Interfaces;

namespace JALBERIO.FX.UI.BACnet
{
    // Delegates definition
    public delegate void AddUIObject(IFXBACnetObject fxBacObj);
    public delegate void AssociateProperty(JALBERIOGridRow uiBacProp);
    public delegate void ApplyChangesToProfile();

    // Form to manage BACnet profiles and properties
    internal partial class BACnetFrmMain : Form
    {
        // Constants
        private const string FRM_TXT_PRFX = "BACnet Protocol";
        private const string FRM_TXT_SEPARATOR = " - ";
        private const string FRM_TXT_OPEN_BRCKT = " (";
        private const string FRM_TXT_CLOSE_BRCKT = ")";

        // Attributes
        private UIBACnetProfileManager _UIBACnetProfileManager = null;
        private UIBACnetPropertiesManager _UIBACnetPropertiesManager = null;
        /// <summary>
        /// These callbacks are set by the form's owner. Each handler below calls its delegate
        /// directly, so each must be assigned before its button, menu item or OK close is used.
        /// </summary>
        public ApplyChangesToProfile ApplyChangesToProfile;
        public CheckMissingLink CheckMissingLink;
        public ChangeMeausureSystem ChangeMeausureSystem;
        public FastMap FastMap;
        public GenerateDocumentation GenerateDocumentation;

        /// <summary>
        /// InitializeComponent must run before _initControls, because the managers are built around
        /// grids the designer creates; events are wired last, once the managers exist.
        /// </summary>
        internal BACnetFrmMain(string appName, string devName)
        {
            System.Windows.Forms.Application.EnableVisualStyles();
            InitializeComponent();
            _initControls(appName, devName);
            _associateEvents();
        }

        #region Properties

        internal UIBACnetProfileManager UIBACnetProfileManager
        {
            get
            {
                return _UIBACnetProfileManager;
            }
        }

        internal UIBACnetPropertiesManager UIBACnetPropertiesManager
        {
            get
            {
                return _UIBACnetPropertiesManager;
            }
        }

        #endregion

        #region Internal methods

        /// <summary>
        /// Sets both unit menu checks from one value, so at most one is checked. For example, US
        /// unchecks SI and checks US, and a value that is neither leaves both unchecked.
        /// </summary>
        internal void _configureUoM(JALBERIO.Common.UoM.MeasureSystem UoM)
        {
            mnuSI.Checked = UoM == JALBERIO.Common.UoM.MeasureSystem.SI;
            mnuUS.Checked = UoM == JALBERIO.Common.UoM.MeasureSystem.US;
        }

        /// <summary>
        /// Apply starts disabled in the designer; this turns it on, and a successful Apply turns it
        /// off again.
        /// </summary>
        internal void EnabledApplyButton(bool enabled)
        {
            btnApply.Enabled = enabled;
        }

        /// <summary>
        /// For example, 12 shows "Number of objects: 12".
        /// </summary>
        internal void UpdateStatusBar(int nOfObjs)
        {
            lblStsBar.Text = "Number of objects: " + nOfObjs;
        }

        #endregion

        #region Private methods

        // Procedure called to initialize controls
        private void _initControls(string appName, string devName)
        {
            // Icon
            Icon = UIBACnetResManager.RetriveIcon(Name);

            // Form
            Text = FRM_TXT_PRFX;

            // Models
            _UIBACnetProfileManager = new UIBACnetProfileManager(grdBACnetProfile);
            // The grid reads and edits its rows through the manager assigned here as its
            // TableModel.
            grdBACnetProfile.TableModel = _UIBACnetProfileManager;

            _UIBACnetPropertiesManager = new UIBACnetPropertiesManager(grdBACnetProperties);
            grdBACnetProperties.TableModel = _UIBACnetPropertiesManager;
        }

        // Procedure called to associate events
        private void _associateEvents()
        {
            this.Load += new EventHandler(BACnetFrmMain_Load);
            this.FormClosing += new FormClosingEventHandler(BACnetFrmMain_FormClosing);

            // Buttons
            btnOk.Click += new EventHandler(btnOk_Click);
            btnApply.Click += new EventHandler(btnApply_Click);

            mnuDocumentation.Click += new EventHandler(mnuDocumentation_Click);

            mnuMapSwPoints.Click += new EventHandler(mnuMapSwPoints_Click);
            mnuMapHwPoints.Click += new EventHandler(mnuMapHwPoints_Click);
            mnuMapEvents.Click += new EventHandler(mnuMapEvents_Click);
            mnuMapCalendar.Click += new EventHandler(mnuMapCalendar_Click);
            mnuMapSchedule.Click += new EventHandler(mnuMapSchedule_Click);

            mnuSI.Click += new EventHandler(mnuSI_Click);
            mnuUS.Click += new EventHandler(mnuUS_Click);
        }

        #endregion

        #region Event handlers

        private void BACnetFrmMain_Load(object sender, EventArgs e)
        {
            // Mono creates the form's binding context on the first list edit and rebinds both grids there,
            // which ended that edit: it is created here.
            this.BindingContext = new BindingContext();
            // The profile is loaded only after the new binding context is set, so both grids bind
            // against that context.
            _UIBACnetProfileManager.LoadProfile();
        }

        private void BACnetFrmMain_FormClosing(object sender, FormClosingEventArgs e)
        {
            // DialogResult is OK only when the form is closed through the OK button. The close is
            // then cancelled while links are missing, which keeps the form open. Cancel and the
            // window's close box skip this check.
            if (DialogResult == System.Windows.Forms.DialogResult.OK &&
                    CheckMissingLink() == false)
            {
                e.Cancel = true;
            }
        }

        // Ok button
        private void btnOk_Click(object sender, EventArgs e)
        {
            // Close the form confirming the changes
            DialogResult = System.Windows.Forms.DialogResult.OK;
        }

        // Apply button
        private void btnApply_Click(object sender, EventArgs e)
        {
            // Changes are pushed to the profile only when the link check passes. Apply then stays
            // disabled until EnabledApplyButton(true) is called again.
            if (CheckMissingLink())
            {
                ApplyChangesToProfile();

                EnabledApplyButton(false);
            }
        }

        // Generate documentation
        private void mnuDocumentation_Click(object sender, EventArgs e)
        {
            SaveFileDialog dlg = new SaveFileDialog();
            dlg.Title = "Save documentation.";
            dlg.Filter = "word files (*.doc)|*.doc";
            // With the *.doc filter, AddExtension appends ".doc" when the typed name has no
            // extension.
            dlg.AddExtension = true;

            // Links are checked before the user is asked for a file, so a failed check never opens
            // the dialog.
            if (CheckMissingLink())
            {
                if (dlg.ShowDialog() == DialogResult.OK)
                {
                    // Lets pending window messages, such as repainting the area under the closed
                    // dialog, run before generation starts.
                    System.Windows.Forms.Application.DoEvents();
                    try
                    {
                        GenerateDocumentation(dlg.FileName);
                    }
                    catch (Exception ex)
                    {
                        // Any exception from the generator is shown to the user and not rethrown,
                        // so the form stays open.
                        MessageBox.Show(ex.Message, "Error during documentation generation",
                                MessageBoxButtons.OK, MessageBoxIcon.Error);
                    }
                }

                // Runs whether the dialog was accepted or cancelled, but only when the link check
                // passed.
                Cursor.Current = Cursors.Default;
            }
        }

        // SI meaure system
        private void mnuSI_Click(object sender, EventArgs e)
        {
            // The SI check is set first. The owner is then told to switch systems, and the
            // properties grid is shown again to reflect the change.
            _configureUoM(JALBERIO.Common.UoM.MeasureSystem.SI);
            if (mnuSI.Checked)
            {
                ChangeMeausureSystem(JALBERIO.Common.UoM.MeasureSystem.SI);

                _UIBACnetPropertiesManager.ShowProperties();
            }
        }

        // US measure system
        private void mnuUS_Click(object sender, EventArgs e)
        {
            // Mirrors the SI handler with the US measure system.
            _configureUoM(JALBERIO.Common.UoM.MeasureSystem.US);
            if (mnuUS.Checked)
            {
                ChangeMeausureSystem(JALBERIO.Common.UoM.MeasureSystem.US);

                _UIBACnetPropertiesManager.ShowProperties();
            }
        }

        // Software points map
        private void mnuMapSwPoints_Click(object sender, EventArgs e)
        {
            // Every fast-map menu item calls the same FastMap callback and differs only in the
            // item type it passes. The Software item starts disabled in the designer.
            FastMap(eBACnetItemType.Software);
        }

        // Hardware points map
        private void mnuMapHwPoints_Click(object sender, EventArgs e)
        {
            FastMap(eBACnetItemType.Hardware);
        }

        // Events map
        private void mnuMapEvents_Click(object sender, EventArgs e)
        {
            FastMap(eBACnetItemType.Events);
        }

        // Calendar map
        private void mnuMapCalendar_Click(object sender, EventArgs e)
        {
            FastMap(eBACnetItemType.Calendar);
        }

        // Schedule map
        private void mnuMapSchedule_Click(object sender, EventArgs e)
        {
            FastMap(eBACnetItemType.Schedule);
        }

        #endregion
    }
}
