/*
 * Dialog for editing a condition container. A tree lists the conditions under a single root node,
 * and an embedded ConditionEditor edits the selected one. Editor events add conditions to the
 * ConditionsManager and rename their tree nodes. The tree is rebuilt from the manager after each
 * add or remove. Apply and Ok first end any edit in progress and then compile every condition. Ok
 * closes with DialogResult.OK only when compilation reports no errors. A close that does not come
 * from the buttons asks the user to confirm.
 */
#region NamespaceDirective
using System;
using JALBERIO.Common.Conditions;
using System.Collections.Generic;
using System.Windows.Forms;
using JALBERIO.Common.Network;
using JALBERIO.Common.Items;
using System.ComponentModel;
using JALBERIO.FX.Application.Data;
using JALBERIO.Common.Utilities;
using System.Text;
#endregion

namespace JALBERIO.FX.UI.ConditionsEditor
{
    #region MainForm class

    public partial class MainForm : Form
    {
        #region Fields

        private const string kDEFAULT_NAME = "C";
        /// <summary>
        /// Replaced in the constructor by the manager passed in, which must already have had Init
        /// called on it.
        /// </summary>
        private ConditionsManager _conditionsManager = new ConditionsManager();

        private JALBERIO.Common.DBConnections _dbConnection;
        /// <summary>
        /// True only when Ok or Cancel starts the close, so _formClosing skips the confirmation
        /// prompt.
        /// </summary>
        private bool _userRequestCloseFromButtons;
        #endregion

        #region Public Methods
        /// <summary>
        /// C'tor
        /// </summary>
        public MainForm(ConditionsManager conditionsManager, string snvtpath)
        {
            // Controls must exist before _initControls fills the tree. That fill reads
            // conditionArea, which throws unless the manager was initialized.
            InitializeComponent();
            _conditionsManager = conditionsManager;
            _dbConnection = new JALBERIO.Common.DBConnections(snvtpath);

            _initControls();
            _conditionEditor.Init(_conditionsManager.conditionArea);

            _conditionEditor.ConditionAdded += new EventHandler<ConditionEventArgs>(_conditionEditor_ConditionAdded);
            _conditionEditor.ConditionUpdated += new EventHandler<ConditionEventArgs>(_conditionEditor_ConditionUpdated);

            // The editor gets its own list built from the profile's items, not the profile's
            // collection.
            _conditionEditor.Variables = new List<INetworkItem>(_conditionsManager.NetworkProfile.NetworkItems);
            _ConditionsTreeView.AfterLabelEdit += new NodeLabelEditEventHandler(_conditionsTreeView_AfterLabelEdit);

            _conditionsMenuStrip.Opening += new CancelEventHandler(_conditionsMenuStrip_Opening);
            FormClosing +=new FormClosingEventHandler(_formClosing);
            
        }
        #endregion 

        #region Private Methods

        private void _initControls()
        {
            // Defaults to Cancel, so a close that neither button starts reports Cancel.
            DialogResult = DialogResult.Cancel;
            _userRequestCloseFromButtons = false;

            // ConditionNode sets ImageIndex by casting ConditionTypeNode to int. Each image's
            // position here must therefore equal its enum value.
            _imageList.Images.Add(ConditionTypeNode.Root.ToString(), Resource.new1);
            _imageList.Images.Add(ConditionTypeNode.Condition.ToString(), Resource.form_yellow);
            _imageList.Images.Add(ConditionTypeNode.ConditionSelected.ToString(), Resource.form_yellow);
            _imageList.Images.Add(ConditionTypeNode.ConditionUsed.ToString(), Resource.form_yellow_add);

            _ConditionsTreeView.ImageList = _imageList;

           
            ConditionNode root = new ConditionNode(null);
            _ConditionsTreeView.Nodes.Add(root);
            _ConditionsTreeView.ContextMenuStrip = _conditionsMenuStrip;
            _ConditionsTreeView.LabelEdit = false;
            _updateConditionTreeView();
        }

        /// <summary>
        /// Finds every child of the top node whose condition is the same instance as the event's.
        /// It renames the node only when the text differs from the new name ignoring case, so a
        /// case-only rename is not shown.
        /// </summary>
        private void _conditionEditor_ConditionUpdated(object sender, ConditionEventArgs e)
        {
            TreeNode rootNode = _ConditionsTreeView.TopNode;

            if (rootNode != null)
            {
                ConditionNode child;
                foreach (TreeNode t in rootNode.Nodes)
                {
                    child = t as ConditionNode;
                    if (child.Condition == e.Condition)
                    {
                        if (string.Compare(child.Text, e.Condition.Name, true) != 0)
                        {
                            // LabelEdit is switched back to false straight after the assignment,
                            // so users cannot edit labels in the tree.
                            _ConditionsTreeView.LabelEdit = true;
                            child.Text = child.Condition.Name;
                            _ConditionsTreeView.LabelEdit = false;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// The manager ignores a condition it already holds. The tree is then rebuilt to show the
        /// new node, and the condition is reselected in the editor.
        /// </summary>
        private void _conditionEditor_ConditionAdded(object sender, ConditionEventArgs e)
        {
            _conditionsManager.AddCondition(e.Condition);
            _updateConditionTreeView();
            _conditionEditor.SelectedCondition = e.Condition;
        }

        /// <summary>
        /// Clears the tree and rebuilds it from the manager: a root node with a null condition and
        /// one child per condition in container order. BeginUpdate and EndUpdate hold back
        /// repainting while this runs.
        /// </summary>
        private void _updateConditionTreeView()
        {
            _ConditionsTreeView.BeginUpdate();
            _ConditionsTreeView.Nodes.Clear();
            ConditionNode root = new ConditionNode(null);
            _ConditionsTreeView.Nodes.Add(root);
            ConditionNode temp;
            foreach (ICondition c in _conditionsManager.conditionArea.Conditions)
            {
                temp = new ConditionNode(c);
                root.Nodes.Add(temp);
            }
            root.Expand();
            _ConditionsTreeView.EndUpdate();
        }

        /// <summary>
        /// The new condition only goes to the editor. It reaches the manager and the tree when the
        /// editor raises ConditionAdded.
        /// </summary>
        private void addToolStripMenuItem_Click(object sender, EventArgs e)
        {
            ICondition c = new ConditionFactory().CreateCondition();
            _conditionEditor.SelectedCondition = c;
        }

        private void removeToolStripMenuItem_Click(object sender, EventArgs e)
        {
            ConditionNode condNode = _ConditionsTreeView.SelectedNode as ConditionNode;
            _removeCondition(condNode);
        }

        private void _removeCondition(ConditionNode condNode)
        {
            // Removes only a non-null node that is not at the top level, where the root sits, and
            // that has a condition. The tree is rebuilt in every case.
            if ((condNode != null) && !_ConditionsTreeView.Nodes.Contains(condNode) && (condNode.Condition != null))
            {
                _conditionsManager.RemoveCondition(condNode.Condition);
                _conditionEditor.SelectedCondition = (null);
            }
            _updateConditionTreeView();
        }

        /// <summary>
        /// Selecting the root passes its null condition, which clears the editor's selection.
        /// </summary>
        private void _ConditionsTreeView_AfterSelect(object sender, TreeViewEventArgs e)
        {
            ConditionNode node = e.Node as ConditionNode;
            _conditionEditor.SelectedCondition = node.Condition;
        }

        /// <summary>
        /// An accepted label becomes both the condition's Name and its Description.
        /// </summary>
        private void _conditionsTreeView_AfterLabelEdit(object sender, NodeLabelEditEventArgs e)
        {
            if (!e.CancelEdit)
            {
                ConditionNode node = e.Node as ConditionNode;
                if (node != null)
                {
                    node.Condition.Name = e.Label;
                    node.Condition.Description = node.Condition.Name;
                }
            }
        }

        /// <summary>
        /// The dialog stays open either way; errors are only shown in the editor.
        /// </summary>
        private void _btnApplay_Click(object sender, EventArgs e)
        {
            if (_performeEndEdit() == true)
            {
                List<ConditionsManager.EvaluationError> errorConds = _conditionsManager.CompileAllConditions();
                if ((errorConds != null) && (errorConds.Count > 0))
                {
                    pShowErrors(errorConds);
                }
            }
        }

        private void _btnClose_Click(object sender, EventArgs e)
        {
            // A failed or rejected EndEdit stops the click before compiling. The dialog closes
            // only when compilation returns null or an empty list.
            if (_performeEndEdit() == true)
            {
                List<ConditionsManager.EvaluationError> errorConds = _conditionsManager.CompileAllConditions();
                if ((errorConds != null) && (errorConds.Count > 0))
                {
                    pShowErrors(errorConds);
                }
                else
                {
                    DialogResult = DialogResult.OK;
                    // Set before Close so that _formClosing does not ask for confirmation.
                    _userRequestCloseFromButtons = true;
                    Close();
                }
            }
        }

        private void pShowErrors(List<ConditionsManager.EvaluationError> errorConds)
        {
            _conditionEditor.ShowErrors(errorConds, "Syntax Error");
        }

        private void _btnCancel_Click(object sender, EventArgs e)
        {
            DialogResult = DialogResult.Cancel;
            _userRequestCloseFromButtons = true;
            Close();
        }

        /// <summary>
        /// Returns true when no edit is in progress. Otherwise returns EndEdit's result, or false
        /// after showing a warning when it throws InvalidConditionException.
        /// </summary>
        private bool _performeEndEdit()
        {
            bool result = true;

            if (_conditionEditor.IsEditMode)
            {
                try
                {
                    result = _conditionEditor.EndEdit(false);
                }
                catch (InvalidConditionException ex)
                {
                    result = false;
                    MessageBox.Show(ex.Message,
                                    "Warning", MessageBoxButtons.OK,
                                    MessageBoxIcon.Warning);
                }
            }

            return result;
        }

        /// <summary>
        /// For a close that does not come from the buttons, answering No cancels the close.
        /// </summary>
        private void _formClosing(object sender, FormClosingEventArgs e)
        {
            if (_userRequestCloseFromButtons == false)
            {
                DialogResult result = MessageBox.Show("Are you sure you want to exit ?", "Conditions Editor", MessageBoxButtons.YesNo, MessageBoxIcon.Question);

                e.Cancel = (result == DialogResult.No);
            }
        }


        /// <summary>
        /// The menu is refilled each time it opens: New only when the top node is selected,
        /// otherwise Remove only.
        /// </summary>
        private void _conditionsMenuStrip_Opening(object sender, CancelEventArgs e)
        {
            _conditionsMenuStrip.Items.Clear();
            if (object.ReferenceEquals(_ConditionsTreeView.SelectedNode, _ConditionsTreeView.TopNode))
            {
                _conditionsMenuStrip.Items.AddRange(new ToolStripItem[] { this.addToolStripMenuItem });
            }
            else
            {
                _conditionsMenuStrip.Items.AddRange(new ToolStripItem[] { this.removeToolStripMenuItem });
            }
        }

        /// <summary>
        /// Delete on a selected node other than the top node removes that node's condition.
        /// </summary>
        private void _ConditionsTreeView_KeyUp(object sender, KeyEventArgs e)
        {
            if ((_ConditionsTreeView.SelectedNode != null) &&
                !ReferenceEquals(_ConditionsTreeView.SelectedNode, _ConditionsTreeView.TopNode) &&
                (e.KeyData == Keys.Delete))
            {
                ConditionNode condNode = _ConditionsTreeView.SelectedNode as ConditionNode;
                _removeCondition(condNode);
            }
        }

        #endregion
    }

    #endregion

    #region ConditionNode Class

    /// <summary>
    /// Tree node bound to one condition; a null condition makes it the "Conditions" root.
    /// </summary>
    internal class ConditionNode : TreeNode
    {
        #region Fields
        private ICondition mCondition = null;
        #endregion

        #region Public Methods
        public ConditionNode(ICondition condition)
        {
            mCondition = condition;
            if (condition != null)
            {
                Text = new StringBuilder(condition.Name).ToString();
                // A condition with linked elements shows the ConditionUsed icon whether or not it
                // is selected. For example, 2 linked keys give ConditionUsed for both indexes,
                // while 0 gives Condition and ConditionSelected.
                ImageIndex = (condition.LinkedElementKeys.Count > 0) ? (int)ConditionTypeNode.ConditionUsed : (int)ConditionTypeNode.Condition;
                SelectedImageIndex = (condition.LinkedElementKeys.Count > 0) ? (int)ConditionTypeNode.ConditionUsed : (int)ConditionTypeNode.ConditionSelected;
            }
            else
            {
                Text = "Conditions";
                ImageIndex = (int)(ConditionTypeNode.Root);
                SelectedImageIndex = ImageIndex;
            }

        }
        #endregion

        #region Properties
        public ICondition Condition
        {
            get { return mCondition; }
        } 
        #endregion
    }



    #endregion

}
