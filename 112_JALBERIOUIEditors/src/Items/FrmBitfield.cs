/*
 * Shows a modal dialog that edits a numeric value one bit at a time, with a checkbox per bit and a
 * hex text box kept in step. The constructor builds the checkboxes for the type's byte length and
 * then sets Value. Setting Value fills _bits and the hex text. The bit array _bits is shared: a
 * checkbox click copies every box into it and rewrites the hex text, and a hex edit parses the
 * text, refills _bits and redraws the boxes. OK turns the boxes into a new value through the
 * type's CreateValue.
 */
namespace JALBERIO.UI.Editors.Items
{
 internal class FrmBitfield : System.Windows.Forms.Form, JALBERIO.Common.Items.IItemEditor
 {
  private System.Windows.Forms.Label lblVarName;

  private JALBERIO.Common.Types.INumericType _numType;
  private JALBERIO.Common.Types.INumericValue _numValue;

  private int _length;
  bool[] _bits;

  /// <summary>
  /// Both arrays are indexed by bit position, so chkBit[i] sits under the label showing i.
  /// </summary>
  private System.Windows.Forms.CheckBox[] chkBit;
  private System.Windows.Forms.Label[] lbl;

  #region Constructors
  public FrmBitfield(string caption, JALBERIO.Common.Types.INumericType oType, JALBERIO.Common.Types.INumericValue oValue)
  {
   InitializeComponent();

   lblVarName.Text = caption;
   _numType = oType;
   _length = _numType.Length;

   // The bits are built before Value is set, because the setter's _update writes into chkBit.
   _init(_length * 8);

   // With no value given, the type's invalid value is used if it has one, otherwise its default.
   if (oValue == null)
   {
    if (oType.HasInvalid)
     oValue = (JALBERIO.Common.Types.INumericValue)_numType.Invalid;
    else
     oValue = _numType.GetDefault() as JALBERIO.Common.Types.INumericValue;
   }


   Value = oValue;

   // Two hex digits per byte, so a 2-byte type allows 4 characters.
   txtHex.MaxLength = _length * 2;
  }
  #endregion

  protected override void Dispose(bool disposing)
  {
   base.Dispose(disposing);
  }
  #region Public properties
  public JALBERIO.Common.Types.IValue Value
  {
   get
   {
    return _numValue;
   }
   set
   {
    _numValue = (JALBERIO.Common.Types.INumericValue)value;
    uint val;

    // InternalValue must convert to a uint.
    val = System.Convert.ToUInt32(_numValue.InternalValue);
    _bits = JALBERIO.Utilities.Converters.BaseConverter.NumberToBits(val, _length * 8);

    // "x2" pads only to two digits: 5 in a 2-byte type shows as "05", not "0005".
    txtHex.Text = string.Format("{0:x2}", val).ToUpper();
    _update();
   }
  }
  #endregion


  #region IItemEditor Members

  public void ShowEditor()
  {
   ShowDialog();
  }

  public System.Windows.Forms.Control ControlOwner
  {
   get
   {
    return this.Owner;
   }
   set
   {
    // A control that is not a Form becomes null, which clears the owner.
    this.Owner = value as System.Windows.Forms.Form;
   }
  }

  public System.Windows.Forms.FormStartPosition StartPos
  {
   get
   {
    return StartPosition;
   }
   set
   {
    StartPosition = value;
   }
  }

  #endregion

  #region Private methods
  private void _calculateBits()
  {
   for (int i = 0; i < chkBit.Length; i++) _bits[i] = chkBit[i].Checked;
  }

  private void _update()
  {
   int length = _bits.Length;

   for (int i = 0; i < length; i++)
   {
    chkBit[i].Checked = _bits[i];
   }
  }

  private void _init(int length)
  {
   lbl = new System.Windows.Forms.Label[length];
   chkBit = new System.Windows.Forms.CheckBox[length];
   int x, y;
   System.Drawing.Point last;


   x = lblMSB.Location.X;
   y = lblMSB.Location.Y - 40;
   last = lblMSB.Location;

   for (int i = 0; i < length; i++)
   {
    // The columns run from the highest bit to the lowest. With 8 bits, column 0 holds bit 7 at x
    // and column 7 holds bit 0 at x+140.
    int pos = length - i - 1;
    
    lbl[pos] = new System.Windows.Forms.Label();

    lbl[pos].Text = pos.ToString();

    lbl[pos].Size = new System.Drawing.Size(15, 15);
    lbl[pos].Location = new System.Drawing.Point(x + i * 20, y);
    lbl[pos].TabStop = false;
    lbl[pos].Font = new System.Drawing.Font("Microsoft Sans Serif", 6F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));

    this.Controls.Add(lbl[pos]);
    chkBit[pos] = new System.Windows.Forms.CheckBox();
    last = new System.Drawing.Point(x + i * 20, y + 40);

    chkBit[pos].Location = new System.Drawing.Point(x + i * 20, y + 20);
    chkBit[pos].Size = new System.Drawing.Size(15, 14);
    chkBit[pos].TabStop = true;
    // The tab order follows the columns, so it moves from MSB to LSB.
    chkBit[pos].TabIndex = i;
    chkBit[pos].UseVisualStyleBackColor = true;

    chkBit[pos].Click += new System.EventHandler(this.chkBit_Click);
    this.Controls.Add(chkBit[pos]);
   }

   // LSB lands under the last column, at the same height as MSB (y+40 = 96).
   lblLSB.Location = last;

   int h = this.Size.Height;
   // The designer's fixed maximum is cleared so the width can grow. The minimum width of 274 still
   // applies: 16 bits give 9+300+32+9 = 350.
   this.MaximumSize = System.Drawing.Size.Empty;
   this.Size = new System.Drawing.Size(last.X + lblLSB.Size.Width + x, h);
  }

  #endregion

  #region Windows Form Designer generated code

  private void InitializeComponent()
  {
   System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FrmBitfield));
   this.lblMSB = new System.Windows.Forms.Label();
   this.btnOK = new System.Windows.Forms.Button();
   this.btnCancel = new System.Windows.Forms.Button();
   this.lblLSB = new System.Windows.Forms.Label();
   this.lblHex = new System.Windows.Forms.Label();
   this.txtHex = new System.Windows.Forms.TextBox();
   this.lblVarName = new System.Windows.Forms.Label();
   this.SuspendLayout();
   // 
   // lblMSB
   // 
   this.lblMSB.Font = new System.Drawing.Font("Verdana", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
   this.lblMSB.Location = new System.Drawing.Point(9, 96);
   this.lblMSB.Name = "lblMSB";
   this.lblMSB.Size = new System.Drawing.Size(32, 16);
   this.lblMSB.TabIndex = 3;
   this.lblMSB.Text = "MSB";
   // 
   // btnOK
   // 
   this.btnOK.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
   this.btnOK.Location = new System.Drawing.Point(104, 120);
   this.btnOK.Name = "btnOK";
   this.btnOK.Size = new System.Drawing.Size(75, 23);
   this.btnOK.TabIndex = 4;
   this.btnOK.Text = "&OK";
   this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
   // 
   // btnCancel
   // 
   this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
   this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
   this.btnCancel.Location = new System.Drawing.Point(184, 120);
   this.btnCancel.Name = "btnCancel";
   this.btnCancel.Size = new System.Drawing.Size(75, 23);
   this.btnCancel.TabIndex = 5;
   this.btnCancel.Text = "&Cancel";
   this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
   // 
   // lblLSB
   // 
   this.lblLSB.Font = new System.Drawing.Font("Verdana", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
   this.lblLSB.Location = new System.Drawing.Point(232, 96);
   this.lblLSB.Name = "lblLSB";
   this.lblLSB.Size = new System.Drawing.Size(32, 16);
   this.lblLSB.TabIndex = 6;
   this.lblLSB.Text = "LSB";
   // 
   // lblHex
   // 
   this.lblHex.AutoSize = true;
   this.lblHex.Location = new System.Drawing.Point(9, 28);
   this.lblHex.Name = "lblHex";
   this.lblHex.Size = new System.Drawing.Size(56, 13);
   this.lblHex.TabIndex = 8;
   this.lblHex.Text = "Hex Value";
   // 
   // txtHex
   // 
   this.txtHex.Location = new System.Drawing.Point(71, 25);
   this.txtHex.Name = "txtHex";
   this.txtHex.Size = new System.Drawing.Size(76, 20);
   this.txtHex.TabIndex = 9;
   this.txtHex.TabStop = false;
   this.txtHex.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtHex_KeyPress);
   this.txtHex.TextChanged += new System.EventHandler(this.txtHex_TextChanged);
   // 
   // lblVarName
   // 
   this.lblVarName.Font = new System.Drawing.Font("Verdana", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
   this.lblVarName.Location = new System.Drawing.Point(9, 6);
   this.lblVarName.Name = "lblVarName";
   this.lblVarName.Size = new System.Drawing.Size(184, 16);
   this.lblVarName.TabIndex = 23;
   this.lblVarName.Text = "Value";
   // 
   // FrmBitfield
   // 
   this.AcceptButton = this.btnOK;
   this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
   this.CancelButton = this.btnCancel;
   this.ClientSize = new System.Drawing.Size(268, 150);
   this.Controls.Add(this.lblVarName);
   this.Controls.Add(this.txtHex);
   this.Controls.Add(this.lblHex);
   this.Controls.Add(this.lblLSB);
   this.Controls.Add(this.btnCancel);
   this.Controls.Add(this.btnOK);
   this.Controls.Add(this.lblMSB);
   this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
   this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
   this.MaximizeBox = false;
   this.MaximumSize = new System.Drawing.Size(274, 174);
   this.MinimumSize = new System.Drawing.Size(274, 174);
   this.Name = "FrmBitfield";
   this.ShowInTaskbar = false;
   this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
   this.Text = "Edit value";
   this.ResumeLayout(false);
   this.PerformLayout();

  }
  #endregion

  internal System.Windows.Forms.Label lblMSB;
  internal System.Windows.Forms.Button btnOK;
  internal System.Windows.Forms.Button btnCancel;
  internal System.Windows.Forms.Label lblLSB;
  private System.Windows.Forms.Label lblHex;
  private System.Windows.Forms.TextBox txtHex;
  #region Event handlers
  /// <summary>
  /// Setting txtHex.Text fires TextChanged, which redraws the boxes from the same value. Setting
  /// Checked in code does not raise Click, so the two handlers do not loop.
  /// </summary>
  private void chkBit_Click(object sender, System.EventArgs e)
  {
   this._calculateBits();
   uint val = JALBERIO.Utilities.Converters.BaseConverter.BitsToNumber(_bits);

   txtHex.Text = string.Format("{0:x2}", val).ToUpper();
  }

  private void btnOK_Click(object sender, System.EventArgs e)
  {
   this._calculateBits();

   uint val = JALBERIO.Utilities.Converters.BaseConverter.BitsToNumber(_bits);

   // This replaces the value the Value getter returns. Cancel leaves the value that was passed in.
   this._numValue = _numType.CreateValue(val) as JALBERIO.Common.Types.INumericValue;

   this.DialogResult = System.Windows.Forms.DialogResult.OK;
   this.Close();
  }

  private void btnCancel_Click(object sender, System.EventArgs e)
  {
   this.DialogResult = System.Windows.Forms.DialogResult.Cancel;
   this.Close();
  }

  private void txtHex_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
  {
   char c = e.KeyChar;

   if (char.IsLower(c))
   {
    e.KeyChar = char.ToUpper(c);
    c = e.KeyChar;
   }

   // Digits, backspace (8) and A–F pass through. Any other key is turned into '\0', which discards
   // it.
   if (!char.IsDigit(c) && c != 8)
   {
    if (c < 'A' || c > 'F')
    {
     e.KeyChar = '\x0';
    }
   }
  }

  private void txtHex_TextChanged(object sender, System.EventArgs e)
  {
   uint value ;

   if (txtHex.Text != "") 
   {
    // Text that does not parse leaves the bits and checkboxes as they were.
    if (!uint.TryParse(txtHex.Text, System.Globalization.NumberStyles.HexNumber, null, out value))
     return;
   }
   else
    value = 0x00;
  
   _bits = JALBERIO.Utilities.Converters.BaseConverter.NumberToBits(value, _length * 8);

   _update();
  }

  #endregion

  #region IItemEditor Members

  /// <summary>
  /// Exposes the form's own result: OK from btnOK, Cancel from btnCancel.
  /// </summary>
  System.Windows.Forms.DialogResult JALBERIO.Common.Items.IItemEditor.DialogResult
  {
   get { return DialogResult; }
  }
  #endregion
 }
}
