/*
 * Builds a tree of one server device: a device root, one category node per object type and one
 * BindableTreeNode per object, sorted and expanded. Without a row the form browses: SetDeviceInfo
 * refills the tree and the OK/Cancel panel stays hidden. With a binding row, the tree keeps only
 * the objects that Validator.IsBindable accepts for the row's client object and direction, and the
 * panel shows when the form is modal. Selecting an object node stores it in ServerObject, enables
 * OK and raises SelectedObject; selecting any other node clears both and raises ClearDetails.
 */
using System;
using System.Windows.Forms;

using JALBERIO.FXCommProBacNet.Engine.P2P;

namespace JALBERIO.FXCommProBACnet.UI.P2PPlugin
{
    /// <summary>
    /// Profile of a server device as a tree of its objects. Shown on its own it browses the
    /// selected server; shown for a binding row it lists only the objects the row's client object
    /// can bind to and returns the chosen one in ServerObject.
    /// </summary>
    internal class FrmSelectServerObject : Form
    {
        private TreeView _tvServerProfile;
        private Button _btnOK;
        private Button _btnCancel;
        private Panel _pnlButtons;

        /// <summary>
        /// Null while browsing; when set, _FillTree filters the server's objects against it.
        /// </summary>
        private ObjectBindingRow _row;
        private IP2PObjectInfo _serverObject;

        public event SelectedObjectHandler SelectedObject;
        public event ClearDetailsHandler ClearDetails;

        public FrmSelectServerObject(ImageList imgList)
        {
            InitializeComponent();
            _tvServerProfile.ImageList = imgList;
            // The panel is hidden by default; only the row constructor can make it visible.
            _pnlButtons.Visible = false;
        }

        public FrmSelectServerObject(ObjectBindingRow row, ImageList imgList, bool modal)
            : this(imgList)
        {
            _row = row;
            _pnlButtons.Visible = modal;
            _btnOK.Enabled = false;
            // Runs after _row is set, because _FillTree reads _row to decide whether to filter.
            _FillTree(row.ServerController);
        }

        public IP2PObjectInfo ServerObject
        {
            get { return _serverObject; }
        }

        public void SetDeviceInfo(IP2PControllerInfo controllerInfo)
        {
            _FillTree(controllerInfo);
        }

        private void _FillTree(IP2PControllerInfo controllerInfo)
        {
            _tvServerProfile.Nodes.Clear();
            // A refill drops any earlier choice, since the node that held it has just been
            // removed.
            _serverObject = null;
            if (controllerInfo == null)
                return;

            TreeNode deviceNode = new TreeNode(controllerInfo.Name);
            deviceNode.ImageKey = deviceNode.SelectedImageKey = JALBERIO.BACnet.Core.eBACnetObjectTypes.Device.ToString();
            _tvServerProfile.Nodes.Add(deviceNode);

            foreach (IP2PObjectInfo objInfo in controllerInfo.Objects)
            {
                if (_row != null && !Validator.IsBindable(_row.ClientObject, objInfo, _row.Direction))
                    continue;

                // This is -1 when there is no image list or no image keyed by the type name.
                int index = (_tvServerProfile.ImageList != null) ? _tvServerProfile.ImageList.Images.IndexOfKey(objInfo.Type.ToString()) : -1;
                string category = objInfo.Type.ToString();
                // The type name is both the key and the label of a category node, so objects of
                // the same type share one node. For example, two objects of one type give a single
                // category node with two children.
                TreeNode categoryNode = deviceNode.Nodes[category];
                if (categoryNode == null)
                {
                    categoryNode = deviceNode.Nodes.Add(category, category, index, index);
                }
                categoryNode.Nodes.Add(new BindableTreeNode(objInfo, index, index));
            }
            // Sort orders the nodes at each level by text, so categories and objects appear
            // alphabetically whatever the order of Objects.
            _tvServerProfile.Sort();
            deviceNode.ExpandAll();
        }

        private void _tvServerProfile_AfterSelect(object sender, TreeViewEventArgs e)
        {
            BindableTreeNode node = e.Node as BindableTreeNode;
            if (node != null)
            {
                _serverObject = node.ObjectInfo;
                _btnOK.Enabled = true;
                if (SelectedObject != null)
                    SelectedObject(new SelectedObjectEventArgs(node.ObjectInfo));
            }
            else
            {
                _serverObject = null;
                _btnOK.Enabled = false;
                if (ClearDetails != null)
                    ClearDetails();
            }
        }

        private void _tvServerProfile_NodeMouseDoubleClick(object sender, TreeNodeMouseClickEventArgs e)
        {
            // A double-click accepts only in the modal layout and only on an object node, not on
            // the device node or a category node.
            if (_pnlButtons.Visible && e.Node is BindableTreeNode)
            {
                this.DialogResult = DialogResult.OK;
                this.Close();
            }
        }

        private void InitializeComponent()
        {
            this._tvServerProfile = new System.Windows.Forms.TreeView();
            this._pnlButtons = new System.Windows.Forms.Panel();
            this._btnOK = new System.Windows.Forms.Button();
            this._btnCancel = new System.Windows.Forms.Button();
            this._pnlButtons.SuspendLayout();
            this.SuspendLayout();
            // 
            // _tvServerProfile
            // 
            this._tvServerProfile.Dock = System.Windows.Forms.DockStyle.Fill;
            this._tvServerProfile.HideSelection = false;
            this._tvServerProfile.Name = "_tvServerProfile";
            this._tvServerProfile.TabIndex = 0;
            this._tvServerProfile.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this._tvServerProfile_AfterSelect);
            this._tvServerProfile.NodeMouseDoubleClick += new System.Windows.Forms.TreeNodeMouseClickEventHandler(this._tvServerProfile_NodeMouseDoubleClick);
            // 
            // _pnlButtons
            // 
            this._pnlButtons.Controls.Add(this._btnOK);
            this._pnlButtons.Controls.Add(this._btnCancel);
            this._pnlButtons.Dock = System.Windows.Forms.DockStyle.Bottom;
            this._pnlButtons.Height = 36;
            this._pnlButtons.Name = "_pnlButtons";
            // 
            // _btnOK
            // 
            this._btnOK.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right;
            this._btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
            this._btnOK.Location = new System.Drawing.Point(132, 6);
            this._btnOK.Name = "_btnOK";
            this._btnOK.Size = new System.Drawing.Size(75, 23);
            this._btnOK.TabIndex = 1;
            this._btnOK.Text = "OK";
            // 
            // _btnCancel
            // 
            this._btnCancel.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right;
            this._btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this._btnCancel.Location = new System.Drawing.Point(213, 6);
            this._btnCancel.Name = "_btnCancel";
            this._btnCancel.Size = new System.Drawing.Size(75, 23);
            this._btnCancel.TabIndex = 2;
            this._btnCancel.Text = "Cancel";
            // 
            // FrmSelectServerObject
            // 
            this.AcceptButton = this._btnOK;
            this.CancelButton = this._btnCancel;
            this.ClientSize = new System.Drawing.Size(296, 420);
            this.Controls.Add(this._tvServerProfile);
            this.Controls.Add(this._pnlButtons);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow;
            this.Name = "FrmSelectServerObject";
            this.ShowInTaskbar = false;
            this.Text = "Server Profile";
            this._pnlButtons.ResumeLayout(false);
            this.ResumeLayout(false);
        }
    }
}
