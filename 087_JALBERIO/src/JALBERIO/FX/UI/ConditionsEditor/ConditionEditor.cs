/*
 * Provides a user control for editing one named condition, with a name box, an expression editor,
 * an error list and a list of permanent enum-typed network items that can be dragged or
 * double-clicked into the expression. The host calls Init with the condition container, sets
 * Variables, then assigns SelectedCondition, which chooses insert or edit mode and fills the
 * inputs. Each text change recomputes the Apply button. Apply or EndEdit validates by compiling
 * the expression through the editor and resolving its names to network items, then raises
 * ConditionAdded or ConditionUpdated. mCondition, mInsertMode and _isEditMode are the state these
 * steps share.
 */
using System;
using JALBERIO.Common.Conditions;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using JALBERIO.FX.Application.Data;
using JALBERIO.Common.Items;
using System.Resources;
using System.Runtime.CompilerServices;
using System.CodeDom.Compiler;
using Intellisense;
using JALBERIO.Common.Types;
using JALBERIO.FX.Application;


namespace JALBERIO.FX.UI.ConditionsEditor
{
    public class ConditionEditor : System.Windows.Forms.UserControl
    {

        #region IContainer definition
        private System.ComponentModel.IContainer components = null;
        #endregion

        #region Private Interface

        /// <summary>
        /// The constructor adds the four images in this same order, so each value doubles as an
        /// image index; reordering either one mismatches the icons.
        /// </summary>
        private enum Icons : int
        {
            Cp,
            Report_List,
            Error,
            Warning


        }
        /// <summary>
        /// Populates list of conditions variables
        /// </summary>
        private void PopulateVariables()
        {
            _lvVariables.Items.Clear();
            foreach (INetworkItem ni in _variables)
            {
                // Only permanent, non-field items whose type is an enum are offered. Each one is
                // shown in the list and also handed to the expression editor, together with the
                // value names from ConditionsManager.GetValues cast to string[].
                if (ni.IsPermanent && !ni.IsFieldItem && (ni.Type is IEnumType) )
                {
                    VariableListViewItem lvi = new VariableListViewItem(ni,(int)Icons.Cp);
                    _lvVariables.Items.Add(lvi);
                    string[] values = (string[])ConditionsManager.GetValues(ni);
                    _txtSyntax.Variables.Add(new Variable(ni.Name,values));
                }
            }

            // Sizes the column to its header text, not to the item names.
            _lvVariables.Columns[0].AutoResize(ColumnHeaderAutoResizeStyle.HeaderSize);
        }
        /// <summary>
        /// Performs files Condition
        /// </summary>
        /// <returns>True, if condition was succesefully modified or created</returns>
        private bool _performeEndEdit()
        {
            // Stays false when validation fails or no condition is selected. The empty-name check
            // below throws to the caller before any validation.
            bool _isOk = false;
            if (string.IsNullOrEmpty(txtConditionName.Text))
                throw new InvalidConditionException("Invalid Condition Name");
            try
            {
                // Throws InvalidConditionExpressionException on any failure, so the lines after
                // this one run only for an expression that compiled and resolved to network items.
                ICondition cond = ValidateSyntax(_txtSyntax.Text);
                if (SelectedCondition != null)
                {
                    if (!mInsertMode)
                    {
                        // The comparison ignores case, so renaming Door to door leaves the stored
                        // name as it was, while a change to Gate is applied.
                        if (txtConditionName.Text.ToLower().CompareTo(mCondition.Name.ToLower()) != 0)
                            mCondition.Name = txtConditionName.Text;

                        // The current condition object is changed in place, so the updated event
                        // carries the same instance that SelectedCondition returns.
                        mCondition.Variables = cond.Variables;
                        mCondition.Expression = cond.Expression;
                        if (ConditionUpdated != null)
                            ConditionUpdated(this, new ConditionEventArgs(SelectedCondition));
                    }
                    else
                    {
                        // In insert mode the newly built condition is announced first and only
                        // then becomes the current one, replacing the empty placeholder that
                        // started insert mode.
                        if (ConditionAdded != null)
                            ConditionAdded(this, new ConditionEventArgs(cond));
                        mCondition = cond;
                    }

                    _isEditMode = false;
                    _isOk = true;
                }

            }
            catch (InvalidConditionExpressionException ex)
            {
                // ValidateSyntax wraps every failure in a new exception whose inner message holds
                // the detail. For compile errors, that detail is one "text at column N" entry per
                // line, ending in Incorrect syntax; it is split here into one error row each.
                lvErrors.Items.Add(ex.Message, (int)Icons.Error);
                string[] errors = ex.InnerException.Message.Split('\n');
                foreach (string er in errors)
                    lvErrors.Items.Add(er, (int)Icons.Error);
                MessageBox.Show("Condition syntax is not correct, please check error list.", "Invalid condition", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                // Back to the expression for its correction (Mono gives the window no focus back when the box closes).
                _txtSyntax.Focus();
            }


            return _isOk;
        }
        /// <summary>
        /// Shows Selected Conditions on the view
        /// </summary>
        private void ShowCondition()
        {

            // The name, expression and variable list can be edited only while a condition is
            // selected.
            _txtSyntax.Enabled = SelectedCondition != null;
            txtConditionName.Enabled = SelectedCondition != null;
            _lvVariables.Enabled = _txtSyntax.Enabled;
            lvErrors.Items.Clear();
            if (SelectedCondition != null)
            {
                txtConditionName.Text = SelectedCondition.Name;
                // The shown text is what the evaluator's ConvertExpression returns for the stored
                // expression and the current variables, so it depends on Variables having been set
                // earlier.
                _txtSyntax.Text = _conditionHelper.ConvertExpression(SelectedCondition.Expression, _variables);
                if (mInsertMode)
                    txtConditionName.Focus();
            }
            else
            {
                txtConditionName.Text = null;
                _txtSyntax.Text = null;
            }

        }
        /// <summary>
        /// Sets state of the button 
        /// </summary>
        private void SetButtonsState()
        {
            // Reads _conditionArea, so Init must run before any text change. Assigning
            // SelectedCondition sets the texts and reaches this method through the TextChanged
            // handlers.
            bool _old = _conditionArea.FindConditionByName(txtConditionName.Text);
            bool _new = !string.IsNullOrEmpty(txtConditionName.Text) &&
                            !string.IsNullOrEmpty(_txtSyntax.Text) &&
                                            SelectedCondition != null;

            // Insert mode needs a name, an expression, a selected condition and a name not already
            // in the area. Edit mode needs only the first three, and its caption reads Update when
            // the name exists and Add otherwise.
            if (mInsertMode)
                btnApply.Enabled = _new && !_old;
            else

            {
                btnApply.Enabled = _new;
                if (_old)
                    btnApply.Text = "Update";
                else
                    btnApply.Text = "Add";
            }
        }

        /// <summary>
        /// Parses input syntax, and generate valid Condition object
        /// </summary>
        /// <param name="syntax"></param>
        /// <returns></returns>
        private ICondition ValidateSyntax(string syntax)
        {
            // The new condition takes its name from the name box; Expression and Variables are
            // filled only when compilation succeeds.
            ICondition _newC = new ConditionFactory().CreateCondition(txtConditionName.Text);

            Cursor.Current = Cursors.WaitCursor;
            lvErrors.Items.Clear();

            try
            {
                // Compiles the editor's current text, while the names below come from the syntax
                // argument. The only caller passes the editor text, so both refer to the same
                // expression.
                CompilerErrorCollection errors = _txtSyntax.EvaluateSyntax();
                if (errors.Count == 0)
                {
                    List<string> _names = _conditionHelper.ExtractVariableNames(syntax);
                    // What is stored is the ConvertNamesToKeys result, not the text the user
                    // typed.
                    _newC.Expression = _conditionHelper.ConvertNamesToKeys(syntax, _names, _variables);
                    IList<INetworkItem> _itms = _conditionHelper.FindNetworkItemsByName(_names, _variables);

                    // Each extracted name must resolve to an item. For example, names A and B with
                    // only A found gives "expected 2 found 1", which the catch below wraps like
                    // any other failure.
                    if (_itms.Count != _names.Count)
                        throw new InvalidConditionExpressionException("Missed NetworkItems expected " + _names.Count + " found " + _itms.Count);

                    _newC.Variables = _itms;
                }
                else
                {
                    // Collects one line per compiler error. Two errors give two "text at column N"
                    // lines followed by Incorrect syntax, the layout that _performeEndEdit splits
                    // on newlines.
                    string er = string.Empty;
                    foreach (CompilerError ex in errors)
                        er += ex.ErrorText + " at column " + ex.Column + "\n";

                    er += "Incorrect syntax";
                    throw new InvalidConditionExpressionException(er);
                }

            }
            catch (Exception ex)
            {
                // Every exception, including the two thrown above, leaves as
                // InvalidConditionExpressionException with the original as its inner exception.
                throw new InvalidConditionExpressionException("Syntax Error ", ex);
            }
            return _newC;
        }

        /// <summary>
        /// Shows errors
        /// </summary>
        /// <param name="errorConds">The list of errors</param>
        /// <param name="caption">Caption of the error</param>
        internal void ShowErrors(List<ConditionsManager.EvaluationError> errorConds, string caption)
        {
            // Each entry pairs a compiler error with its generated source line. The error text and
            // column go in one row, and the tail of the line goes in an indented row below it.
            lvErrors.Items.Clear();

            lvErrors.Items.Add(caption, (int)Icons.Error);

            foreach (ConditionsManager.EvaluationError er in errorConds)
            {
                string line = er.Line;
                // Keeps the text after the first =, so a line such as __CND__EX[0] = A == 1;
                // becomes " A == 1;", the expression itself. A line with no = is kept whole, since
                // IndexOf gives -1 and the substring then starts at 0.
                line = line.Substring(line.IndexOf("=") + 1);

                lvErrors.Items.Add(er.Error.ErrorText + "  column " + er.Error.Column, (int)Icons.Error);
                lvErrors.Items.Add("    " + line);
            }

            MessageBox.Show("Condition syntax is not correct, please check error list.", "Invalid condition", MessageBoxButtons.OK, MessageBoxIcon.Warning);
        }

        #endregion

        #region Protected Interface

        #region Windows Forms Designer generated

        /// <summary>
        /// Cleans up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.label1 = new System.Windows.Forms.Label();
            this.txtConditionName = new System.Windows.Forms.TextBox();
            this.label2 = new System.Windows.Forms.Label();
            this.btnApply = new System.Windows.Forms.Button();
            this.lvErrors = new System.Windows.Forms.ListView();
            this.chError = new System.Windows.Forms.ColumnHeader();
            this.ilSmall = new System.Windows.Forms.ImageList(this.components);
            this._lvVariables = new System.Windows.Forms.ListView();
            this.columnHeader1 = new System.Windows.Forms.ColumnHeader();
            this._txtSyntax = new Intellisense.IntellisenseEditor();
            this.SuspendLayout();
            //
            // label1
            //
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(3, 0);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(34, 13);
            this.label1.TabIndex = 0;
            this.label1.Text = "&Name";
            //
            // txtConditionName
            //
            this.txtConditionName.Enabled = false;
            this.txtConditionName.Location = new System.Drawing.Point(6, 17);
            this.txtConditionName.Name = "txtConditionName";
            this.txtConditionName.Size = new System.Drawing.Size(216, 21);
            this.txtConditionName.TabIndex = 1;
            this.txtConditionName.TextChanged += new System.EventHandler(this.OnTextsChanged);
            //
            // label2
            //
            this.label2.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.label2.Location = new System.Drawing.Point(225, 0);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(336, 14);
            this.label2.TabIndex = 2;
            this.label2.Text = "&Expression";
            //
            // btnApply
            //
            this.btnApply.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnApply.Enabled = false;
            this.btnApply.Location = new System.Drawing.Point(522, 277);
            this.btnApply.Margin = new System.Windows.Forms.Padding(0);
            this.btnApply.Name = "btnApply";
            this.btnApply.Size = new System.Drawing.Size(75, 23);
            this.btnApply.TabIndex = 7;
            this.btnApply.Text = "&Add";
            this.btnApply.UseVisualStyleBackColor = true;
            this.btnApply.Click += new System.EventHandler(this.btnApply_Click);
            //
            // lvErrors
            //
            this.lvErrors.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.lvErrors.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] { this.chError });
            this.lvErrors.FullRowSelect = true;
            this.lvErrors.GridLines = true;
            this.lvErrors.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
            this.lvErrors.Location = new System.Drawing.Point(231, 158);
            this.lvErrors.Name = "lvErrors";
            this.lvErrors.Size = new System.Drawing.Size(366, 116);
            this.lvErrors.SmallImageList = this.ilSmall;
            this.lvErrors.TabIndex = 5;
            this.lvErrors.UseCompatibleStateImageBehavior = false;
            this.lvErrors.View = System.Windows.Forms.View.Details;
            //
            // chError
            //
            this.chError.Text = "Errors";
            this.chError.Width = 329;
            //
            // ilSmall
            //
            this.ilSmall.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit;
            this.ilSmall.ImageSize = new System.Drawing.Size(16, 16);
            this.ilSmall.TransparentColor = System.Drawing.Color.Transparent;
            //
            // _lvVariables
            //
            this._lvVariables.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)));
            this._lvVariables.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] { this.columnHeader1 });
            this._lvVariables.Enabled = false;
            this._lvVariables.FullRowSelect = true;
            this._lvVariables.GridLines = true;
            this._lvVariables.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
            this._lvVariables.Location = new System.Drawing.Point(6, 44);
            this._lvVariables.Name = "_lvVariables";
            this._lvVariables.Size = new System.Drawing.Size(216, 230);
            this._lvVariables.SmallImageList = this.ilSmall;
            this._lvVariables.Sorting = System.Windows.Forms.SortOrder.Ascending;
            this._lvVariables.TabIndex = 4;
            this._lvVariables.UseCompatibleStateImageBehavior = false;
            this._lvVariables.View = System.Windows.Forms.View.Details;
            this._lvVariables.MouseDoubleClick += new System.Windows.Forms.MouseEventHandler(this._lvVariables_MouseDoubleClick);
            this._lvVariables.SelectedIndexChanged += new System.EventHandler(this._lvVariables_SelectedIndexChanged);
            this._lvVariables.ItemDrag += new System.Windows.Forms.ItemDragEventHandler(this.lvVariables_ItemDrag);
            //
            // columnHeader1
            //
            this.columnHeader1.Text = "Application Point Inputs Permanent";
            this.columnHeader1.Width = 240;
            //
            // _txtSyntax
            //
            this._txtSyntax.AllowDrop = true;
            this._txtSyntax.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this._txtSyntax.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this._txtSyntax.IgnoreCase = true;
            this._txtSyntax.Location = new System.Drawing.Point(227, 18);
            this._txtSyntax.Name = "_txtSyntax";
            this._txtSyntax.ReservedWordColor = System.Drawing.Color.Blue;
            this._txtSyntax.Size = new System.Drawing.Size(369, 130);
            this._txtSyntax.SyntaxType = Intellisense.eSyntaxType.VB;
            this._txtSyntax.TabIndex = 8;
            this._txtSyntax.OnTextChanged += new System.EventHandler(this.OnTextsChanged);
            this._txtSyntax.Leave += new System.EventHandler(this._txtSyntax_Leave);
            this._txtSyntax.DragDrop += new System.Windows.Forms.DragEventHandler(this.txtSyntax_DragDrop);
            this._txtSyntax.DragEnter += new System.Windows.Forms.DragEventHandler(this.txtSyntax_DragEnter);
            
            //
            // ConditionEditor
            //
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this._txtSyntax);
            this.Controls.Add(this._lvVariables);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.lvErrors);
            this.Controls.Add(this.btnApply);
            this.Controls.Add(this.txtConditionName);
            this.Controls.Add(this.label1);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.MinimumSize = new System.Drawing.Size(600, 300);
            this.Name = "ConditionEditor";
            this.Size = new System.Drawing.Size(600, 300);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.TextBox txtConditionName;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Button btnApply;
        private System.Windows.Forms.ListView lvErrors;
        private System.Windows.Forms.ColumnHeader chError;
        private System.Windows.Forms.ImageList ilSmall;
        private System.Windows.Forms.ListView _lvVariables;
        private System.Windows.Forms.ColumnHeader columnHeader1;
        /// <summary>
        /// The expression editor; its text, its Variables list and its EvaluateSyntax call drive
        /// validation in ValidateSyntax.
        /// </summary>
        private Intellisense.IntellisenseEditor _txtSyntax;
        #endregion

        #endregion
        #endregion

        #region Protected Members
        /// <summary>
        /// true if the user is in insert mode
        /// </summary>
        private bool mInsertMode = false;
        
        /// <summary>
        /// true if we are idit mode
        /// </summary>
        private bool _isEditMode = false;
        private bool mExtendedReport = false;

        #endregion

        #region Constructos
        /// <summary>
        /// Default Constructors
        /// </summary>
        public ConditionEditor()
        {
            // Images are added after the size change, so each is stored at 14 by 14 pixels. They
            // are added in the order of the Icons enum, so the casts used as indices reach the
            // right image.
            InitializeComponent();

            ilSmall.ImageSize = new Size(14, 14);

            ilSmall.Images.Add(Resource.Cp);
            ilSmall.Images.Add(Resource.Report_List);
            ilSmall.Images.Add(Resource.Error);
            ilSmall.Images.Add(Resource.Warning);

            ilSmall.Images.SetKeyName((int)Icons.Cp, "CP");
            ilSmall.Images.SetKeyName((int)Icons.Report_List, "Report_List");
            ilSmall.Images.SetKeyName((int)Icons.Error, "Error");
            ilSmall.Images.SetKeyName((int)Icons.Warning, "Warning");

            _lvVariables.SmallImageList = ilSmall;
            lvErrors.SmallImageList = ilSmall;

            chError.ImageIndex = (int)Icons.Warning;
            // This helper is used by ShowCondition and ValidateSyntax to convert expressions and
            // to resolve names to network items.
            _conditionHelper = new ConditionFactory().CreateEvaluator();
        }
        #endregion

        #region Public Interface
        /// <summary>
        /// Occurs when a new condition has been added.
        /// </summary>
        public event EventHandler<ConditionEventArgs> ConditionAdded;
        /// <summary>
        /// Occurs when an existing condition has been updated.
        /// </summary>
        public event EventHandler<ConditionEventArgs> ConditionUpdated;
        /// <summary>
        /// Initializes the editor with the condition area.
        /// </summary>
        /// <param name="conditionArea">The condition area.</param>
        public void Init(IConditionContainer conditionArea)
        {
            // This is the container in which SetButtonsState checks whether a condition name
            // already exists.
            this._conditionArea = conditionArea;
        }
        /// <summary>
        /// Gets a value indicating whether this instance is edit mode.
        /// </summary>
        /// <value><c>true</c> if this instance is edit mode; otherwise, <c>false</c>.</value>
        public bool IsEditMode
        {
            get
            {
                return _isEditMode;
            }
        }
        /// <summary>
        /// Ends edit mode
        /// </summary>
        /// <param name="skipValidation">if set to <c>true</c> [skip validation].</param>
        /// <returns></returns>
        public bool EndEdit(bool skipValidation)
        {
            // With skipValidation the result is false and nothing is saved; otherwise the result
            // is that of the Apply path. Edit mode ends in both cases, even after a failed
            // validation, but an empty name throws before that point.
            bool _ok = false;

            if (!skipValidation)
                _ok = _performeEndEdit();

            _isEditMode = false;
            return _ok;
            
        }
        /// <summary>
        /// Gets or sets the selected condition.
        /// </summary>
        /// <value>The selected condition.</value>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public ICondition SelectedCondition
        {
            get
            {
                return mCondition;
            }
            set
            {

               
                // mCondition is set first because the insert-mode test and ShowCondition read it.
                // A non-null condition with an empty name and an empty expression starts insert
                // mode. Null clears both modes and disables the inputs.
                mCondition = value;
                this.mInsertMode = value != null && string.IsNullOrEmpty(value.Name) && string.IsNullOrEmpty(value.Expression);
                _isEditMode = SelectedCondition != null;
                
                ShowCondition();
            }
        }
        /// <summary>
        /// Gets or sets the list of variables.
        /// </summary>
        /// <value>The variables.</value>
        internal IList<INetworkItem> Variables
        {
            get
            {
                return _variables;
            }
            set
            {
                // Copies the given sequence into a new list, so later changes to the caller's list
                // are not seen, though the items themselves are shared; the variable list is then
                // rebuilt.
                _variables = new List<INetworkItem>(value);                
                PopulateVariables();
            }
        }
        /// <summary>
        /// Gets or sets a value indicating whether [extended error report].
        /// </summary>
        /// <value><c>true</c> if [extended error report]; otherwise, <c>false</c>.</value>
        public bool ExtendedErrorReport
        {
            get
            {
                return mExtendedReport;
            }
            set
            {
                mExtendedReport = value;
            }
        }
        #endregion

        #region Private Members
        /// <summary>
        /// The intenal, current condition
        /// </summary>
        private ICondition mCondition;
        /// <summary>
        /// Local List of variables
        /// </summary>
        private List<INetworkItem> _variables;
        /// <summary>
        /// The intenal instance of the Condition area
        /// </summary>
        private IConditionContainer _conditionArea;
        
        private IConditionEvaluator _conditionHelper;
       
        #endregion

        #region Event Handlers
        /// <summary>
        /// Called by event, when text of synax has been changed
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void OnTextsChanged(object sender, EventArgs e)
        {
            // Both the name box and the expression editor route here, so the Apply button follows
            // every edit.
            SetButtonsState();
        }
        /// <summary>
        /// Invoked by event, when user clicks on the Add/Update button
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnApply_Click(object sender, EventArgs e)
        {
            // The result is ignored; success or failure shows only through the raised events and
            // the error list.
            _performeEndEdit();
        }
        /// <summary>
        /// Handles the DragEnter event of the txtSyntax control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="System.Windows.Forms.DragEventArgs"/> instance containing the event data.</param>
        private void txtSyntax_DragEnter(object sender, DragEventArgs e)
        {
            // Only drags carrying a list view item collection, as started by lvVariables_ItemDrag,
            // are accepted, and only as a copy.
            if (e.Data.GetDataPresent(typeof(ListView.SelectedListViewItemCollection)))
                e.Effect = DragDropEffects.Copy;
            else
                e.Effect = DragDropEffects.None;
        }
        /// <summary>
        /// Handles the DragDrop event of the txtSyntax control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="System.Windows.Forms.DragEventArgs"/> instance containing the event data.</param>
        private void txtSyntax_DragDrop(object sender, DragEventArgs e)
        {
            if (e.Data.GetDataPresent(typeof(ListView.SelectedListViewItemCollection)))
            {
                ListView.SelectedListViewItemCollection _items = (ListView.SelectedListViewItemCollection)e.Data.GetData(typeof(ListView.SelectedListViewItemCollection));
                // Each dropped name is appended to the end of the text with a leading space, e.g.
                // A and B give " A B".
                foreach (ListViewItem i in _items )
                    _txtSyntax.AppendText(" " + i.Text);
                _txtSyntax.Focus();
            }
        }
        /// <summary>
        /// Handles the ItemDrag event of the lvVariables control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="System.Windows.Forms.ItemDragEventArgs"/> instance containing the event data.</param>
        private void lvVariables_ItemDrag(object sender, ItemDragEventArgs e)
        {
            if (_lvVariables.SelectedItems.Count > 0)
            {
                ListView.SelectedListViewItemCollection items = _lvVariables.SelectedItems;
                // Passes the live selection collection as drag data; its type is what
                // txtSyntax_DragEnter and txtSyntax_DragDrop check for.
                _lvVariables.DoDragDrop(items, DragDropEffects.Copy);
            }
        }
        /// <summary>
        /// Handles the MouseDoubleClick event of the _lvVariables control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="System.Windows.Forms.MouseEventArgs"/> instance containing the event data.</param>
        private void _lvVariables_MouseDoubleClick(object sender, MouseEventArgs e)
        {
            if (_lvVariables.SelectedItems.Count > 0)
            {
                ListView.SelectedListViewItemCollection items = _lvVariables.SelectedItems;
                string text = "";
                // Builds one string with a space before every name, e.g. A and B give " A B", then
                // inserts it through the editor's InsertText instead of appending it.
                foreach (ListViewItem i in items)
                    text += " " + i.Text;
                _txtSyntax.InsertText(text);
                _txtSyntax.Focus();
            }
        }
        /// <summary>
        /// Handles the Click event of the _btnOperator control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
        private void _btnOperator_Click(object sender, EventArgs e)
        {
            Button btn = sender as Button;
            // Pads the button caption with spaces on both sides, e.g. AND becomes " AND ", so it
            // stays apart from the surrounding tokens. The sender must be a Button, since the
            // as-cast gives null otherwise.
            _txtSyntax.AppendText(" " + btn.Text + " ");
            _txtSyntax.Focus();
        }
        /// <summary>
        /// Handles the Leave event of the _txtSyntax control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
        private void _txtSyntax_Leave(object sender, EventArgs e)
        {
            _txtSyntax.RefreshExpression();
        }
        #endregion

        /// <summary>
        /// Handles the SelectedIndexChanged event of the _lvVariables control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
        private void _lvVariables_SelectedIndexChanged(object sender, EventArgs e)
        {
            
        }
    }
}
