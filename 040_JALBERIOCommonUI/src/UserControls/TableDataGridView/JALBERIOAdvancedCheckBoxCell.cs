using System;
using System.Windows.Forms;
using System.Drawing;

namespace JALBERIO.Common.UI.UserControls.TableDataGridView
{
  /// <summary>
  /// The second argument is true, so any code that references this type fails to compile.
  /// </summary>
  [Obsolete("Class 'JALBERIOAdvancedCheckBoxCell' is obsolete. Use JALBERIO.Common.UI.Controls.DataGridViewAdvancedCheckBoxCell" , true)]
  public class JALBERIOAdvancedCheckBoxCell : DataGridViewTextBoxCell
  {
    /// <summary>
    /// Enumeración que indica los tipos de controles de edición que se puede obtener.
    /// Para este control solo se soportan valores numéricos o de tipo texto.
    /// </summary>
    private enum EditingControlType
    {
      /// <summary>
      /// Control numérico
      /// </summary>
      Numeric,
      /// <summary>
      /// Control de texto
      /// </summary>
      String
    }
    #region Constants
    private const int CHECK_WIDTH = 15;
    private const int CHECK_HEIGHT = 14;
    private const int CHECK_X_OFFSET = 5;
    private const int EDITING_CNTRL_OFFSET = 2;
    #endregion Constants

    #region Members
    /// <summary>
    /// Tipo de control de edición del control.
    /// </summary>
    private EditingControlType _editingType = EditingControlType.String;
    /// <summary>
    /// Posición horizontal del checkbox con respecto al borde izquierdo de la celda.
    /// </summary>
    private int _checkXPosition = 2 + CHECK_WIDTH;
    /// <summary>
    /// Valor del control (0 desactivado, 1 activado)
    /// </summary>
    private int _checkBoxValue = 0;
    /// <summary>
    /// Estado del control
    /// </summary>
    private System.Windows.Forms.VisualStyles.CheckBoxState _checkBoxState = System.Windows.Forms.VisualStyles.CheckBoxState.UncheckedNormal;
    private System.Type _valueType = null;
    private object _MaxValue =Convert.ToInt16( Int16.MaxValue);
    /// <summary>
    /// The limits default to the Int16 range. The editor converts them to the cell's value type on
    /// each edit, so an Int32 cell still clamps to -32768..32767 unless they are set.
    /// </summary>
    private object _MinValue = Convert.ToInt16(Int16.MinValue);
    #endregion Members

    #region Constructors and desturctors

    /// <summary>
    /// Constructor de la clase <see cref="JALBERIOAdvancedCheckBoxCell"/>
    /// </summary>
    public JALBERIOAdvancedCheckBoxCell()
    {
      _editingType = EditingControlType.String;
    }

    /// <summary>
    /// Constructor de la clase <see cref="JALBERIOAdvancedCheckBoxCell"/>
    /// </summary>
    /// <param name="valueType">Tipo de valor de la celda</param>
    public JALBERIOAdvancedCheckBoxCell(System.Type valueType)
    {
      _valueType = valueType;
      _editingType = EditingControlType.Numeric;
    }
    #endregion Constructors and desturctors

    #region Public methods
    /// <summary>
    /// Propiedad que obtiene o establece el valor de la celda.
    /// </summary>
    public int CheckBoxValue
    {
      get
      {
        return _checkBoxValue;
      }
      set
      {
        // Once the cell is in a grid, setting the value makes it read-only, so a click on the box
        // does not start editing.
        if (this.DataGridView != null)
        {
          this.ReadOnly = true;
        }

        // Only 0 and 1 are valid. The field is stored before _setCheckBoxState throws for any
        // other value.
        _checkBoxValue = value;
        _setCheckBoxState();
      }
    }

    /// <summary>
    /// Propiedad que obtiene el origen del control checkbox.
    /// </summary>
    internal  int CheckXPosition
    {
      get
      {
        return _checkXPosition;
      }
    }

    /// <summary>
    /// Propiedad que indica el valor máximo permitido para la celda
    /// </summary>
    public object MaximumValue
    {
        get
        {
            return _MaxValue;
        }
        set
        {
            _MaxValue = value;
        }

    }
    /// <summary>
    /// Propiedad que indica el valor mínimo permitido para la celda
    /// </summary>
    public object MinimumValue
    {
        get
        {
            return _MinValue;
        }
        set
        {
            _MinValue = value;
        }
    }
    #endregion Public methods

    #region Private methods
    private void _setCheckBoxState()
    {
      switch (_checkBoxValue)
      {
        case 0: 
          {
            _checkBoxState = System.Windows.Forms.VisualStyles.CheckBoxState.UncheckedNormal;
            break;
          }
        case 1:
          {
            _checkBoxState = System.Windows.Forms.VisualStyles.CheckBoxState.CheckedNormal;
            break;
          }
        default: throw new Exception("Value is not valid");
      }
    }
    #endregion Private methods

    #region DataGridViewCell overridden methods

    /// <summary>
    /// Propiedad que retorna el tipo de control de edición del control.
    /// </summary>
    public override Type EditType
    {
      get
      {
        if (_editingType == EditingControlType.Numeric) return typeof(JALBERIONumericCellEditingControl);
        return base.EditType;
      }
    }

    /// <summary>
    /// Propiedad que retorna el tipo de valor de la celda.
    /// </summary>
    public override Type ValueType
    {
      get
      {
        if (_editingType == EditingControlType.Numeric) return _valueType;
        return base.ValueType;
      }
    }

    protected override void OnMouseClick(DataGridViewCellMouseEventArgs e)
    {
      // The threshold is 2 + 15 = 17 px. Clicks left of it keep the cell read-only, and clicks at
      // or beyond it allow editing. No click changes CheckBoxValue.
      if (e.X >= _checkXPosition)
      {
        //permite entrar en modo edicion
        this.ReadOnly = false;
      }

      base.OnMouseClick(e);
    }

    public override void InitializeEditingControl(int rowIndex, object initialFormattedValue, DataGridViewCellStyle dataGridViewCellStyle)
    {
      // Base initialisation runs first, so DataGridView.EditingControl already exists. The cast
      // relies on EditType returning the numeric editor whenever _editingType is Numeric.
      base.InitializeEditingControl(rowIndex, initialFormattedValue, dataGridViewCellStyle);

      if (_editingType == EditingControlType.Numeric)
      {
        JALBERIONumericCellEditingControl c = (JALBERIONumericCellEditingControl)this.DataGridView.EditingControl;

        c.SetMaximumValue(MaximumValue);
        
        c.SetMinimumValue(MinimumValue);

        c.SetValueType(_valueType);
      }
    }

    /// <summary>
    /// Ubicación del la celda de edición
    /// </summary>
    /// <param name="setLocation"></param>
    /// <param name="setSize"></param>
    /// <param name="cellBounds"></param>
    /// <param name="cellClip"></param>
    /// <param name="cellStyle"></param>
    /// <param name="singleVerticalBorderAdded"></param>
    /// <param name="singleHorizontalBorderAdded"></param>
    /// <param name="isFirstDisplayedColumn"></param>
    /// <param name="isFirstDisplayedRow"></param>
    public override void PositionEditingControl(bool setLocation,
        bool setSize,
        Rectangle cellBounds,
        Rectangle cellClip,
        DataGridViewCellStyle cellStyle,
        bool singleVerticalBorderAdded,
        bool singleHorizontalBorderAdded,
        bool isFirstDisplayedColumn,
        bool isFirstDisplayedRow)
    {

        // The editor starts 15 + 2 + 2 = 19 px into the cell, right of the check box. The narrowed
        // bounds are also passed as the clip.
        int newCellX = CHECK_WIDTH + 2 + EDITING_CNTRL_OFFSET;

      


      Rectangle newCellBounds = new Rectangle(
      cellBounds.X + newCellX, cellBounds.Y,
      cellBounds.Width - newCellX, cellBounds.Height);

      base.PositionEditingControl(setLocation, setSize, newCellBounds, newCellBounds,
      cellStyle, singleVerticalBorderAdded,
      singleHorizontalBorderAdded, isFirstDisplayedColumn,
      isFirstDisplayedRow);

    }

    /// <summary>
    /// Renderización de la celda.
    /// </summary>
    /// <param name="graphics"></param>
    /// <param name="clipBounds"></param>
    /// <param name="cellBounds"></param>
    /// <param name="rowIndex"></param>
    /// <param name="cellState"></param>
    /// <param name="value"></param>
    /// <param name="formattedValue"></param>
    /// <param name="errorText"></param>
    /// <param name="cellStyle"></param>
    /// <param name="advancedBorderStyle"></param>
    /// <param name="paintParts"></param>
    protected override void Paint(Graphics graphics, Rectangle clipBounds, Rectangle cellBounds, int rowIndex, DataGridViewElementStates cellState, object value, object formattedValue, string errorText, DataGridViewCellStyle cellStyle, DataGridViewAdvancedBorderStyle advancedBorderStyle, DataGridViewPaintParts paintParts)
    {
      // A left padding of 5 + 15 = 20 px keeps the base text clear of the box. The padding is
      // written into the cellStyle object passed in.
      int paddingLeft = CHECK_X_OFFSET + CHECK_WIDTH;
      cellStyle.Padding = new Padding(paddingLeft, cellStyle.Padding.Top, cellStyle.Padding.Right, cellStyle.Padding.Bottom);

      base.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, value, formattedValue, errorText, cellStyle, advancedBorderStyle, paintParts);

      // Centres the box vertically. Example: a 22 px high cell gives (22 - 14) / 2 = 4 px from the
      // top.
      int chBoxY = (cellBounds.Height - CHECK_HEIGHT) / 2;
      int chBoxX= cellBounds.X + CHECK_X_OFFSET;

      Rectangle zone = new Rectangle(chBoxX, cellBounds.Y + chBoxY, CHECK_WIDTH,cellBounds.Height);

      // The state comes from CheckBoxValue, not from the cell value. It is drawn with the grid's
      // font and no focus rectangle.
      System.Windows.Forms.CheckBoxRenderer.DrawCheckBox(graphics, zone.Location, zone, String.Empty, this.DataGridView.Font, false, _checkBoxState);
    }
    #endregion DataGridViewCell overridden methods
  }
}
