/*
 * Manages a single logger display, either a RichTextBox or a DotNetBar ComboBoxItem, and picks
 * behaviour by type check in each method. SetControlReference must be called first. Until then
 * add, clear and path-based save do nothing, and the dialog-based save only shows the empty-log
 * message. Lines are timestamped and appended, and saves go through the base class writers.
 * Right-clicking the text box opens a context menu, and the chosen operation is raised through
 * PerformOperationEvent.
 */
using System;
using System.Resources;
using DevComponents.DotNetBar;
using JALBERIO.CommPro.UI.Layout;
using System.Windows.Forms;
using System.Drawing;
using System.IO;

namespace JALBERIO.FXCommProN2.UI
{
    internal class UILoggerManager : LoggerManager
    {
        /// <summary>
        /// Resource keys passed to Utils.GetTextFromKey, not display text.
        /// </summary>
        private const String LOG_SAVE_FILE_NAME = "LOG_SAVE_FILE_NAME";
        private const String LOG_EMPTY_MSG = "LOG_EMPTY_MSG";
   
        /// <summary>
        /// Held as object because it can be a Control or a BaseItem, which share no other common
        /// type.
        /// </summary>
        private object _LoggerGphControl;

        private ResourceManager _rsM;
        private SaveFileDialog _saveLoggerDialog;

        public event UIOperationHandler PerformOperationEvent;

        /// <summary>
        /// actualScreenSize and layMan are accepted but not stored.
        /// </summary>
        public UILoggerManager(Size actualScreenSize, LayoutManager layMan, ResourceManager rsm)
        {
            _rsM = rsm;
            _LoggerGphControl = null;
        }

        #region Graphic Init

        /// <summary>
        /// Event handlers are attached on every call, so setting the same control twice makes each
        /// handler run twice.
        /// </summary>
        private void InitGraphicControl()
        {
            if (_LoggerGphControl is RichTextBox)
            {
                RichTextBox txt = (RichTextBox)_LoggerGphControl;
                txt.Multiline = true;
                txt.ReadOnly = true;
                txt.BackColor = Color.White;
                txt.MouseUp += new MouseEventHandler(_rtbLoggerView_MouseUp);
            }
            else if (_LoggerGphControl is ComboBoxItem)
            {
                ComboBoxItem cmb = (ComboBoxItem)_LoggerGphControl;
                cmb.Click += new EventHandler(cmbLoggerView_Click);
                if (cmb.Items.Count != 0)
                {
                    cmb.Items.Clear();
                }
            }
        }

        /// <summary>
        /// Clicking the combo box selects its last and newest entry.
        /// </summary>
        private void cmbLoggerView_Click(object sender, EventArgs e)
        {
            if (sender is ComboBoxItem)
            {
                if (((ComboBoxItem)sender).Items.Count != 0)
                {
                    ((ComboBoxItem)sender).SelectedIndex = ((ComboBoxItem)sender).Items.Count - 1;
                }
            }
        }

        #endregion

        #region Operations

        public void UISaveLoggerContent()
        {
            // Set to true when the control has text or items, so there is something to save.
            bool itemCount = false;
            if (_LoggerGphControl is RichTextBox)
            {
                if (((RichTextBox)_LoggerGphControl).Text != "")
                {
                    itemCount = true;
                }
            }
            else if (_LoggerGphControl is ComboBoxItem)
            {
                if (((ComboBoxItem)_LoggerGphControl).Items.Count != 0)
                {
                    itemCount = true;
                }
            }

            if (itemCount)
            {
                DateTime currentDate = DateTime.Now;
                // The file name is the resource prefix, then " - ", the time as HH.MM, a space,
                // the long date and ".txt". For example, 9:05 gives "09.05", and the date follows
                // the current culture.
                String fileName = Utils.GetTextFromKey(_rsM, LOG_SAVE_FILE_NAME);
                fileName = fileName + " - ";
                fileName = fileName + currentDate.Hour.ToString("D2");
                fileName = fileName + ".";
                fileName = fileName + currentDate.Minute.ToString("D2");
                fileName = fileName + " ";
                fileName = fileName + currentDate.ToLongDateString();
                fileName = fileName + ".txt";

                // A new dialog is created on every call and its reference replaces the previous
                // one in the field.
                _saveLoggerDialog = new SaveFileDialog();

                _saveLoggerDialog.Filter = "Txt File|*.txt";
                _saveLoggerDialog.FileName = fileName;

                if (_saveLoggerDialog.ShowDialog() == DialogResult.OK)
                {
                    if (_saveLoggerDialog.FileName != "")
                    {
                        if (_LoggerGphControl is RichTextBox)
                            SaveLoggerContent(_saveLoggerDialog.FileName, (RichTextBox)_LoggerGphControl);
                        else if (_LoggerGphControl is ComboBoxItem)
                            SaveLoggerContent(_saveLoggerDialog.FileName, (ComboBoxItem)_LoggerGphControl);
                    }
                }
            }
            else
            {
                MessageBox.Show(Utils.GetTextFromKey(_rsM,LOG_EMPTY_MSG));
            }
        }

        /// <summary>
        /// Writes straight to the path, with no empty check and no dialog.
        /// </summary>
        public void UISaveLoggerContent(String path)
        {
            if (_LoggerGphControl is RichTextBox)
                SaveLoggerContent(path, (RichTextBox)_LoggerGphControl);
            else if (_LoggerGphControl is ComboBoxItem)
                SaveLoggerContent(path, (ComboBoxItem)_LoggerGphControl);

        }

        public void AddLineToLogger(String sLine)
        {
            // Each line starts with a space and a culture-formatted timestamp and ends with "\n".
            // The RichTextBox save splits on that "\n".
            String logLine = " " + DateTime.Now.ToString() + "  :  " + sLine + "\n";

            if (_LoggerGphControl is RichTextBox)
            {
                ((RichTextBox)_LoggerGphControl).Refresh();
                ((RichTextBox)_LoggerGphControl).Text += logLine;
            }
            else if (_LoggerGphControl is ComboBoxItem)
            {
                ((ComboBoxItem)_LoggerGphControl).Items.Add(logLine);
                ((ComboBoxItem)_LoggerGphControl).SelectedIndex = ((ComboBoxItem)_LoggerGphControl).Items.Count - 1;
            }
        }

        public void ClearLogger()
        {
            if (_LoggerGphControl is RichTextBox)
            {
                ((RichTextBox)_LoggerGphControl).Clear();
            }
            else if (_LoggerGphControl is ComboBoxItem)
            {
                ((ComboBoxItem)_LoggerGphControl).Items.Clear();
            }
        }

        /// <summary>
        /// The Control overload only has an effect for a RichTextBox, and the BaseItem overload
        /// only for a ComboBoxItem.
        /// </summary>
        public void SetControlReference(Control LoggerControl)
        {
            _LoggerGphControl = LoggerControl;
            InitGraphicControl();
        }


        public void SetControlReference(BaseItem BaseItemControl)
        {
            _LoggerGphControl = BaseItemControl;
            InitGraphicControl();
        }

        #endregion

        #region Misc Events

        private void _rtbLoggerView_MouseUp(object sender, MouseEventArgs e)
        {
            if (e.Button == MouseButtons.Right)
            {
                // A new menu is built on each right-click, and its callback sends the selected
                // operation to HandleCtxMenuSelectedOperation.
                LoggerCommProContextMenu ctxMenu = new LoggerCommProContextMenu(_rsM, new CommProContextMenu.SelectedOperationCallBack(HandleCtxMenuSelectedOperation));
                ctxMenu.Show();
            }
        }

        private void HandleCtxMenuSelectedOperation(eUIOperationType Operation)
        {
            // With no subscribers, the selected operation is dropped.
            if (PerformOperationEvent != null)
            {
                UIOperationEventArgs args = new UIOperationEventArgs(Operation);
                PerformOperationEvent(this, args);
            }
        }
        #endregion
    }
}
