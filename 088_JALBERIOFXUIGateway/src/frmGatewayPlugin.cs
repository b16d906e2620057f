/*
 * Presents a dialog where a user chooses which points and attributes of a gateway device are
 * exposed as inputs, outputs and initial-value attributes, and returns the result as an XML
 * string. The constructor builds a GWPlugInManager and loads the device from supplied XML or from
 * a Sys91 template; otherwise the Shown handler asks for an N2 PRN file. The left grid uses this
 * form as its ITableModel, so GetGridCell, GetValue, GetCellStyle and RefreshRow decide each
 * cell's type, content and look from the device model. Edits flow back through the cell event
 * handlers into the bindings. Every selection change rebuilds the right-hand preview, which packs
 * the selected bindings into numbered gateway objects within the database limits, and OK or Apply
 * serializes the manager's state into the Gateway property that the caller reads after the dialog
 * closes.
 */
#region "Imports"

using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.ComponentModel;
using System.Xml;

using JALBERIO.UI.UserControls.TableDataGridView;
using JALBERIO.Common.Devices.Gateway;

using JALBERIO.FX.Devices.Gateway;
using JALBERIO.FX.Objects.Gateway;
using JALBERIO.FX.Objects;
using JALBERIO.FX.Compilers;
using JALBERIO.FX.Types;
using JALBERIO.FX.Devices;
using JALBERIO.FX.Profiles.N2;

using JALBERIO.Common;
using JALBERIO.Common.Items;
using JALBERIO.Common.Types;
using JALBERIO.Common.UoM;
using JALBERIO.Common.Types.UI;
using JALBERIO.Utilities;
using JALBERIO.Common.Utilities;

#endregion

namespace JALBERIO.FX.UI.Gateway
{
    /// <summary>
    /// Implements IFormGateway for the Gateway result and ITableModel for the device grid. The nine
    /// columns are 0 tree name, 1 Use, 2 Init, 3 Init Value, 4 Write, 5 Write Cmd, 6 Write Mode, 7
    /// Read and 8 Read Mode. Write maps to an attribute's Input binding, Read to its Output binding
    /// and Init to its Attribute binding.
    /// </summary>
    public class frmGatewayPlugin : Form, IFormGateway, JALBERIO.UI.UserControls.TableDataGridView.ITableModel
    {
        #region "Constants"
        /// <summary>
        /// Font family for every cell style built by GetCellStyle.
        /// </summary>
        private const string K_FONT_NAME = "Microsoft Sans Serif";

        // configuration xml
        private const string OBJ_CONFIG_FILE = @"O_gateway_id\GatewayInfo.xml";
        private const string OBJ_CONFIG_NODE = @"GatewayInfo/GatewayConfig";

        #endregion

        #region "Member Variables"
        private System.Windows.Forms.ImageList imageList1;
        private JALBERIOGrid jalberioGridDev;
        private System.Windows.Forms.Button btOk;
        private System.Windows.Forms.Button btCancel;
        private JALBERIOGrid jalberioGridObjPV;
        private System.Windows.Forms.Button btApply;
        private DevComponents.DotNetBar.PanelEx panelEx1;
        private System.Windows.Forms.PictureBox pictureBox3;
        private System.Windows.Forms.PictureBox pictureBox2;
        private System.Windows.Forms.PictureBox pictureBox1;

        /// <summary>
        /// Vertical space below the split container. It is measured once in the Load handler and
        /// subtracted in the Resize handler, so the grids keep leaving room for the buttons.
        /// </summary>
        private int m_nFooterHeight = 0;
        private DevComponents.DotNetBar.TabItem tabItem1;
        private DevComponents.DotNetBar.Bar Menubar;
        private System.Windows.Forms.SplitContainer splitContainer1;
        
        /// <summary>
        /// Owns the gateway device model and produces the XML; both grids read and write its
        /// GwDevice.
        /// </summary>
        private GWPlugInManager      m_oGwManager;
        /// <summary>
        /// Input XML from the caller. When it is non-empty, its Gateway/GwDev node is loaded in the
        /// constructor, and when it is not null the PRN prompt in Shown is skipped.
        /// </summary>
        private string               m_strXmlGateway = null;
        /// <summary>
        /// Stays null until pApplyChanges runs; btCancel_Click relies on that to tell whether
        /// anything was applied.
        /// </summary>
        private string               m_strXmlRetValue = null;
        /// <summary>
        /// Protocol name compared against "Sys91" and "N2Open" to choose how the device is created
        /// and which columns are visible.
        /// </summary>
        private string               m_strProtocol;
        /// <summary>
        /// Device key passed to the manager when a device is built from a Sys91 template or from a
        /// PRN file.
        /// </summary>
        private string               m_strDevKey;
        /// <summary>
        /// Table model for the preview grid, assigned when the form is shown.
        /// </summary>
        private TableModelObjects    m_oObjectGrid;
        /// <summary>
        /// Per-object capacity limits read from the database; each new GwObjectSimulator in the
        /// preview receives these three values.
        /// </summary>
        private int                  m_nInputsLimit;
        private int                  m_nAttributesLimit;
        private int                  m_nOutputsLimit;
        /// <summary>
        /// Builds the value type from an attribute's SNVT type name when its initial value is
        /// edited.
        /// </summary>
        private TypeBuilderEx        m_oTypeBuilder;
        /// <summary>
        /// Firmware type of the master device; for N2Open the value "1" hides the Write Cmd column.
        /// </summary>
        private string               m_strDevFwType;
        private System.Windows.Forms.ContextMenuStrip ContextMenu1;
        private System.Windows.Forms.ImageList imgTree;
        private System.Windows.Forms.ToolStripMenuItem mnuItemEdit;
        private System.Windows.Forms.ContextMenuStrip ContextMenu2;
        private System.Windows.Forms.ToolStripMenuItem mnuSelectAll;
        private System.Windows.Forms.ToolStripMenuItem mnuUnselectAll;

        #endregion

        #region "Constructor"
        /// <summary>
        /// Constructor
        /// </summary>
        public frmGatewayPlugin( string strXmlGateway, string strProtocol, string strSubType,
                                  string strDeviceKey, string strDbPath, string strMeasureSystem,
                                  string strMasterDeviceName, string strMasterDeviceFwVersion)
        {
            // The SNVT file path comes from the database connections for strDbPath, and the type
            // builder instance is obtained for that file.
            DBConnections connections = new DBConnections(strDbPath);

            m_oTypeBuilder = TypeBuilderEx.GetInstance(connections.SNVTFile);

            m_strXmlGateway = strXmlGateway;
            m_strProtocol = strProtocol;
            m_strDevKey = strDeviceKey;
            m_strDevFwType = DBase.GetInstance().GetMasterDeviceFwType(strMasterDeviceName, strMasterDeviceFwVersion);

            // create plugin manager
            m_oGwManager = new GWPlugInManager(strDbPath, strMeasureSystem, strMasterDeviceName, strMasterDeviceFwVersion);

            // Copied into fields once, so every preview rebuild during the dialog's life uses the
            // same limits.
            m_nInputsLimit      = DBase.GetInstance().InputLimit;
            m_nOutputsLimit     = DBase.GetInstance().OutputLimit;
            m_nAttributesLimit  = DBase.GetInstance().AttributeLimit;

            // load devices
            Cursor.Current = Cursors.WaitCursor;
            // Existing configuration takes precedence: supplied XML with a Gateway/GwDev node is
            // loaded, and with no XML a Sys91 device is created from its template. For any other
            // protocol without XML, no device is built here and frmGatewayPlugin_Shown asks for a
            // PRN file instead. XML without a GwDev node loads nothing.
            if (!(string.IsNullOrEmpty(m_strXmlGateway)))
            {
                XmlDocument oDoc = new XmlDocument();
                // LoadXml throws an XmlException on malformed input, and that exception leaves the
                // constructor.
                oDoc.LoadXml(m_strXmlGateway);
                if (oDoc.SelectSingleNode("Gateway/GwDev") != null)
                {
                    m_oGwManager.LoadGatewayDevice(oDoc.SelectSingleNode("Gateway/GwDev"));
                }
            }
            else if( m_strProtocol == "Sys91" )
            {
                m_oGwManager.CreateSys91DeviceFromTemplate(strDeviceKey, strSubType);
            }
            

            // The device is loaded before the controls exist; the grids are filled only later in
            // Shown, after their table models have been set.
            InitializeComponent();

            m_oObjectGrid = new TableModelObjects();
            // The wait cursor covers device loading and control creation. The CellClick hook that
            // follows must come after InitializeComponent, because the grid is created there.
            Cursor.Current = Cursors.Default;

            // Events
            jalberioGridDev.InnerGrid.CellClick += new DataGridViewCellEventHandler(jalberioGridDev_OnCellClick);
        }
        #endregion

        #region "Properties"
        /// <summary>
        /// Returns the XML built by the last OK or Apply, or null if neither has run.
        /// </summary>
        public string Gateway
        {
            get { return m_strXmlRetValue; }
        }
        #endregion
        #region "Private methods"

        /// <summary>
        /// Method that allow us to load a PRN file. 
        /// 
        /// Return false if the user has "cancelled" the operation or the file has not been
        /// loaded propertly.
        /// 
        /// Basically, the calling procedures are notified that nothing has to be done
        /// </summary>
        /// <returns></returns>
        private bool pLoad_PRN()
        {
            // Only N2Open uses a PRN file; other protocols return true without showing a dialog,
            // so callers carry on. For N2Open, a cancelled dialog returns false; otherwise the
            // manager's result of building the device from the chosen file is returned.
            OpenFileDialog oDlg = new OpenFileDialog();

            // only for n2
            if (m_strProtocol == "N2Open")
            {
                oDlg.Filter = "PRN files (*.PRN)|*.PRN";
                if (oDlg.ShowDialog() == DialogResult.OK)
                {
                    return m_oGwManager.CreateN2DeviceFromTemplate(
                            m_strDevKey,
                            oDlg.FileName);
                }
                else return false;
            }

            return true;
        }

        /// <summary>
        /// Set the grid columns visibility.
        /// Populate the grid nodes.
        /// </summary>
        private void pCreateTreeGrid() 
        {
            // Builds a three-level tree: the device row first, one row per point under it, and one
            // row per attribute under each point.
            JALBERIOGridRow oDevRow = jalberioGridDev.AddRow(null, m_oGwManager.GwDevice);

            foreach (GatewayPoint oDevPoint in m_oGwManager.GwDevice.Points)
            {
                JALBERIOGridRow oPointRow = jalberioGridDev.AddRow(oDevRow, oDevPoint);

                // add attributes
                foreach (GatewayDeviceAttribute oAtt in oDevPoint.Attributes)
                {
                    JALBERIOGridRow oAttRow = jalberioGridDev.AddRow(oPointRow, oAtt);
                    // RefreshRow runs once the attribute row exists, so its dependent cells
                    // (enabled check boxes, combo values, init value text) match the bindings. It
                    // reads the row's column 1 value, which GetValue supplies as 1 or 0, and also
                    // recolors the parent point's name.
                    RefreshRow(oAttRow);
                }
            }

            // expand all the nodes.
            jalberioGridDev.ExpandAllNodes(1);

            // hide the command column according to the mode
            switch( m_strProtocol )
            {
                // Column 5 is Write Cmd. Sys91 never shows it, and N2Open shows it only when the
                // master firmware type is not "1"; other protocols keep its default visibility.
                case "Sys91":
                    jalberioGridDev.InnerGrid.Columns[5].Visible = false;
                    break;

                case "N2Open":
                    if (m_strDevFwType == "1") jalberioGridDev.InnerGrid.Columns[5].Visible = false;
                    break;
            }

            // Create an environment variable called DEBUG=1 to see the native N2 commands
            if (Environment.GetEnvironmentVariable("DEBUG", EnvironmentVariableTarget.User) == "1")
            {
                // A user-scope DEBUG variable set to exactly "1" forces column 5 visible, whatever
                // the protocol rule above decided.
                jalberioGridDev.InnerGrid.Columns[5].Visible = true;
            }
        }

        /// <summary>
        /// Refresh the information collected from the "grid".
        /// In fact, it doesn't peek from the grid, but it basically
        /// uses XML information already available on the device
        /// </summary>
        private void pRefreshGridGatewayObjectsPreview() 
        {
            // Rebuilds the preview from scratch on every call. Points and attributes are walked in
            // order, and the selected bindings of each selected attribute go into the current
            // simulated gateway object, or into a new one if any of them would not fit. Because
            // both passes for one attribute use the same simulator, an attribute's bindings are
            // never split across two objects.
            GwObjectPVItem oItem            = null;
            JALBERIOGridRow oGwGridObjectRow     = null;
            JALBERIOGridRow oInputsGridRow       = null;
            JALBERIOGridRow oOutputsGridRow      = null;
            JALBERIOGridRow oAttributesGridRow   = null;

            // Old preview rows are discarded so numbering restarts at Object 1.
            jalberioGridObjPV.RemoveAllRows();

            // Create a simulator for each gateway object we need
            int nGwObjCount = 0;
            // Null until the first attribute with a selected binding arrives; the first pass
            // treats a null simulator as full, and that is how Object 1 gets created.
            GwObjectSimulator oGwSim = null;
            foreach (GatewayPoint oDevPoint in m_oGwManager.GwDevice.Points)
            {
                foreach (GatewayDeviceAttribute oDevAtt in oDevPoint.Attributes)
                {
                    if (!oDevAtt.Selected) continue;

                    // Set when any selected binding of this attribute lacks room in the current
                    // object. The checks run before any increment, so they only test against
                    // counts left by earlier attributes.
                    bool bNotEnoughSpace = false;

                    foreach (GwAttributeBinding oBinding in oDevAtt.Bindings)
                    {
                        if (!oBinding.Selected) continue;

                        // new object? increment
                        if (oGwSim == null)
                        {
                            bNotEnoughSpace = true;
                            continue;
                        }

                        // check attribute space                        
                        switch (oBinding.BindTypeEnum)
                        {
                            // Each binding type is checked against its own limit. For example,
                            // when the current object cannot take another output, an attribute
                            // with a selected Read binding starts a new object even if its input
                            // would still fit.
                            case BindingTypes.Input:
                                if (!oGwSim.CanAddInput()) bNotEnoughSpace = true;
                                break;
                            case BindingTypes.Output:
                                if (!oGwSim.CanAddOutput()) bNotEnoughSpace = true;
                                break;
                            case BindingTypes.Attribute:
                                if (!oGwSim.CanAddAttribute()) bNotEnoughSpace = true;
                                break;
                        }
                    }

                    // Example: the first selected attribute finds oGwSim null, so nGwObjCount
                    // becomes 1 and an "Object 1" row with Inputs, Outputs and Attributes child
                    // rows is added. Later attributes reuse these rows until one does not fit,
                    // which produces "Object 2".
                    if (bNotEnoughSpace)
                    {
                        nGwObjCount++;
                        // Each object starts with its fixed Address and Disable inputs counted, with
                        // the input, output and attribute limits read from the database in the constructor.
                        oGwSim = new GwObjectSimulator(m_nInputsLimit, m_nOutputsLimit, m_nAttributesLimit);

                        oGwGridObjectRow = jalberioGridObjPV.AddRow(null, new GwObjectPV("Object", nGwObjCount));
                        oInputsGridRow = jalberioGridObjPV.AddRow(oGwGridObjectRow, new GWObjectPVItems(BindingTypes.Input));
                        oOutputsGridRow = jalberioGridObjPV.AddRow(oGwGridObjectRow, new GWObjectPVItems(BindingTypes.Output));
                        oAttributesGridRow = jalberioGridObjPV.AddRow(oGwGridObjectRow, new GWObjectPVItems(BindingTypes.Attribute));
                    }

                    // The second pass commits the bindings: each selected one is counted in the
                    // simulator and listed by the attribute's short name under the matching child
                    // row of the current object.
                    foreach (GwAttributeBinding oBinding in oDevAtt.Bindings)
                    {
                        if (!oBinding.Selected) continue;

                        switch (oBinding.BindTypeEnum)
                        {
                            case BindingTypes.Input:
                                oGwSim.IncrementInputs();
                                oItem = new GwObjectPVItem(oDevAtt.ShortName, oBinding.BindTypeEnum);
                                jalberioGridObjPV.AddRow(oInputsGridRow, oItem);
                                break;
                            case BindingTypes.Output:
                                oGwSim.IncrementOutputs();
                                oItem = new GwObjectPVItem(oDevAtt.ShortName, oBinding.BindTypeEnum);
                                jalberioGridObjPV.AddRow(oOutputsGridRow, oItem);
                                break;
                            case BindingTypes.Attribute:
                                oGwSim.IncrementAttributes();
                                oItem = new GwObjectPVItem(oDevAtt.ShortName, oBinding.BindTypeEnum);
                                jalberioGridObjPV.AddRow(oAttributesGridRow, oItem);
                                break;
                        }
                    }
                }
            }

            jalberioGridObjPV.ExpandAllNodes(2);
        }

        /// <summary>
        /// Serializes the current device state as a Gateway element holding the device node
        /// followed by the gateway-objects node, and stores the string for the Gateway property. It
        /// does not close the form, so Apply can run it repeatedly; each run replaces the previous
        /// string.
        /// </summary>
        private void pApplyChanges() 
        {
            XmlDocument oDoc = new XmlDocument();

            XmlNode oGwObjectsNode = m_oGwManager.CreateGatewayObjectsXmlStream();
            XmlNode oGwDevNode     = m_oGwManager.SaveGatewayDeviceForFxBuilder();

            XmlNode oRootNode = oDoc.CreateNode(XmlNodeType.Element, "Gateway", "");
            oDoc.AppendChild(oRootNode);

            XMLUtility.AppendNode(oDoc, oRootNode, oGwDevNode);
            XMLUtility.AppendNode(oDoc, oRootNode, oGwObjectsNode);
            
            // InnerXml of a document created without a declaration, so the string starts directly
            // at the Gateway element.
            m_strXmlRetValue = oDoc.InnerXml;
        }

        /// <summary>
        /// Turns a grid check box value into a bool. Only the exact string "1", which GetValue
        /// produces for a checked box, is true; "0", "True", an empty string or any other text is
        /// false.
        /// </summary>
        private bool pConvertStringToBool(string val) 
        {
            if (val == "1") return true;
            else return false;
        }

        /// <summary>
        /// Ask the attribute editor to change the value of an attribute.
        /// </summary>
        /// <param name="oGwAttribute"></param>
        private void pEditAttributeValue(GatewayDeviceAttribute oGwAttribute) 
        {
            // Editing applies only to an attribute whose Attribute (Init) binding exists and is
            // selected; otherwise the method returns without doing anything.
            GwAttributeBinding oBinding = oGwAttribute.Bindings.GetItem(BindingTypes.Attribute);

            if (oBinding != null)
            { 
                if (oBinding.Selected)
                {
                    // Wraps the attribute in a GatewayAttribute typed from its SNVT type and
                    // seeded with the binding's current value, so the editor opens on that value.
                    JALBERIO.FX.Common.BaseItem anItem = new GatewayAttribute(oGwAttribute.ShortName,
                         m_oTypeBuilder.Build(oGwAttribute.SNVTType), oBinding);
                    anItem.Value = (JALBERIO.Common.Types.Value)oBinding.Value;

                    // The editor is requested for the SI measure system.
                    IFormEditor anEditor = FormManager.GetEditor(MeasureSystem.SI, anItem);

                    anEditor.ShowEditor();
                    // Only an OK result writes back: the new value goes into the binding, and its
                    // text goes into the grid's currently selected cell. Callers reach this method
                    // from the Init Value column.
                    if (anEditor.DialogResult == DialogResult.OK)
                    {
                        oBinding.Value = anEditor.Value;
                        jalberioGridDev.SelectedCell.Value = oBinding.Value.ToString();
                    }
                }
            }
        }

        #endregion

        /// <summary>
        /// Explicit interface form of the Gateway property, returning the same field.
        /// </summary>
        string IFormGateway.Gateway
        {
            get { return m_strXmlRetValue; }
        }

        #region "Private Event Handlers"

        /// <summary>
        /// Cancel still reports OK when Apply has already produced XML, so the caller picks up the
        /// applied changes. Only when nothing was applied does it return Cancel.
        /// </summary>
        private void btCancel_Click(object sender, EventArgs e)
        {
            if (m_strXmlRetValue != null)
            {
                this.DialogResult = DialogResult.OK;
            }
            else
            {
                this.DialogResult = DialogResult.Cancel;
            }
            this.Close();
        }

        /// <summary>
        /// Measures the footer once the layout exists. With the designer sizes, a client height of
        /// 589 minus a splitter height of 437 gives 152 pixels, which frmGatewayPlugin_Resize keeps
        /// free.
        /// </summary>
        private void frmGatewayPlugin_Load(object sender, EventArgs e)
        {
            m_nFooterHeight = Math.Abs(splitContainer1.ClientSize.Height - this.ClientSize.Height);
        }

        /// <summary>
        /// Runs once the form is visible: it resizes the form, asks for a PRN file when the
        /// constructor had no device source, and fills both grids if a device exists.
        /// </summary>
        private void frmGatewayPlugin_Shown(object sender, EventArgs e)
        {
            // Overrides the designer size. The resulting Resize event stretches the split
            // container, using the footer height already measured in Load.
            this.Size = new Size(970, 600);

            // load and show
            bool bReturnValue = false;
            // Sys91 devices and supplied XML were handled in the constructor, so only the
            // remaining case prompts for a PRN file.
            if ((m_strProtocol == "Sys91") || (m_strXmlGateway != null))
            {
            }
            else
            {
                bReturnValue = pLoad_PRN();
                // Close does not end this method, so the GwDevice check below still guards the
                // grid setup when the prompt was cancelled.
                if (!bReturnValue) this.Close();
            }
            
            // In this point, the user has decided not to "continue" omitting
            // the load of the prn file.
            if (m_oGwManager.GwDevice != null)
            {
                // The table models are assigned before any row is added, so the rows from
                // pCreateTreeGrid get their cells, values and styles from this form's ITableModel
                // members.
                jalberioGridDev.TableModel = this;
                jalberioGridObjPV.TableModel = m_oObjectGrid;

                // configure drop down columns
                jalberioGridDev.InnerGrid.Columns[2].Resizable = DataGridViewTriState.False;
                // Columns 1, 2, 4 and 7 hold the Use, Init, Write and Read check boxes built in
                // GetGridCell; their widths stay fixed at the values from GetColumnWidth.
                jalberioGridDev.InnerGrid.Columns[4].Resizable = DataGridViewTriState.False;
                jalberioGridDev.InnerGrid.Columns[7].Resizable = DataGridViewTriState.False;
                jalberioGridDev.InnerGrid.Columns[1].Resizable = DataGridViewTriState.False;

                // The preview is built after the tree, from the same model state the tree shows.
                pCreateTreeGrid();
                pRefreshGridGatewayObjectsPreview();
            }
        }

        /// <summary>
        /// Handle the Ok button click event
        /// </summary>
        private void btOk_Click(object sender, EventArgs e)
        {
            // Builds the result XML before closing, so the Gateway property is already set when
            // the dialog returns OK.
            pApplyChanges();

            this.DialogResult = DialogResult.OK;
            this.Close();
        }

        /// <summary>
        /// Handle the Apply button click event
        /// </summary>
        private void btApply_Click(object sender, EventArgs e)
        {
            // Stores the XML without closing; a later Cancel then returns OK because
            // m_strXmlRetValue is no longer null.
            pApplyChanges();
        }
        
        /// <summary>
        /// hANDLE THE AUTOMATIC GENERATION OF THE OBJECTS BY USING A PRN FILE.
        /// </summary>
        private void mnuPRN_Click(object sender, EventArgs e)
        {
            // The return value of pLoad_PRN is not used; the device grid is rebuilt whenever the
            // manager holds a device afterwards.
            pLoad_PRN();
            if (m_oGwManager.GwDevice != null)
            {
                jalberioGridDev.TableModel = this;
                jalberioGridObjPV.TableModel = m_oObjectGrid;
                pCreateTreeGrid();
            }
        }
        
        /// <summary>
        /// (Cell)prevalidation process
        /// Allow us to update model information before the editor dissapears
        /// 
        /// Get the data from the combo boxes
        /// </summary>
        private void jalberioGridDev_OnCellPreValidating(object sender, JALBERIOGridCellEventArgs e)
        {
            // The combo's value is looked up by its string form in the matching singleton list,
            // and the resulting item is stored on the binding. The column picks the binding: 8
            // sets the Output binding's read mode, 6 the Input binding's write mode and 5 the
            // Input binding's N2 command. Other columns are ignored here.
            GatewayDeviceAttribute oGwAttribute = e.BoundRow.BoundItem as GatewayDeviceAttribute;
            GwAttributeBinding oRowOutputBinding = null;

            switch (e.ColumnIndex)
            {
                case 8:     // out cov actions
                    oRowOutputBinding = oGwAttribute.Bindings.GetItem(BindingTypes.Output);

                    if (oRowOutputBinding != null)
                    { 
                        oRowOutputBinding.IOMode = ReadModes.GetInstance().GetItemFromDex(e.Value.ToString());
                    }
                    break;
                case 6:     // in cov actions
                    oRowOutputBinding = oGwAttribute.Bindings.GetItem(BindingTypes.Input);

                    if (oRowOutputBinding != null)
                    {
                        oRowOutputBinding.IOMode = WriteModes.GetInstance().GetItemFromDex(e.Value.ToString());
                    }
                    break;
                case 5:     // command actions
                    oRowOutputBinding = oGwAttribute.Bindings.GetItem(BindingTypes.Input);

                    if (oRowOutputBinding != null)
                    {
                        oRowOutputBinding.N2Cmd = N2Commands.GetInstance().GetItemFromDex(e.Value.ToString());
                    }
                    break;
            }
        }

        /// <summary>
        /// Handle the grid cell value change event
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void jalberioGrid_OnCellValueChanged(object sender, JALBERIOGridCellEventArgs e)
        {
            // extract information
            GatewayDeviceAttribute oGwAttribute = e.BoundRow.BoundItem as GatewayDeviceAttribute;
            // Rows bound to points or to the device are ignored, so only attribute check boxes
            // reach the switch.
            if (oGwAttribute == null) return;

            GwAttributeBinding oRowOutputBinding = null;

            // Keep in sync the selected value with the one appearing in the preview
            switch (e.ColumnIndex)
            {
                // use global (select/unselect)
                case 1:        
                    // Column 1 also requires the selected row to be an attribute. The attribute's
                    // Selected flag is updated and the preview rebuilt, because deselecting
                    // removes all of its bindings from the objects.
                    if (this.jalberioGridDev.SelectedRow.BoundItem is GatewayDeviceAttribute)
                    {
                        oGwAttribute.Selected = pConvertStringToBool(e.Value.ToString());
                        pRefreshGridGatewayObjectsPreview();
                    }
                    break;

                // Write
                case 4:
                    // The Write, Read and Init check boxes each toggle the Selected flag of their
                    // own binding (Input, Output, Attribute). A missing binding leaves nothing to
                    // toggle; otherwise the preview is rebuilt so the objects are repacked.
                    oRowOutputBinding = oGwAttribute.Bindings.GetItem(BindingTypes.Input);
                    if (oRowOutputBinding != null)
                    {
                       
                        oRowOutputBinding.Selected = pConvertStringToBool(e.Value.ToString());
                        pRefreshGridGatewayObjectsPreview();
                    }
                    break;
                
                // Read
                case 7:
                    oRowOutputBinding = oGwAttribute.Bindings.GetItem(BindingTypes.Output);
                    if (oRowOutputBinding != null)
                    {
                        oRowOutputBinding.Selected = pConvertStringToBool(e.Value.ToString());
                        pRefreshGridGatewayObjectsPreview();
                    }
                    break;

                // Init
                case 2:
                    oRowOutputBinding = oGwAttribute.Bindings.GetItem(BindingTypes.Attribute);
                    if (oRowOutputBinding != null)
                    { 
                        oRowOutputBinding.Selected = pConvertStringToBool(e.Value.ToString());
                        pRefreshGridGatewayObjectsPreview();
                    }
                    break;
            }
        }        
        
        /// <summary>
        /// Handle the grid cell double click
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void jalberioGridDev_OnCellDblClick(object sender, JALBERIOGridCellEventArgs e)
        {
            GatewayDeviceAttribute oGwAttribute = null;

            // extract information
            oGwAttribute = this.jalberioGridDev.SelectedRow.BoundItem as GatewayDeviceAttribute;
            // Double-clicks on point or device rows are ignored.
            if (oGwAttribute == null) return;

            // active in init value
            if (jalberioGridDev.SelectedCell.ColumnIndex == 3)
            {
                // Only the Init Value column (3) opens the value editor, and pEditAttributeValue
                // further requires a selected Init binding.
                pEditAttributeValue(oGwAttribute);
            }
        }

        /// <summary>
        /// Here we handle the cell clicked event
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void jalberioGridDev_OnCellClick(object sender, DataGridViewCellEventArgs e)
        {
            // Write Cmd, Write Mode and Read Mode are the columns that can hold combo boxes.
            // Because the grid edits on keystroke or F2, sending F2 puts the clicked cell straight
            // into edit mode, so a single click opens it. SendWait blocks until the key has been
            // processed.
            switch (e.ColumnIndex)
            {
                case 5:     // write cmd
                case 6:     // write mode
                case 8:     // read mode
                    // automatically request F2 to user
                    SendKeys.SendWait("{F2}");
                    break;
            }
        }

        #endregion
   
        private void frmGatewayPlugin_Resize(object sender, EventArgs e)
        {
            // Keeps the footer constant: with the 152-pixel footer measured in Load, a client
            // height of 700 gives the split container 548 pixels, and its width follows the client
            // width.
            this.splitContainer1.Size = new System.Drawing.Size(this.ClientSize.Width, this.ClientSize.Height - m_nFooterHeight);
        }

        private void pgProperty_PropertyValueChanged(object s, System.Windows.Forms.PropertyValueChangedEventArgs e)
        {
            pRefreshGridGatewayObjectsPreview();
        }
        
        private void mnuItemEdit_Click(object sender, EventArgs e)
        {
            // ContextMenu1 is shared by the device name cell and the Init Value cell, so the item
            // bound to the selected row decides whether a rename or a value edit follows.
            GatewayDeviceAttribute oAttribute = this.jalberioGridDev.SelectedRow.BoundItem as GatewayDeviceAttribute;
            GatewayDevice oDevice = this.jalberioGridDev.SelectedRow.BoundItem as GatewayDevice;

            if (oDevice != null)
            {
                // The dialog starts with the current name. On OK the model is renamed and grid row
                // 0 is updated to match; that row holds the device, since pCreateTreeGrid adds the
                // device row first.
                EditNameFrm oFrm = new EditNameFrm(oDevice.DeviceName);
                if (oFrm.ShowDialog() == DialogResult.OK)
                {
                    ((GatewayDevice)this.jalberioGridDev.SelectedRow.BoundItem).DeviceName = oFrm.NewValue;
                    
                    // Sync changes on the grid
                    this.jalberioGridDev.InnerGrid.Rows[0].Cells[0].Value = oFrm.NewValue;
                }
                // Disposed explicitly because a form shown with ShowDialog is not disposed when it
                // closes.
                oFrm.Dispose();
            }

            // now prompt for an attribute edit
            if (oAttribute != null)
            {
                // Attribute rows reach this menu only from the Init Value column, where
                // GetContextMenu offers it only while the Init binding is selected.
                pEditAttributeValue(oAttribute);
            }
        }

        private void mnuSelectAll_Click(object sender, EventArgs e)
        {
            // Select All and Unselect All share this handler. A menu item's ToString returns its
            // Text, so the choice rests on the exact text "Select All", and renaming that item
            // would turn it into an unselect.
            bool bCheckAll = sender.ToString() == "Select All";

            GatewayPoint oDevice = this.jalberioGridDev.SelectedRow.BoundItem as GatewayPoint;
            // Acts only when a point row is selected; device and attribute rows are ignored.
            if (oDevice == null) return;

            // Change all sim values to true/false
            foreach (GatewayDeviceAttribute oAttribute in oDevice.Attributes)
            {
                oAttribute.Selected = bCheckAll;
            }

            // update the children select values
            foreach (JALBERIOGridRow oRow in jalberioGridDev.SelectedRow.ChildrenNodes)
            {
                // Each child's Use cell gets an int 1 or 0 before RefreshRow runs, because
                // RefreshRow reads the selection from that cell, not from the model, and casts it
                // to int.
                oRow.Cells[1].Value = (bCheckAll ? 1 : 0);
                RefreshRow(oRow);
            }

            RefreshRow(this.jalberioGridDev.SelectedRow);            
            // The preview is rebuilt once, after every attribute of the point has changed.
            pRefreshGridGatewayObjectsPreview();
        }

        public ContextMenuStrip GetContextMenu(JALBERIOGridRow oJALBERIOGridRow, int nColumn)
        {
            ContextMenuStrip oMnu = null;
            
            // A null return means no menu; rows and columns not handled below get none.
            if (oJALBERIOGridRow == null) return null;

            switch (nColumn)
            {
                // Column 0 gives the device row the Edit menu for renaming and point rows the
                // Select All / Unselect All menu; attribute names get no menu.
                case 0:
                    if (oJALBERIOGridRow.BoundItem is GatewayDevice)
                    {
                        oMnu = this.ContextMenu1;
                    }
                    else if (oJALBERIOGridRow.BoundItem is GatewayPoint)
                    {
                        oMnu = this.ContextMenu2;
                    }
                    break;                
                // init value
                case 3:
                    // Column 3 offers Edit only while the attribute has a selected Init binding,
                    // matching the case in which pEditAttributeValue actually edits.
                    GatewayDeviceAttribute oGwAttribute = oJALBERIOGridRow.BoundItem as GatewayDeviceAttribute;
                    if (oGwAttribute != null)
                    {
                        GwAttributeBinding oBind = oGwAttribute.Bindings.GetItem(BindingTypes.Attribute);
                        
                        if( oBind == null )return null;
                        if( oBind.Selected ) oMnu = this.ContextMenu1;
                    }
                    break;
            }
            return oMnu;
        }        

        public JALBERIOGridCellStyle GetCellStyle(JALBERIOGridRow oJALBERIOGridRow, int column)
        {
            GwAttributeBinding oBind = null;

            // Builds a new style and font on every call. For attribute rows, check box columns 2,
            // 4 and 7 are white when the attribute is selected and has the binding. Value columns
            // 3, 5, 6 and 8 are white only when that binding is selected as well; everything else
            // is light gray.
            JALBERIOGridCellStyle oCellStyle = new JALBERIOGridCellStyle();
            Font oFont = new Font(K_FONT_NAME, 8, FontStyle.Regular);

            if (oJALBERIOGridRow.BoundItem is GatewayDeviceAttribute)
            {
                GatewayDeviceAttribute oGwAttribute = (GatewayDeviceAttribute)oJALBERIOGridRow.BoundItem;

                oCellStyle.ForeColor = System.Drawing.Color.Black;

                switch (column)
                {
                    case 0:         // objects don't use the "complete" color scheme that way
                        oCellStyle.BackColor = System.Drawing.Color.LightGray;
                        oFont = new Font(K_FONT_NAME, 8, FontStyle.Regular);
                        break;

                    case 1:                                                           // SELECT                        
                        oCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter;
                        oCellStyle.BackColor = System.Drawing.Color.White;
                        break;

                    case 4:                                                                                     // USE WRITE                        
                        if ( !oGwAttribute.Selected || oGwAttribute.Bindings.GetItem(BindingTypes.Input) == null)
                            oCellStyle.BackColor = System.Drawing.Color.LightGray;
                        else
                            oCellStyle.BackColor = System.Drawing.Color.White;

                        oCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter;
                           
                        break;
                    
                    case 6:                                                                                     // WRITE MIDE
                        oBind = oGwAttribute.Bindings.GetItem(BindingTypes.Input);
                        if (oGwAttribute.Selected && ( oBind != null ) && ( oBind.Selected ))
                            oCellStyle.BackColor = System.Drawing.Color.White;
                        else
                            oCellStyle.BackColor = System.Drawing.Color.LightGray;

                        oCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter;

                        break;
                    
                    case 5:                                                                                     // WRITE CMD                            
                        oBind = oGwAttribute.Bindings.GetItem(BindingTypes.Input);
                        if (oGwAttribute.Selected && (oBind != null) && (oBind.Selected))
                            oCellStyle.BackColor = System.Drawing.Color.White;
                        else
                            oCellStyle.BackColor = System.Drawing.Color.LightGray;

                        oCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter;

                        break;

                    case 7:     // READ
                        if ( !oGwAttribute.Selected ||  ( oGwAttribute.Bindings.GetItem(BindingTypes.Output) == null ) )
                            oCellStyle.BackColor = System.Drawing.Color.LightGray;
                        else
                            oCellStyle.BackColor = System.Drawing.Color.White;

                        oCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter;

                        break;
               
                    case 8:     // READ MODE   
                        oBind = oGwAttribute.Bindings.GetItem(BindingTypes.Output);
                        if (oGwAttribute.Selected && (oBind != null) && (oBind.Selected))
                            oCellStyle.BackColor = System.Drawing.Color.White;
                        else
                            oCellStyle.BackColor = System.Drawing.Color.LightGray; 

                        oCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter;

                        break;
                    
                    case 2:     // INIT
                        if ( !oGwAttribute.Selected || ( oGwAttribute.Bindings.GetItem(BindingTypes.Attribute) == null ) )
                            oCellStyle.BackColor = System.Drawing.Color.LightGray;
                        else
                            oCellStyle.BackColor = System.Drawing.Color.White;

                        oCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter;

                        break;
                    
                    case 3:      // INIT VALUE
                        oBind = oGwAttribute.Bindings.GetItem(BindingTypes.Attribute);
                        if ((oGwAttribute.Selected) && (oBind != null) && 
                            (oBind.Selected))
                            oCellStyle.BackColor = System.Drawing.Color.White;
                        else
                            oCellStyle.BackColor = System.Drawing.Color.LightGray;

                        oCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter;

                        break;
                }

                // Every attribute cell is styled read-only; RefreshRow separately sets ReadOnly on
                // the combo cells according to the binding state.
                oCellStyle.ReadOnly = true;
            }
            else
            {
                oCellStyle.SelectionBackColor = System.Drawing.Color.CornflowerBlue;

                switch (column)
                {
                    // On device and point rows, the name cell is white for the device and gray for
                    // points. Every other column paints gray text on gray, so those cells show
                    // nothing readable.
                    case 0:
                        oCellStyle.ForeColor = System.Drawing.Color.Black;

                        if (oJALBERIOGridRow.BoundItem is GatewayDevice)
                        {
                            oCellStyle.BackColor = System.Drawing.Color.White;
                            oFont = new Font(K_FONT_NAME, 8, FontStyle.Regular);
                        }
                        else
                        {
                            oCellStyle.BackColor = System.Drawing.Color.LightGray;
                        }
                        oCellStyle.ReadOnly = true;
                        break;

                    default:
                        oCellStyle.ForeColor = System.Drawing.Color.LightGray;
                        oCellStyle.BackColor = System.Drawing.Color.LightGray;
                        oCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter;
                        oFont = new Font(K_FONT_NAME, 8, FontStyle.Regular);
                        oCellStyle.ReadOnly = true; 
                        break;
                }
            }

            // The selection colors copy the normal ones, so selecting a row does not change how
            // its cells look.
            oCellStyle.Font = oFont;
            oCellStyle.SelectionForeColor = oCellStyle.ForeColor;
            oCellStyle.SelectionBackColor = oCellStyle.BackColor;

            return oCellStyle;
        }

        public object GetColumnHeader(int column)
        {
            // Column 0, the tree column, has an empty header; any index outside 0–8 returns null.
            string oReturn = null;

            switch (column)
            {
                case 0:
                    oReturn = "";
                    break;

                case 1:
                    oReturn = "Use";
                    break;

                case 4:
                    oReturn = "Write";
                    break;

                case 6:
                    oReturn = "Write Mode";
                    break;

                case 5:
                    oReturn = "Write Cmd";
                    break;

                case 7:
                    oReturn = "Read";
                    break;

                case 8:
                    oReturn = "Read Mode";
                    break;

                case 2:
                    oReturn = "Init";
                    break;

                case 3:
                    oReturn = "Init Value";
                    break;
            }

            return oReturn;
        }
        
        public int GetColumnWidth(int column)
        {
            // Fixed pixel widths adding up to 738 for the nine columns; an unknown column gets 0.
            int nWidth = 0;
            switch (column)
            {
                case 0:
                    nWidth = 280;
                    break;

                case 1:
                    nWidth = 37;
                    break;

                case 4:
                    nWidth = 37;
                    break;

                case 6:
                    nWidth = 90;
                    break;

                case 5:
                    nWidth = 70;
                    break;

                case 7:
                    nWidth = 37;
                    break;

                case 8:
                    nWidth = 80;
                    break;

                case 2:
                    nWidth = 37;
                    break;

                case 3:
                    nWidth = 70;
                    break;
            }

            return nWidth;
        }
        
        public DataGridViewCell GetGridCell(JALBERIOGridRow oJALBERIOGridRow, int column)
        {
            // For attribute rows, picks the cell type per column: a check box where the binding
            // exists (enabled only while the attribute is selected), a combo box for the mode and
            // command columns, and a plain text cell where the binding is missing. RefreshRow
            // casts cells to these types, and the casts hold because it only visits bindings that
            // exist.
            DataGridViewCell oReturn = null;
            GwAttributeBinding oRowBinding = null;

            if (oJALBERIOGridRow.BoundItem is GatewayDeviceAttribute)
            {
                GatewayDeviceAttribute oGwAttribute = (GatewayDeviceAttribute)oJALBERIOGridRow.BoundItem;

                switch (column)
                {
                    case 0:     // objects
                        // Attribute rows use image 2 of imgTree; device and point rows use images
                        // 0 and 1 further down.
                        oReturn = new JALBERIOTreeGridCell(imgTree.Images[2], 3);
                        break;
                    
                    case 1:     // select                       
                        oReturn = new JALBERIOCheckBoxCell();
                        ((JALBERIOCheckBoxCell)oReturn).CheckBoxVisible = true;
                        ((JALBERIOCheckBoxCell)oReturn).Enabled = true;
                        break;
          
                    case 4:     // write
                        if (oGwAttribute.Bindings.GetItem(BindingTypes.Input) != null)
                        {
                            oReturn = new JALBERIOCheckBoxCell();
                            ((JALBERIOCheckBoxCell)oReturn).CheckBoxVisible = true;
                            ((JALBERIOCheckBoxCell)oReturn).Enabled = oGwAttribute.Selected;
                        }
                        else
                        {
                            oReturn = new DataGridViewTextBoxCell();
                        }
                        break;
                    
                    case 5:     // write cmd
                        oRowBinding = oGwAttribute.Bindings.GetItem(BindingTypes.Input);
                        if (oRowBinding != null)
                        {
                            // A combo is offered only when the Input binding supports more than
                            // one N2 command. With one or none, the cell is plain text, which
                            // RefreshRow handles through its as-cast.
                            if (oRowBinding.NumberOfSupportedN2Commands > 1)
                            {                                
                                oReturn = new DataGridViewComboBoxCell();
                                DataGridViewComboBoxCell oCell = (DataGridViewComboBoxCell)oReturn;

                                foreach (N2Command oCmd in oRowBinding.SupportedN2Commands)
                                    oCell.Items.Add(oCmd);

                                // An unselected binding gets a combo with no drop-down button and
                                // no value, so it looks empty.
                                if (!oRowBinding.Selected)
                                {
                                    oCell.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing;
                                }
                                else
                                {
                                    oCell.Value = oRowBinding.N2Cmd;
                                    oCell.DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton;
                                }
                            }
                            else
                            {
                                oReturn = new DataGridViewTextBoxCell();
                            }
                        }
                        else
                        {
                            oReturn = new DataGridViewTextBoxCell();
                        }
                        break;
                    
                    case 6:     // write mode
                        oRowBinding = oGwAttribute.Bindings.GetItem(BindingTypes.Input);
                        if (oRowBinding != null)
                        {
                            oReturn = new DataGridViewComboBoxCell();
                            DataGridViewComboBoxCell oCell = (DataGridViewComboBoxCell)oReturn;

                            // Lists every write mode; while the binding is selected, the shown
                            // value is its current IOMode.
                            foreach (IOMode oIOMode in WriteModes.GetInstance())
                                oCell.Items.Add(oIOMode);

                            if (!oRowBinding.Selected)
                            {
                                oCell.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing;
                            }
                            else
                            {
                                oCell.Value = oRowBinding.IOMode;
                                oCell.DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton;
                            }
                        }
                        else
                        {
                            oReturn = new DataGridViewTextBoxCell();
                        }
                        break;

                    case 7:     // read
                        if (oGwAttribute.Bindings.GetItem(BindingTypes.Output) != null)
                        {
                            oReturn = new JALBERIOCheckBoxCell();
                            ((JALBERIOCheckBoxCell)oReturn).CheckBoxVisible = true;
                            ((JALBERIOCheckBoxCell)oReturn).Enabled = oGwAttribute.Selected;
                        }
                        else
                        {
                            oReturn = new DataGridViewTextBoxCell();
                        }
                        break;

                    case 8:     // read mode
                        oRowBinding = oGwAttribute.Bindings.GetItem(BindingTypes.Output);
                        if (oRowBinding != null)
                        {
                            oReturn = new DataGridViewComboBoxCell();
                            DataGridViewComboBoxCell oCell = (DataGridViewComboBoxCell)oReturn;

                            foreach (IOMode oIOMode in ReadModes.GetInstance())
                            {
                                // Don't allow COV if the device doesn't support that behavior.
                                if (oIOMode.ID == 1)
                                {
                                    if (oGwAttribute.IsCosReadingSupported)  oCell.Items.Add(oIOMode);
                                }
                                else 
                                    oCell.Items.Add(oIOMode);
                            }
                                

                            if (!oRowBinding.Selected)
                            {
                                oCell.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing;
                            }
                            else
                            {
                                oCell.Value = oRowBinding.IOMode;
                                oCell.DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton;
                            }
                        }
                        else
                        {
                            oReturn = new DataGridViewTextBoxCell();
                        }
                        break;

                    case 2:     // init
                        // Starts as a text cell and is replaced by a check box only when an Init
                        // binding exists.
                        oReturn = new DataGridViewTextBoxCell();

                        if (oGwAttribute.Bindings.GetItem(BindingTypes.Attribute) != null)
                        {
                            oReturn = new JALBERIOCheckBoxCell();
                            ((JALBERIOCheckBoxCell)oReturn).CheckBoxVisible = true;
                            ((JALBERIOCheckBoxCell)oReturn).Enabled = oGwAttribute.Selected;
                        }

                        break;

                    case 3:     // init value
                        // Init Value is always a text cell; its value changes through the editor
                        // opened by double-click or the Edit menu.
                        oReturn = new DataGridViewTextBoxCell();
                        break;
                }                                
            }
            else
            {
                // Device and point rows get a tree cell only in column 0; all other columns are
                // text.
                switch (column)
                {
                    case 0:
                        if (oJALBERIOGridRow.BoundItem is GatewayDevice)
                        {
                            oReturn = new JALBERIOTreeGridCell(imgTree.Images[0], 3);
                        }
                        else 
                        {
                            oReturn = new JALBERIOTreeGridCell(imgTree.Images[1], 3);
                        }
                        break;

                    default:
                        oReturn = new DataGridViewTextBoxCell();
                        break;
                }
            }
                        
            return oReturn;
        }

        public string GetToolTip(JALBERIOGridRow oJALBERIOGridRow, int nColumn)
        {
            // No cell has a tooltip.
            return null;
        }

        public object GetValue(JALBERIOGridRow oJALBERIOGridRow, int nColumn)
        {
            // Values are read from the model on every call. Check boxes use int 1 or 0, and a null
            // return for a check box column means the attribute lacks that binding.
            object oReturn = null;

            // Fx Attribute
            GatewayDeviceAttribute oDeviceAttribute = oJALBERIOGridRow.BoundItem as GatewayDeviceAttribute;
            GatewayPoint oDevicePoint = oJALBERIOGridRow.BoundItem as GatewayPoint;
            GatewayDevice oDevice = oJALBERIOGridRow.BoundItem as GatewayDevice;
            
            GwAttributeBinding oBinding = null;

            if (oDeviceAttribute != null)
            {
                switch (nColumn)
                {
                    // objects
                    case 0:
                        // The name column shows the short name and description joined by " - ".
                        oReturn = oDeviceAttribute.ShortName + " - " + oDeviceAttribute.Description;
                        break;

                    // select
                    case 1:
                        oReturn = (oDeviceAttribute.Selected ? 1 : 0);
                        break;

                    // write
                    case 4:
                        oBinding = oDeviceAttribute.Bindings.GetItem(BindingTypes.Input);
                        if ( oBinding != null )
                        {
                            oReturn = (oBinding.Selected ? 1 : 0);
                        }
                        break;

                    // write mode
                    case 6:
                        oBinding = oDeviceAttribute.Bindings.GetItem(BindingTypes.Input); 
                        if (oBinding != null)
                        {
                            oReturn = oBinding.IOMode;
                        }
                        oReturn = null;
                        break;

                    // write cmd
                    case 5:
                        oBinding = oDeviceAttribute.Bindings.GetItem(BindingTypes.Input);
                        if (oBinding != null)
                        {
                            oReturn = oBinding.N2Cmd;
                        }
                        oReturn = null;
                        break;

                    // read
                    case 7:
                        oBinding = oDeviceAttribute.Bindings.GetItem(BindingTypes.Output);
                        if (oBinding != null)
                        {
                            oReturn = (oBinding.Selected ? 1 : 0);
                        }
                        break;

                    // init
                    case 2:
                        oBinding = oDeviceAttribute.Bindings.GetItem(BindingTypes.Attribute);
                        if (oBinding != null)
                        {
                            oReturn = (oBinding.Selected ? 1 : 0);
                        }
                        break;

                    // init value
                    case 3:
                        oBinding = oDeviceAttribute.Bindings.GetItem(BindingTypes.Attribute); 
                        if (oBinding != null)
                        {
                            // Init Value shows the value's text only while the binding is
                            // selected, and an empty string otherwise.
                            if (oBinding.Selected) oReturn = oBinding.Value.ToString();
                            else oReturn = "";
                        }
                        break;

                    // read mode
                    case 8:
                        oBinding = oDeviceAttribute.Bindings.GetItem(BindingTypes.Output);
                        if (oBinding != null)
                        {
                            oReturn = oBinding.IOMode;
                        }
                        oReturn = null;
                        break;
                }
            }
            
            // Point rows supply only their name and their own Selected flag as 1 or 0.
            if (oDevicePoint != null)
            {
                switch (nColumn)
                {
                    case 0:
                        if(oDevicePoint != null)
                        {
                            oReturn = oDevicePoint.Name;
                        }
                        break;

                    case 1:
                        oReturn = 0;
                        oReturn = (oDevicePoint.Selected ? 1 : 0);
                        break;
                }
            }

            // Fx Device
            if (oDevice != null)
            {
                // The device row shows only its name.
                switch (nColumn)
                {
                    // devices
                    case 0:
                        oReturn = oDevice.DeviceName;
                        break;
                }
            }

            return oReturn;
        }

        public void RefreshRow(JALBERIOGridRow oJALBERIOGridRow)
        {
            // Brings the dependent cells of one attribute row back in line with its bindings after
            // a selection change; rows bound to anything else are left as they are.
            GatewayDeviceAttribute oDevAttrib = null;         

            JALBERIOCheckBoxCell oCB1Cell = null;
            DataGridViewComboBoxCell oCBCell = null;

            if (oJALBERIOGridRow.BoundItem is GatewayDeviceAttribute)
            {
                JALBERIOGridRow oRowPointDev     = oJALBERIOGridRow.ParentNode;
                GatewayPoint oDevPoint      = (GatewayPoint)oRowPointDev.BoundItem;
                DataGridViewCell oObjCell   = oRowPointDev.Cells[0];

                // The parent point's name turns blue when any of its attributes is selected and
                // black otherwise, which marks points with selections even when collapsed.
                if (oDevPoint.IsSomeAttributeSelected())
                {
                    oObjCell.Style.ForeColor = Color.Blue;
                }
                else
                {
                    oObjCell.Style.ForeColor = Color.Black;
                }

                oDevAttrib = oJALBERIOGridRow.BoundItem as GatewayDeviceAttribute;

                // Selection is read from the Use cell, not from oDevAttrib.Selected, so callers
                // must write the cell first. The unboxing cast expects an int, which GetValue and
                // mnuSelectAll_Click supply.
                int nSelected = (int)oJALBERIOGridRow.Cells[1].Value;
                bool bSelected = (nSelected == 1);

                // Only existing bindings are visited, which keeps each cast below valid, since
                // GetGridCell created the check boxes and combos exactly for those bindings.
                foreach (GwAttributeBinding oAttBind in oDevAttrib.Bindings)
                {
                    switch (oAttBind.BindTypeEnum)
                    {
                        case BindingTypes.Input:
                            // The Write check box follows the attribute's selection; the mode and
                            // command cells below need both the attribute and the Input binding
                            // selected.
                            oCB1Cell = (JALBERIOCheckBoxCell)oJALBERIOGridRow.Cells[4];
                            oCB1Cell.Enabled = bSelected;
                            oCB1Cell.Style.BackColor = bSelected ? Color.White : Color.LightGray;
                            oCB1Cell.Style.SelectionBackColor = oCB1Cell.Style.BackColor;

                            oCBCell = (DataGridViewComboBoxCell)oJALBERIOGridRow.Cells[6];
                            if (bSelected && oAttBind.Selected)
                            {
                                oCBCell.Value = oAttBind.IOMode;
                                oCBCell.Style.BackColor = Color.White;
                                oCBCell.DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton;
                                oCBCell.ReadOnly = false;
                            }
                            else
                            {
                                // Clearing the value and the drop-down button makes an inactive
                                // combo look empty, while the binding keeps its stored IOMode.
                                oCBCell.Value = null;
                                oCBCell.Style.BackColor = Color.LightGray;
                                oCBCell.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing;
                                oCBCell.ReadOnly = true;
                            }
                            oCBCell.Style.SelectionBackColor = oCBCell.Style.BackColor;
           
                            // Write Cmd may be a text cell (one or no supported commands) or a
                            // combo, so both forms are handled. The text cell stays read-only and
                            // just shows the command.
                            DataGridViewCell oCell = oJALBERIOGridRow.Cells[5];
                            oCBCell = oCell as DataGridViewComboBoxCell;
                            if (oCBCell == null)
                            {
                                oCell.ReadOnly = true;
                                if (bSelected && oAttBind.Selected)
                                {
                                    oCell.Value = oAttBind.N2Cmd;
                                    oCell.Style.BackColor = Color.White;
                                }
                                else
                                {
                                    oCell.Value = null;
                                    oCell.Style.BackColor = Color.LightGray;
                                }
                            }
                            else
                            {
                                if (bSelected && oAttBind.Selected)
                                {
                                    oCBCell.Value = oAttBind.N2Cmd;
                                    oCBCell.Style.BackColor = Color.White;
                                    oCBCell.DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton;
                                    oCBCell.ReadOnly = false;
                                }
                                else
                                {
                                    oCBCell.Value = null;
                                    oCBCell.Style.BackColor = Color.LightGray;
                                    oCBCell.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing;
                                    oCBCell.ReadOnly = true;
                                }
                            }
                            oCell.Style.SelectionBackColor = oCell.Style.BackColor;
     
                            break;

                        case BindingTypes.Output:

                            // The Output binding drives the Read check box (column 7) and the Read
                            // Mode combo (column 8) in the same way.
                            oCB1Cell = (JALBERIOCheckBoxCell)oJALBERIOGridRow.Cells[7];
                            oCB1Cell.Enabled = bSelected;
                            oCB1Cell.Style.BackColor = bSelected ? Color.White : Color.LightGray;  
                            oCB1Cell.Style.SelectionBackColor = oCB1Cell.Style.BackColor;

                            oCBCell = (DataGridViewComboBoxCell)oJALBERIOGridRow.Cells[8];
                            if (bSelected && oAttBind.Selected)
                            {
                                oCBCell.Value = oAttBind.IOMode;
                                oCBCell.Style.BackColor = Color.White;
                                oCBCell.DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton;
                                oCBCell.ReadOnly = false;
                            }
                            else
                            {
                                oCBCell.Value = null;
                                oCBCell.Style.BackColor = Color.LightGray;
                                oCBCell.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing;
                                oCBCell.ReadOnly = true;
                            }
                            oCBCell.Style.SelectionBackColor = oCBCell.Style.BackColor;

                            break;

                        case BindingTypes.Attribute:
                            // The Init binding drives check box 2 and the Init Value text cell 3.
                            // That cell's text and Edit menu appear only while both the attribute
                            // and the binding are selected.
                            oCB1Cell = (JALBERIOCheckBoxCell)oJALBERIOGridRow.Cells[2];
                            oCB1Cell.Enabled = bSelected;
                            oCB1Cell.Style.BackColor = bSelected ? Color.White : Color.LightGray;
                            oCB1Cell.Style.SelectionBackColor = oCB1Cell.Style.BackColor;
                            
                            DataGridViewTextBoxCell oTBCell = (DataGridViewTextBoxCell)oJALBERIOGridRow.Cells[3];                            
                            oTBCell.Style.BackColor = (bSelected && oAttBind.Selected) ? Color.White : Color.LightGray;
                            oTBCell.Style.SelectionBackColor = oTBCell.Style.BackColor;

                            if (bSelected && oAttBind.Selected)
                            {
                                oTBCell.Value = oAttBind.Value.ToString();
                                oTBCell.ContextMenuStrip = this.ContextMenu1;
                            }
                            else
                            {
                                oTBCell.Value = "";
                                oTBCell.ContextMenuStrip = null;     
                            }
                            break;
                    }
                }
            }
        }

        // ITableModel Members

        int ITableModel.GetColumnCount()
        {
            // Must match the nine indexes 0–8 handled by the header, width, cell and value
            // methods.
            return 9;           
        }

        #region "Win Form Generated Code"

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // Releases the components registered in the designer container, such as the image
            // lists and context menus.
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        // Required by the Windows Form Designer
        // NOTE: The following procedure is required by the Windows Form Designer
        // It can be modified using the Windows Form Designer.  
        // Do not modify it using the code editor.
        private System.ComponentModel.IContainer components;
        
        /// <summary>
        /// Creates and lays out the controls and wires their events: the device grid's prevalidate,
        /// value-change and double-click handlers, the OK, Cancel and Apply buttons, both context
        /// menus (with Select All and Unselect All sharing one handler), and the form's Load, Shown
        /// and Resize handlers. The grid's EditOnKeystrokeOrF2 mode set here is what the CellClick
        /// handler's F2 relies on.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmGatewayPlugin));
            this.imageList1 = new System.Windows.Forms.ImageList(this.components);
            this.jalberioGridDev = new JALBERIOGrid();
            this.btOk = new System.Windows.Forms.Button();
            this.btCancel = new System.Windows.Forms.Button();
            this.jalberioGridObjPV = new JALBERIOGrid();
            this.btApply = new System.Windows.Forms.Button();
            this.panelEx1 = new DevComponents.DotNetBar.PanelEx();
            this.splitContainer1 = new System.Windows.Forms.SplitContainer();
            this.Menubar = new DevComponents.DotNetBar.Bar();
            this.pictureBox2 = new System.Windows.Forms.PictureBox();
            this.pictureBox3 = new System.Windows.Forms.PictureBox();
            this.pictureBox1 = new System.Windows.Forms.PictureBox();
            this.tabItem1 = new DevComponents.DotNetBar.TabItem(this.components);
            this.ContextMenu1 = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.mnuItemEdit = new System.Windows.Forms.ToolStripMenuItem();
            this.imgTree = new System.Windows.Forms.ImageList(this.components);
            this.ContextMenu2 = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.mnuSelectAll = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuUnselectAll = new System.Windows.Forms.ToolStripMenuItem();
            this.panelEx1.SuspendLayout();
            this.splitContainer1.Panel1.SuspendLayout();
            this.splitContainer1.Panel2.SuspendLayout();
            this.splitContainer1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.Menubar)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox2)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox3)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).BeginInit();
            this.ContextMenu1.SuspendLayout();
            this.ContextMenu2.SuspendLayout();
            this.SuspendLayout();
            // 
            // imageList1
            // 
            this.imageList1.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageList1.ImageStream")));
            this.imageList1.TransparentColor = System.Drawing.Color.Transparent;
            this.imageList1.Images.SetKeyName(0, "");
            this.imageList1.Images.SetKeyName(1, "");
            this.imageList1.Images.SetKeyName(2, "");
            this.imageList1.Images.SetKeyName(3, "gwObj.ico");
            this.imageList1.Images.SetKeyName(4, "img_in.gif");
            this.imageList1.Images.SetKeyName(5, "img_out.gif");
            this.imageList1.Images.SetKeyName(6, "img_Att.gif");
            this.imageList1.Images.SetKeyName(7, "Ins.ico");
            this.imageList1.Images.SetKeyName(8, "outs.ico");
            this.imageList1.Images.SetKeyName(9, "atts.ico");
            // 
            // jalberioGridDev
            // 
            this.jalberioGridDev.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.jalberioGridDev.CurrentCell = null;
            this.jalberioGridDev.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnKeystrokeOrF2;
            this.jalberioGridDev.Location = new System.Drawing.Point(0, 0);
            this.jalberioGridDev.MultiSelect = true;
            this.jalberioGridDev.Name = "jalberioGridDev";
            this.jalberioGridDev.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.jalberioGridDev.Size = new System.Drawing.Size(666, 437);
            this.jalberioGridDev.TabIndex = 7;
            this.jalberioGridDev.ValidateOnLostFocus = false;
            this.jalberioGridDev.OnCellPreValidating += new JALBERIOGridCellEventHandler(this.jalberioGridDev_OnCellPreValidating);
            this.jalberioGridDev.OnCellValueChanged += new JALBERIOGridCellEventHandler(this.jalberioGrid_OnCellValueChanged);
            this.jalberioGridDev.OnCellDblClick += new JALBERIOGridCellEventHandler(this.jalberioGridDev_OnCellDblClick);
            // 
            // btOk
            // 
            this.btOk.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btOk.Location = new System.Drawing.Point(597, 554);
            this.btOk.Name = "btOk";
            this.btOk.Size = new System.Drawing.Size(75, 23);
            this.btOk.TabIndex = 8;
            this.btOk.Text = "OK";
            this.btOk.UseVisualStyleBackColor = true;
            this.btOk.Click += new EventHandler(btOk_Click);
            // 
            // btCancel
            // 
            this.btCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btCancel.Location = new System.Drawing.Point(675, 554);
            this.btCancel.Name = "btCancel";
            this.btCancel.Size = new System.Drawing.Size(75, 23);
            this.btCancel.TabIndex = 9;
            this.btCancel.Text = "Cancel";
            this.btCancel.UseVisualStyleBackColor = true;
            this.btCancel.Click += new EventHandler(btCancel_Click);
            // 
            // jalberioGridObjPV
            // 
            this.jalberioGridObjPV.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.jalberioGridObjPV.CurrentCell = null;
            this.jalberioGridObjPV.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnKeystrokeOrF2;
            this.jalberioGridObjPV.Location = new System.Drawing.Point(1, 0);
            this.jalberioGridObjPV.MultiSelect = false;
            this.jalberioGridObjPV.Name = "jalberioGridObjPV";
            this.jalberioGridObjPV.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.jalberioGridObjPV.Size = new System.Drawing.Size(164, 437);
            this.jalberioGridObjPV.TabIndex = 10;
            this.jalberioGridObjPV.ValidateOnLostFocus = false;
            // 
            // btApply
            // 
            this.btApply.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btApply.Location = new System.Drawing.Point(755, 554);
            this.btApply.Name = "btApply";
            this.btApply.Size = new System.Drawing.Size(75, 23);
            this.btApply.TabIndex = 12;
            this.btApply.Text = "Apply";
            this.btApply.UseVisualStyleBackColor = true;
            this.btApply.Click += new System.EventHandler(this.btApply_Click);
            // 
            // panelEx1
            // 
            this.panelEx1.CanvasColor = System.Drawing.SystemColors.Control;
            this.panelEx1.ColorSchemeStyle = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
            this.panelEx1.Controls.Add(this.splitContainer1);
            this.panelEx1.Controls.Add(this.Menubar);
            this.panelEx1.Controls.Add(this.pictureBox2);
            this.panelEx1.Controls.Add(this.pictureBox3);
            this.panelEx1.Controls.Add(this.pictureBox1);
            this.panelEx1.Controls.Add(this.btApply);
            this.panelEx1.Controls.Add(this.btOk);
            this.panelEx1.Controls.Add(this.btCancel);
            this.panelEx1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panelEx1.Location = new System.Drawing.Point(0, 0);
            this.panelEx1.Name = "panelEx1";
            this.panelEx1.Size = new System.Drawing.Size(842, 589);
            this.panelEx1.Style.Alignment = System.Drawing.StringAlignment.Center;
            this.panelEx1.Style.BackColor1.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground;
            this.panelEx1.Style.BackColor2.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBackground2;
            this.panelEx1.Style.Border = DevComponents.DotNetBar.eBorderType.SingleLine;
            this.panelEx1.Style.BorderColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelBorder;
            this.panelEx1.Style.ForeColor.ColorSchemePart = DevComponents.DotNetBar.eColorSchemePart.PanelText;
            this.panelEx1.Style.GradientAngle = 90;
            this.panelEx1.TabIndex = 13;
            // 
            // splitContainer1
            // 
            this.splitContainer1.Location = new System.Drawing.Point(3, 105);
            this.splitContainer1.Name = "splitContainer1";
            // 
            // splitContainer1.Panel1
            // 
            this.splitContainer1.Panel1.Controls.Add(this.jalberioGridDev);
            // 
            // splitContainer1.Panel2
            // 
            this.splitContainer1.Panel2.Controls.Add(this.jalberioGridObjPV);
            this.splitContainer1.Size = new System.Drawing.Size(836, 437);
            this.splitContainer1.SplitterDistance = 667;
            this.splitContainer1.TabIndex = 18;
            // 
            // Menubar
            // 
            this.Menubar.AccessibleDescription = "DotNetBar Bar (Menubar)";
            this.Menubar.AccessibleName = "DotNetBar Bar";
            this.Menubar.AccessibleRole = System.Windows.Forms.AccessibleRole.MenuBar;
            this.Menubar.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.Menubar.BackgroundImageAlpha = ((byte)(255));
            this.Menubar.DockSide = DevComponents.DotNetBar.eDockSide.Document;
            this.Menubar.Location = new System.Drawing.Point(0, 75);
            this.Menubar.MenuBar = true;
            this.Menubar.Name = "Menubar";
            this.Menubar.Size = new System.Drawing.Size(842, 24);
            this.Menubar.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2007;
            this.Menubar.TabIndex = 17;
            this.Menubar.TabStop = false;
            this.Menubar.Text = "bar1";
            // 
            // pictureBox2
            // 
            this.pictureBox2.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.pictureBox2.Image = global::JALBERIO.FX.UI.Gateway.Properties.Resources._03_ToolName;
            this.pictureBox2.Location = new System.Drawing.Point(532, 0);
            this.pictureBox2.Name = "pictureBox2";
            this.pictureBox2.Size = new System.Drawing.Size(310, 75);
            this.pictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pictureBox2.TabIndex = 14;
            this.pictureBox2.TabStop = false;
            // 
            // pictureBox3
            // 
            this.pictureBox3.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.pictureBox3.Image = global::JALBERIO.FX.UI.Gateway.Properties.Resources._02_ResizableArea;
            this.pictureBox3.Location = new System.Drawing.Point(208, 0);
            this.pictureBox3.MinimumSize = new System.Drawing.Size(30, 75);
            this.pictureBox3.Name = "pictureBox3";
            this.pictureBox3.Size = new System.Drawing.Size(326, 75);
            this.pictureBox3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pictureBox3.TabIndex = 15;
            this.pictureBox3.TabStop = false;
            // 
            // pictureBox1
            // 
            this.pictureBox1.Image = global::JALBERIO.FX.UI.Gateway.Properties.Resources._01_Logo;
            this.pictureBox1.Location = new System.Drawing.Point(0, 0);
            this.pictureBox1.Name = "pictureBox1";
            this.pictureBox1.Size = new System.Drawing.Size(210, 75);
            this.pictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pictureBox1.TabIndex = 13;
            this.pictureBox1.TabStop = false;
            // 
            // tabItem1
            // 
            this.tabItem1.CloseButtonBounds = new System.Drawing.Rectangle(0, 0, 0, 0);
            this.tabItem1.Name = "tabItem1";
            this.tabItem1.Text = "tabItem1";
            // 
            // ContextMenu1
            // 
            this.ContextMenu1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mnuItemEdit});
            this.ContextMenu1.Name = "ContextMenu1";
            this.ContextMenu1.Size = new System.Drawing.Size(104, 26);
            // 
            // mnuItemEdit
            // 
            this.mnuItemEdit.Name = "mnuItemEdit";
            this.mnuItemEdit.Size = new System.Drawing.Size(103, 22);
            this.mnuItemEdit.Text = "Edit";
            this.mnuItemEdit.Click += new System.EventHandler(this.mnuItemEdit_Click);
            // 
            // imgTree
            // 
            this.imgTree.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imgTree.ImageStream")));
            this.imgTree.TransparentColor = System.Drawing.Color.Transparent;
            this.imgTree.Images.SetKeyName(0, "img_FxDevice.gif");
            this.imgTree.Images.SetKeyName(1, "Blue_Ball.ico");
            this.imgTree.Images.SetKeyName(2, "Attribute.ico");
            // 
            // ContextMenu2
            // 
            this.ContextMenu2.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mnuSelectAll,
            this.mnuUnselectAll});
            this.ContextMenu2.Name = "ContextMenu2";
            this.ContextMenu2.Size = new System.Drawing.Size(153, 70);
            // 
            // mnuSelectAll
            // 
            this.mnuSelectAll.Name = "mnuSelectAll";
            this.mnuSelectAll.Size = new System.Drawing.Size(152, 22);
            this.mnuSelectAll.Text = "Select All";
            this.mnuSelectAll.Click += new System.EventHandler(this.mnuSelectAll_Click);
            // 
            // mnuUnselectAll
            // 
            this.mnuUnselectAll.Name = "mnuUnselectAll";
            this.mnuUnselectAll.Size = new System.Drawing.Size(152, 22);
            this.mnuUnselectAll.Text = "Unselect All";
            this.mnuUnselectAll.Click += new System.EventHandler(this.mnuSelectAll_Click);
            // 
            // frmGatewayPlugin
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.ClientSize = new System.Drawing.Size(842, 589);
            this.Controls.Add(this.panelEx1);
            this.DoubleBuffered = true;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MinimizeBox = false;
            this.MinimumSize = new System.Drawing.Size(550, 561);
            this.Name = "frmGatewayPlugin";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Gateway";
            this.Resize += new System.EventHandler(this.frmGatewayPlugin_Resize);
            this.Shown += new System.EventHandler(this.frmGatewayPlugin_Shown);
            this.Load += new System.EventHandler(this.frmGatewayPlugin_Load);
            this.panelEx1.ResumeLayout(false);
            this.splitContainer1.Panel1.ResumeLayout(false);
            this.splitContainer1.Panel2.ResumeLayout(false);
            this.splitContainer1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.Menubar)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox2)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox3)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).EndInit();
            this.ContextMenu1.ResumeLayout(false);
            this.ContextMenu2.ResumeLayout(false);
            this.ResumeLayout(false);

        }
        #endregion
    }
}
