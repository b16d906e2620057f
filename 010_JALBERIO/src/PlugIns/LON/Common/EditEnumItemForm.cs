/*
 * Lets the user pick a new value for an enum-typed field in a modal dialog. The caller assigns
 * OriginalValue first, which checks the type, shows the current value and fills the combo box with
 * the type's enum states. OK turns the selected state into a new value of the same type, stores it
 * in NewValue and closes with DialogResult.OK. Cancel closes without touching NewValue.
 */
#region Using directives

using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Windows.Forms;
using JALBERIO.Network;
#endregion

namespace JALBERIO.PlugIns.LON.Common
{
  /// <summary>
  /// Dialog for selecting a new value of an enum field.
  /// </summary>
  public class EditEnumItemForm : System.Windows.Forms.Form
  {
    private System.Windows.Forms.TextBox currentValueTB;
    private System.Windows.Forms.Label label1;
    private System.Windows.Forms.Button setValueBt;
    private System.Windows.Forms.ComboBox newValueCB;
    private System.Windows.Forms.Button cancelBt;
    private System.Windows.Forms.Label enumNameLb;

    private System.ComponentModel.IContainer components = null;

    private IJCIType _varType;
    private IJCIValue _valueOrig;
    private IJCIValue _valueNew;


    public EditEnumItemForm()
    {
      //
      // Required for Windows Form Designer support
      //
      InitializeComponent();
    }


    #region Properties
    public IJCIValue OriginalValue
    {
      get { return _valueOrig; }
      // Must be set on the UI thread before the dialog is shown, since it fills the controls; any
      // type whose category is not ENUM throws.
      set 
      { 
        _valueOrig = value;
        _varType = _valueOrig.VarType;
        if (_varType.category != TypeCategory.ENUM)
          throw new Exception("EditEnumItem can handle only Enum fields");
        Debug.Assert(!this.InvokeRequired, "Wrong thread!!!");
        currentValueTB.Text = _valueOrig.ToString();
        _updateEnumCB(_varType);
      }
    }

    /// <summary>
    /// Stays null after Cancel unless the caller assigned it.
    /// </summary>
    public IJCIValue NewValue
    {
      get { return _valueNew; }
      set { _valueNew = value; }
    }
    #endregion

    void _updateEnumCB(IJCIType type)
    {
      newValueCB.Items.Clear();
      foreach (IEnumState e in type.EnumsStates)
      {
        newValueCB.Items.Add(e);
      }
      // Preselects the first state, so OK always has an item; an enum with no states makes this
      // assignment throw.
      newValueCB.SelectedIndex = 0;
    }
    

    #region Windows Form Designer generated code
    /// <summary>
    /// Required method for Designer support - do not modify
    /// the contents of this method with the code editor.
    /// </summary>
    private void InitializeComponent()
    {
      this.currentValueTB = new System.Windows.Forms.TextBox();
      this.label1 = new System.Windows.Forms.Label();
      this.setValueBt = new System.Windows.Forms.Button();
      this.newValueCB = new System.Windows.Forms.ComboBox();
      this.cancelBt = new System.Windows.Forms.Button();
      this.enumNameLb = new System.Windows.Forms.Label();
      this.SuspendLayout();
      // 
      // currentValueTB
      // 
      this.currentValueTB.Location = new System.Drawing.Point(72, 64);
      this.currentValueTB.Name = "currentValueTB";
      this.currentValueTB.ReadOnly = true;
      this.currentValueTB.Size = new System.Drawing.Size(136, 20);
      this.currentValueTB.TabIndex = 1;
      this.currentValueTB.Text = "";
      this.currentValueTB.Visible = false;
      // 
      // label1
      // 
      this.label1.Location = new System.Drawing.Point(16, 64);
      this.label1.Name = "label1";
      this.label1.Size = new System.Drawing.Size(48, 23);
      this.label1.TabIndex = 2;
      this.label1.Text = "Current";
      this.label1.Visible = false;
      // 
      // setValueBt
      // 
      this.setValueBt.Location = new System.Drawing.Point(232, 32);
      this.setValueBt.Name = "setValueBt";
      this.setValueBt.TabIndex = 3;
      this.setValueBt.Text = "OK";
      this.setValueBt.Click += new System.EventHandler(this.setValueBt_Click);
      // 
      // newValueCB
      // 
      this.newValueCB.Location = new System.Drawing.Point(16, 32);
      this.newValueCB.Name = "newValueCB";
      this.newValueCB.Size = new System.Drawing.Size(192, 21);
      this.newValueCB.TabIndex = 4;
      this.newValueCB.Text = "enumName";
      // 
      // cancelBt
      // 
      this.cancelBt.Location = new System.Drawing.Point(232, 64);
      this.cancelBt.Name = "cancelBt";
      this.cancelBt.TabIndex = 3;
      this.cancelBt.Text = "&Cancel";
      this.cancelBt.Click += new System.EventHandler(this.cancelBt_Click);
      // 
      // enumNameLb
      // 
      this.enumNameLb.Location = new System.Drawing.Point(16, 8);
      this.enumNameLb.Name = "enumNameLb";
      this.enumNameLb.Size = new System.Drawing.Size(48, 23);
      this.enumNameLb.TabIndex = 2;
      this.enumNameLb.Text = "Name";
      // 
      // EditEnumItemForm
      // 
      this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
      this.ClientSize = new System.Drawing.Size(320, 102);
      this.Controls.Add(this.newValueCB);
      this.Controls.Add(this.setValueBt);
      this.Controls.Add(this.label1);
      this.Controls.Add(this.currentValueTB);
      this.Controls.Add(this.cancelBt);
      this.Controls.Add(this.enumNameLb);
      this.Name = "EditEnumItemForm";
      this.Text = "Edit Enum Value";
      this.StartPosition = FormStartPosition.CenterParent;
      this.ResumeLayout(false);

    }

    protected override void Dispose(bool disposing)
    {
      if (disposing)
      {
        if (components != null)
        {
          components.Dispose();
        }
      }
      base.Dispose(disposing);
    }


    #endregion

    #region Events
    private void setValueBt_Click(object sender, EventArgs e)
    {
      IEnumState item = (IEnumState) newValueCB.SelectedItem;
      // The state's Value is passed as text, so createInstance must parse its string form.
      _valueNew = _valueOrig.VarType.createInstance(item.Value.ToString());
      DialogResult = DialogResult.OK;
    }

    private void cancelBt_Click(object sender, EventArgs e)
    {
      DialogResult = DialogResult.Cancel;
    }
    #endregion
  }
}
