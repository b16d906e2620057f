/*
 * Provides a user control that edits a display's application logic events in a grid, one row per
 * event, with columns for the event name, the editable displayed name, display mode, priority and
 * acknowledge password level. SetContent stores the events and the display's limits, fills the
 * combo lists, and binds the grid to EditableItem wrappers that write each edit straight into the
 * event. Row tags carry per-row text limits, which RowsAdded and display mode changes keep in step
 * with the row's mode, and the custom text cell reads them when editing starts. Row changes and
 * display mode changes are reported through SelectedEventChanged.
 */
using JALBERIO.Common.Collections;
using JALBERIO.Common.UI.Forms;
using JALBERIO.Common.Utilities;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Accounts;
using JALBERIO.Common.Displays.Events;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace JALBERIO.FX.Displays.UI.Controls
{
    public class EventsInfoEditor : UserControl
    {
        #region Datagridview controls

        /// <summary>
        /// Wraps one event so the grid can bind to it by property name. Setters write straight into
        /// the wrapped event and raise PropertyChanged so the bound grid refreshes. The two level
        /// sets are used only to turn an id from the grid back into a level.
        /// </summary>
        private class EditableItem : INotifyPropertyChanged
        {
            private IApplicationLogicEvent mEvent;
            private GenericSet<ILevel>     mSupportedPriorities;
            private GenericSet<ILevel>     mPasswordLevels;

            public EditableItem( IApplicationLogicEvent logicEvent, GenericSet<ILevel> supportedPriorities, GenericSet<ILevel> passwordLevels )
            {
                // A null event would fail on the first getter call, so it is rejected here; null
                // level sets are not checked and fail only when a setter searches them.
                if ( logicEvent == null )
                    throw new ArgumentNullException("logicEvent", "Parameter can't be null.");
                mEvent = logicEvent;
                mSupportedPriorities = supportedPriorities;
                mPasswordLevels = passwordLevels;
            }

            public string EventName
            {
                // Has no setter, so grid edits cannot be written back through this property.
                get { return mEvent.RelatedEvent.Name; }
            }

            public string Name
            {
                get { return mEvent.Text; }
                set { mEvent.Text = value; OnPropertyChanged("Name"); }
            }

            public int Priority
            {
                get { return mEvent.Priority.Id; }
                // The grid hands back the priority's Id (the column's ValueMember), which
                // GetPriority turns back into the matching ILevel; an id absent from the supported
                // set throws.
                set { mEvent.Priority = GetPriority(value);OnPropertyChanged("Priority"); }
            }

            public int PasswordLevel
            {
                // -1 marks an event that does not allow an acknowledge password; the custom
                // password cell draws it as an empty box, and an edit started on it is cancelled.
                get { return mEvent.AllowsAcknowledgePassword ? mEvent.PasswordLevel.Id : -1; }
                set
                {
                    // Writes are ignored for such events, so the -1 shown for them is never looked
                    // up.
                    if (mEvent.AllowsAcknowledgePassword)
                    {
                        mEvent.PasswordLevel = GetPasswordLevel(value);
                        OnPropertyChanged("PasswordLevel");
                    }
                }
            }

            public int DisplayMode
            {
                // Exposed as int so it matches the Value of the DisplayMode items in the combo
                // column; the setter casts the int back to the enum without checking that it is
                // defined.
                get { return (int)mEvent.VisualizationModality; }
                set
                {
                    mEvent.VisualizationModality = (JALBERIO.Common.Displays.Events.EventsDisplayMode)value;
                    OnPropertyChanged("DisplayMode");
                }
            }

            public IApplicationLogicEvent AssociatedEvent
            {
                get { return mEvent; }
            }

            private ILevel GetPriority(int value)
            {
                // Linear search returning the first match by Id; for example, value 2 returns the
                // first supported priority whose Id is 2.
                foreach (var priority in mSupportedPriorities)
                {
                    if (priority.Id == value)
                        return priority;
                }
                throw new InvalidProgramException("No priority found for id:" + value);
            }

            private ILevel GetPasswordLevel(int value)
            {
                // Same lookup as GetPriority, over the password level set passed when the item was
                // built.
                foreach (var password in mPasswordLevels)
                {
                    if (password.Id == value)
                        return password;
                }
                throw new InvalidProgramException("No Password level found for id:" + value);
            }

            protected void OnPropertyChanged(string propertyName)
            {
                if ( PropertyChanged != null )
                    PropertyChanged( this, new PropertyChangedEventArgs( propertyName ) );
            }

            public event PropertyChangedEventHandler PropertyChanged;
        }

        /// <summary>
        /// Builds one EditableItem per event, in the set's enumeration order; grid row indexes are
        /// later used as indexes into the event set, so the two orders must agree.
        /// </summary>
        private class EditableItems : BindingList<EditableItem>
        {
            public EditableItems(GenericSet<IApplicationLogicEvent> events, GenericSet<ILevel> supportedPriorities, GenericSet<ILevel> passwordLevels)
            {
                foreach (var appLogincEvent in events)
                {
                    this.Add(new EditableItem(appLogincEvent, supportedPriorities, passwordLevels));
                }
            }
        }

        /// <summary>
        /// Text cell whose editor is a DisplayTextbox set up from the row's DisplayTextboxDto, so
        /// editing follows the display's character set and the row's length limit.
        /// </summary>
        public class DatagridViewDisplayTextCell : DataGridViewTextBoxCell
        {
            public DatagridViewDisplayTextCell()
                : base()
            {
            }

            public override Type EditType
            {
                get
                {
                    return typeof(DisplayTextbox);
                }
            }

            public override void InitializeEditingControl(int rowIndex, object initialFormattedValue, DataGridViewCellStyle dataGridViewCellStyle)
            {
                // Mono's text box cell puts its own text box in place of the DisplayTextbox; the grid
                // prepares the editor itself after this call there.
                if (Type.GetType("Mono.Runtime") == null)
                    base.InitializeEditingControl(rowIndex, initialFormattedValue, dataGridViewCellStyle);
                DisplayTextbox textbox = this.DataGridView.EditingControl as DisplayTextbox;
                DataGridViewRow row = this.DataGridView.Rows[rowIndex];
                // The row's tag, set in RowsAdded, holds the length for that row's display mode;
                // the grid's tag, set in SetContent, is the fallback with the general text length.
                DisplayTextboxDto dto = row.Tag as DisplayTextboxDto;
                if (dto == null)
                    dto = this.DataGridView.Tag as DisplayTextboxDto;
                textbox.CharactersController = dto.CharactersInfo;
                textbox.MaxLength = dto.MaxLength;
                textbox.PasswordType = AccountPasswordTypeEnum.Keypad;
                textbox.Text = (string)initialFormattedValue;
            }

            public override void DetachEditingControl()
            {
                DisplayTextbox textbox = this.DataGridView.EditingControl as DisplayTextbox;
                // An empty displayed name is not rejected; it is flagged on the current cell, and
                // HasErrors reports it by reading that error text.
                if (textbox.Text.Length == 0)
                    this.DataGridView.CurrentCell.ErrorText = "Text cannot be empty";
                else
                    this.DataGridView.CurrentCell.ErrorText = null;
                base.DetachEditingControl();
            }
        }

        /// <summary>
        /// Column whose cell template is DatagridViewDisplayTextCell, so every cell it creates
        /// edits through DisplayTextbox.
        /// </summary>
        public class DataGridViewDisplayTextColumn : DataGridViewColumn
        {
            public DataGridViewDisplayTextColumn()
                : base(new DatagridViewDisplayTextCell())
            {
            }

            public override object Clone()
            {
                DataGridViewDisplayTextColumn col = base.Clone() as DataGridViewDisplayTextColumn;
                return col;
            }
        }
        /// <summary>
        /// Declaramos nuestra propia celda para el password ack para poder implementar el pintado de los -- sin entrar en edición pues no lo permite la fx.
        /// </summary>
        public class DataGridViewAckPwdCell : DataGridViewComboBoxCell
        {
            protected override object GetFormattedValue(object value, int rowIndex, ref DataGridViewCellStyle cellStyle, TypeConverter valueTypeConverter, TypeConverter formattedValueTypeConverter, DataGridViewDataErrorContexts context)
            {
          
                // The value is unboxed as int, so the bound value must be a boxed int, as
                // PasswordLevel and the column's int ValueType provide; -1 is shown as "--"
                // without going through the combo's item lookup.
                if ((int)value != -1)
                    return base.GetFormattedValue(value, rowIndex, ref cellStyle, valueTypeConverter, formattedValueTypeConverter, context);
                else
                    return "--";
            }

            protected override void Paint(Graphics graphics, Rectangle clipBounds, Rectangle cellBounds, int rowIndex, DataGridViewElementStates elementState, object value, object formattedValue, string errorText, DataGridViewCellStyle cellStyle, DataGridViewAdvancedBorderStyle advancedBorderStyle, DataGridViewPaintParts paintParts)
            {
                // Here the check is made on the text form of the value; for -1 only the background
                // and a border in the fore colour are drawn, so no drop-down button or text
                // appears.
                string displayValue = value.ToString();
                if (displayValue != "-1")
                    base.Paint(graphics, clipBounds, cellBounds, rowIndex, elementState, value, formattedValue, errorText, cellStyle, advancedBorderStyle, paintParts);
                else
                {
                    using (SolidBrush cellBackground = new SolidBrush(cellStyle.BackColor))
                    {
                        graphics.FillRectangle(cellBackground, cellBounds);
                        using (Pen border = new Pen(cellStyle.ForeColor))
                            graphics.DrawRectangle(border, cellBounds);
                    }
                }
            }

        }

        /// <summary>
        /// Combo column that creates DataGridViewAckPwdCell cells, so rows whose event does not
        /// allow a password show the blank cell.
        /// </summary>
        public class DataGridViewAckPwdComboboxColumn : DataGridViewComboBoxColumn
        {
            public DataGridViewAckPwdComboboxColumn()
            {
                CellTemplate = new DataGridViewAckPwdCell();
            }

            public override object Clone()
            {
                DataGridViewAckPwdComboboxColumn col = base.Clone() as DataGridViewAckPwdComboboxColumn;
                return col;
            }
        }

        #endregion

        #region Internal classes

        /// <summary>
        /// Name and value pair used as the items of the display mode combo column, whose
        /// ValueMember is Value and DisplayMember is Name.
        /// </summary>
        class DisplayMode
        {
            private int mValue;
            private string mName;

            public DisplayMode(string name, int value)
            {
                mName = name;
                mValue = value;
            }

            public int Value
            {
                get { return mValue; }
            }

            public string Name
            {
                get { return mName; }
            }
        }

        /// <summary>
        /// Carries the event of the row that became current or whose display mode changed.
        /// </summary>
        public class SelectedEventArgs : EventArgs
        {
            private IApplicationLogicEvent mEvent;

            public SelectedEventArgs(IApplicationLogicEvent logicEvent)
            {
                mEvent = logicEvent;
            }

            public IApplicationLogicEvent Event
            {
                get { return mEvent; }
            }
        }
        #endregion

        private IContainer components = null;
        private EditingDataGridView dgvMain;
        private DataGridViewTextBoxColumn colName;
        private DataGridViewDisplayTextColumn colEventName;
        private DataGridViewComboBoxColumn colDisplayMode;
        private DataGridViewComboBoxColumn colPriority;
        private DataGridViewAckPwdComboboxColumn colPwd;

        private GenericSet<IApplicationLogicEvent> mEvents;
        private IDisplay mDisplay;
        private EditableItems mEditableItems;
        /// <summary>
        /// These three lists are the combo columns' data sources; the Create methods clear and
        /// refill them in place, so the columns stay bound to the same objects.
        /// </summary>
        private BindingList<ILevel> mPriorities = new BindingList<ILevel>();
        private BindingList<ILevel> mPasswordLevels = new BindingList<ILevel>();
        private BindingList<DisplayMode> mDisplayModes = new BindingList<DisplayMode>();
        /// <summary>
        /// Kept so SyncronizeAccountLevels can rebuild the password list later; null until
        /// SetContent runs.
        /// </summary>
        private GenericSet<ILevel> mOriginalPasswordLevels;

        /// <summary>
        /// Notifica que el evento seleccionado en el datagridview ha cambiado.
        /// Así el diálogo puede adaptar las columnas visibles en función del evento seleccionado sin necesidad de tocar el control.
        /// </summary>
        public event EventHandler<SelectedEventArgs> SelectedEventChanged;

        /// <summary>
        /// Inicializa el control
        /// </summary>
        public EventsInfoEditor()
        {
            InitializeComponent();
        }

        protected override void Dispose( bool disposing )
        {
            if ( disposing && components != null )
            {
                components.Dispose();
            }
            base.Dispose( disposing );
        }

        #region Component Designer generated code

        private void InitializeComponent()
        {
            this.dgvMain = new EditingDataGridView();
            this.colName = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colEventName = new DataGridViewDisplayTextColumn();
            this.colDisplayMode = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.colPriority = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.colPwd = new DataGridViewAckPwdComboboxColumn();
            ((System.ComponentModel.ISupportInitialize)(this.dgvMain)).BeginInit();
            this.SuspendLayout();
            // 
            // dgvMain
            // 
            this.dgvMain.AllowUserToAddRows = false;
            this.dgvMain.AllowUserToDeleteRows = false;
            this.dgvMain.AllowUserToOrderColumns = true;
            this.dgvMain.AllowUserToResizeColumns = false;
            this.dgvMain.AllowUserToResizeRows = false;
            this.dgvMain.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvMain.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.colName,
            this.colEventName,
            this.colDisplayMode,
            this.colPriority,
            this.colPwd});
            this.dgvMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dgvMain.Location = new System.Drawing.Point(0, 0);
            this.dgvMain.Name = "dgvMain";
            this.dgvMain.RowHeadersWidth = 30;
            this.dgvMain.Size = new System.Drawing.Size(614, 215);
            this.dgvMain.TabIndex = 0;
            this.dgvMain.CellBeginEdit += new System.Windows.Forms.DataGridViewCellCancelEventHandler(this.dgvMain_CellBeginEdit);
            this.dgvMain.RowEnter += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvMain_RowEnter);
            this.dgvMain.RowsAdded += new System.Windows.Forms.DataGridViewRowsAddedEventHandler(this.dgvMain_RowsAdded);
            this.dgvMain.CellValueChanged += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvMain_CellValueChanged);
            // 
            // colName
            // 
            this.colName.DataPropertyName = "EventName";
            this.colName.HeaderText = "Name";
            this.colName.Name = "colName";
            this.colName.Width = 120;
            // 
            // colEventName
            // 
            this.colEventName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.colEventName.DataPropertyName = "Name";
            this.colEventName.HeaderText = "Displayed Name";
            this.colEventName.Name = "colEventName";
            // 
            // colDisplayMode
            // 
            this.colDisplayMode.DataPropertyName = "DisplayMode";
            this.colDisplayMode.HeaderText = "Display Mode";
            this.colDisplayMode.MinimumWidth = 100;
            this.colDisplayMode.Name = "colDisplayMode";
            this.colDisplayMode.Width = 130;
            // 
            // colPriority
            // 
            this.colPriority.DataPropertyName = "Priority";
            this.colPriority.HeaderText = "Summary Priority";
            this.colPriority.MinimumWidth = 80;
            this.colPriority.Name = "colPriority";
            this.colPriority.Width = 80;
            // 
            // colPwd
            // 
            this.colPwd.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.colPwd.DataPropertyName = "PasswordLevel";
            this.colPwd.HeaderText = "Ack Account Level";
            this.colPwd.MinimumWidth = 80;
            this.colPwd.Name = "colPwd";
            this.colPwd.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            // 
            // EventsInfoEditor
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.dgvMain);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.Name = "EventsInfoEditor";
            this.Size = new System.Drawing.Size(614, 215);
            ((System.ComponentModel.ISupportInitialize)(this.dgvMain)).EndInit();
            this.ResumeLayout(false);
        }

        #endregion

        /// <summary>
        /// Define el conjunto de eventos seleccionado y los niveles de password definidos.
        /// </summary>
        /// <param name="events">Lista de eventos</param>
        /// <param name="passwordLevels">Contraseñas disponibles</param>
        public void SetContent(GenericSet<IApplicationLogicEvent> events, GenericSet<ILevel> passwordLevels, IDisplay display)
        { 
            mEvents = events;
            mDisplay = display;
            mOriginalPasswordLevels = passwordLevels;
            // The lengths and character info are stored before binding because RowsAdded, raised
            // while InitBinding assigns the data source, reads them for each new row.
            m_TextLength = display.EventsInfo.MaxTextLength;
            m_NameLength = display.EventsInfo.MaxEventTextLength;
            m_CharInfo = display.CharactersInfo;
            // Grid-level fallback used by the text cell when a row has no tag of its own.
            this.dgvMain.Tag = new DisplayTextboxDto( display.CharactersInfo, m_TextLength );
            mEditableItems = new EditableItems(mEvents, display.EventsInfo.SupportedPriorities, passwordLevels);
            
            // The combo lists are filled before InitBinding, which reads their counts to decide
            // visibility and read-only state.
            CreatePrioritiesWrapper(display.EventsInfo.SupportedPriorities);
            CreatePasswordsLevelWrapper(passwordLevels);
            CreateDisplayModesWrapper();
            InitBinding();
            
            // After binding, the first row is selected and listeners are told of the first event
            // directly; with no rows nothing is raised.
            if ( dgvMain.Rows.Count > 0 )
                dgvMain.Rows[0].Selected = true;
            if( SelectedEventChanged != null && dgvMain.Rows.Count > 0 )
            {
                 SelectedEventArgs e = new SelectedEventArgs( mEvents[0] );
                 SelectedEventChanged( this, e );
            }
        }
        /// <summary>
        /// Una vez establecido el control, se puede cambiar la cuenta de password definida. El contenido del control
        /// se sincronizará con los cambios, esto se haría en el caso de cambio de las cuentas de tipo password definida en cada apliacación
        /// </summary>
        public void SyncronizeAccountLevels()
        {
            // Does nothing before SetContent; once SetContent has run, InitBinding has also set
            // mAckPwdColumn.
            if ( mOriginalPasswordLevels == null ) return;
            CreatePasswordsLevelWrapper(mOriginalPasswordLevels);
            // A single level leaves nothing to choose, so the column is locked; the per-row locks
            // for events without password support are then applied again.
            mAckPwdColumn.ReadOnly = mPasswordLevels.Count == 1;
            SetPasswordAckEditMode();
        }

        public bool HasErrors
        {
            get
            {
                foreach ( DataGridViewRow row in dgvMain.Rows )
                {
                    // Only the displayed name cell of each row is checked. The method returns true at the
                    // first non-empty error text it finds.
                    if ( !String.IsNullOrEmpty( row.Cells[1].ErrorText ) )
                        return true;
                }
                return false;
            }

        }

        #region Display Modes

        private void CreateDisplayModesWrapper()
        {
            // Each value of the enum becomes one combo item named by EnumStringConverter; the
            // foreach unboxes each value as int, which needs the enum's underlying type to be int.
            Array enumValues = Enum.GetValues(typeof(JALBERIO.Common.Displays.Events.EventsDisplayMode));
            mDisplayModes.Clear();
            String name;
            foreach (int value in enumValues)
            {
                name = EnumStringConverter.EnumToString<JALBERIO.Common.Displays.Events.EventsDisplayMode>((JALBERIO.Common.Displays.Events.EventsDisplayMode)value);
                mDisplayModes.Add(new DisplayMode(name, value));
            }
        }

        #endregion

        #region Password Levels

        void CreatePasswordsLevelWrapper(GenericSet<ILevel> passwordLevels)
        {
            mPasswordLevels.Clear();
            foreach (ILevel passwordLevel in passwordLevels)
            {
                mPasswordLevels.Add(passwordLevel);
            }
        }

        #endregion

        #region Priorities

        void CreatePrioritiesWrapper(GenericSet<ILevel> priorities)
        {
            mPriorities.Clear();
            foreach (ILevel priority in priorities)
            {
                mPriorities.Add(priority);
            }
        }

        #endregion

        /// <summary>
        /// Inicia todos los enlaces de columnas del datagridview y a la vez inicia los enlaces con la lista de eventos que usará
        /// </summary>
        void InitBinding()
        {
            // Columns are reached by index: 1 displayed name, 2 display mode, 3 priority, 4
            // password level, so reordering them in InitializeComponent changes what these lines
            // configure.
            dgvMain.AutoGenerateColumns = false;

            DataGridViewComboBoxColumn priorities = dgvMain.Columns[3] as DataGridViewComboBoxColumn;
            // The priority column is hidden when the display supports no priorities.
            priorities.Visible = mPriorities.Count > 0;
            priorities.DataPropertyName = "Priority";
            priorities.ValueMember = "Id";
            priorities.DisplayMember = "Name";
            priorities.DataSource = mPriorities;

            mAckPwdColumn = dgvMain.Columns[4] as DataGridViewComboBoxColumn;
            // Shown only when the display supports passwords and its events allow password
            // protection.
            mAckPwdColumn.Visible = mDisplay.SupportsPasswords && mDisplay.EventsInfo.AllowsPwdProtection;
            mAckPwdColumn.ReadOnly = mPasswordLevels.Count == 1;
            mAckPwdColumn.ValueType = typeof(int);
            mAckPwdColumn.DataPropertyName = "PasswordLevel";
            mAckPwdColumn.ValueMember = "Id";
            mAckPwdColumn.DisplayMember = "Name";
            mAckPwdColumn.DataSource = mPasswordLevels;

            // The displayed name column follows the same flag as the display mode column.
            dgvMain.Columns[1].Visible = mDisplay.EventsInfo.AllowsVisualizationModes;
            DataGridViewComboBoxColumn visualizationMode = dgvMain.Columns[2] as DataGridViewComboBoxColumn;
            visualizationMode.Visible = mDisplay.EventsInfo.AllowsVisualizationModes;
            visualizationMode.ValueType = typeof(JALBERIO.Common.Displays.Events.EventsDisplayMode);
            visualizationMode.DataPropertyName = "DisplayMode";
            visualizationMode.ValueMember = "Value";
            visualizationMode.DisplayMember = "Name";
            visualizationMode.DataSource = mDisplayModes;
           

            // Clearing first makes the grid rebind even when the same list object is assigned
            // again. RowsAdded then covers every row.
            dgvMain.DataSource = null;
            dgvMain.DataSource = mEditableItems;

            // Runs after binding because it sets read-only on the rows that binding just created;
            // it walks mEditableItems by position, assuming row i shows item i.
            SetPasswordAckEditMode();
        }

        /// <summary>
        /// Se notifica al receptor que tenemos un nuevo evento seleccionado en el datagridview mediante el evento SelectedEventChanged
        /// </summary>
        private void dgvMain_RowEnter(object sender, DataGridViewCellEventArgs e)
        {
            if ( dgvMain.CurrentRow != null && SelectedEventChanged != null )
            {
                // The row index is used as the index into mEvents, which relies on rows staying in
                // the order of mEvents.
                SelectedEventArgs eventArgs = new SelectedEventArgs( mEvents[e.RowIndex] );
                SelectedEventChanged( this, eventArgs );
            }
        }

        /// <summary>
        /// Comprueba la composición de la lista interna para ver si cada evento tiene acceso a la propiedad password o simplemente ha devuelto -1
        /// por no permitirse en ese evento. Si es así deshabilita la columna para esa fila.
        /// </summary>
        private void SetPasswordAckEditMode()
        {
            int rowIndex = 0;
            foreach (EditableItem item in mEditableItems)
            {
                dgvMain.Rows[rowIndex].Cells[4].ReadOnly = !item.AssociatedEvent.AllowsAcknowledgePassword;
                rowIndex++;
            }
        }

        /// <summary>
        /// Se comprueba que al editar la celda de ack password, la contraseña que intenta editar es válida, en caso de que se devuelva -1 no estaría permitido.
        /// </summary>
        private void dgvMain_CellBeginEdit(object sender, DataGridViewCellCancelEventArgs e)
        {
            DataGridViewCell cell = dgvMain.Rows[e.RowIndex].Cells[e.ColumnIndex];
            if ( cell is DataGridViewAckPwdCell )
            {
                // Only the password cell is checked; starting an edit on a -1 value, an event
                // without password support, is cancelled, which backs up the read-only flag set
                // per row.
                if ( (int)cell.Value == -1 )
                {
                    e.Cancel = true;
                }
            }
        }

        private void dgvMain_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            // Ajuste de la longitud del texto según el modo de visualización, y sincronización con el diálogo.
            if ( dgvMain.Columns[e.ColumnIndex].Name == "colDisplayMode" ) // NOTA: si se cambiar el nombre de la columna en el designer hay que cambiarlo también aquí !
            {
                // Changing the mode changes the row's length limit and can shorten the displayed
                // name; listeners are then told of the row's event so they can adjust.
                pSetCellLength( e.RowIndex, e.ColumnIndex );
                if ( SelectedEventChanged != null )
                {
                    SelectedEventArgs eventArgs = new SelectedEventArgs( mEvents[e.RowIndex] );
                    SelectedEventChanged( this, eventArgs );
                }
            }
        }

        /// <summary>
        /// Sets row r's text limit from the display mode in column c: mode 1 uses the event name
        /// length, every other mode the general text length. The new limit goes into the row tag
        /// for the next edit, and a longer displayed name is cut. For example, with
        /// MaxEventTextLength 10, switching a row whose name has 15 characters to mode 1 keeps its
        /// first 10. The row tag must already be set, as RowsAdded does first.
        /// </summary>
        private void pSetCellLength( int r, int c )
        {
         
            DataGridViewRow row = dgvMain.Rows[r];
            DataGridViewCell cell = row.Cells[c];

            IApplicationLogicEvent evt = mEvents[r];
            int displayMode = Convert.ToInt32( cell.Value );
            int length = m_TextLength;
            if ( displayMode == 1 )
            {
                length = m_NameLength;
            }
            (row.Tag as DisplayTextboxDto).MaxLength = length;
            string value = row.Cells[ 1 ].Value.ToString();
            if ( value.Length > length )
            {
                value = value.Substring( 0, length );
                // Writing column 1 raises CellValueChanged again, which the handler ignores
                // because column 1 is not the display mode column.
                row.Cells[ 1 ].Value = value;
            }
        }

        /// <summary>
        /// En el caso de que se añada una fila se añade un tag con la información de caracteres y la longitud máxima del texto,
        /// que se ajusta según el modo de visualización de la fila.
        /// </summary>
        private void dgvMain_RowsAdded( object sender, DataGridViewRowsAddedEventArgs e )
        {   
            // Each added row gets its own tag with the general length, then pSetCellLength narrows
            // it from the row's display mode in column 2.
            for ( int i = e.RowIndex; i < e.RowIndex + e.RowCount; i++ )
            {
                DataGridViewRow row = dgvMain.Rows[i];
                row.Tag = new DisplayTextboxDto( m_CharInfo, m_TextLength );
                pSetCellLength( i, 2 );
            }
        }

        /// <summary>
        /// Limits taken from the display in SetContent: m_NameLength applies in display mode 1,
        /// m_TextLength otherwise.
        /// </summary>
        private int m_NameLength;
        private int m_TextLength;
        private ICharactersInfo m_CharInfo;
        /// <summary>
        /// Set by InitBinding and reused by SyncronizeAccountLevels.
        /// </summary>
        private DataGridViewComboBoxColumn mAckPwdColumn;
    }
}
