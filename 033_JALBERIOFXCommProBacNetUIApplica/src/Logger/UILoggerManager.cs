/*
 * Writes timestamped log lines to one attached display control, either a RichTextBox or a
 * DotNetBar ComboBoxItem, and can clear the log or save it to a text file. SetControlReference
 * must attach the control first. Until then, or when the control is of any other type, the methods
 * do nothing, except that the interactive save shows the empty-log message. A right click on the
 * rich text box opens the logger context menu, and clicking the combo box item selects its newest
 * line.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Resources;
using System.IO;
using DevComponents.DotNetBar;

using JALBERIO.FXCommProBacNet.UI.Application.ContextMenu;

namespace JALBERIO.FXCommProBacNet.UI.Application.Logger
{
	/// <summary>
	/// Summary description for UILoggerManager.
	/// </summary>
	public class UILoggerManager
	{
		#region Consts

		private const string LOG_SAVE_FILE_NAME = "LOG_SAVE_FILE_NAME";
		private const string LOG_EMPTY_MSG = "LOG_EMPTY_MSG";

		#endregion

		#region Private Attributes

		/// <summary>
		/// Held as object because the two supported controls are a Control and a BaseItem. Each
		/// method tests the runtime type before acting.
		/// </summary>
		private object _LoggerGphControl;
		private ResourceManager _rsM;
		private SaveFileDialog _saveLoggerDialog;

		#endregion

		#region Constructors and Destructors

		public UILoggerManager()
		{
			_rsM = BACnetResourcesManager.Instance();
			_LoggerGphControl = null;
		}

		#endregion

		#region Private Methods

		private void InitGraphicControl()
		{
			//Initialize our Rich text control
			if(_LoggerGphControl is RichTextBox)
			{
				RichTextBox LoggerRichTextBox = (RichTextBox)_LoggerGphControl;
				LoggerRichTextBox.Multiline = true;
				LoggerRichTextBox.ReadOnly = true;

				LoggerRichTextBox.BackColor = Color.White;

				//Place the User Click event on this control     
				LoggerRichTextBox.MouseUp += new MouseEventHandler(this._rtbLoggerView_MouseUp);
			}
			else if(_LoggerGphControl is ComboBoxItem)
			{
				ComboBoxItem LoggerCombobox = (ComboBoxItem)_LoggerGphControl;
				((BaseItem)LoggerCombobox).Click += new System.EventHandler(this.cmbLoggerView_Click);

				//We reset the item list just in case
				//someone will declare it in the Drag and drop
				if (LoggerCombobox.Items.Count != 0)
				{
					// Clearing here leaves only lines added through this manager, so a save writes
					// nothing but log entries.
					LoggerCombobox.Items.Clear();
				}
			}
		}

		private void cmbLoggerView_Click(object sender, System.EventArgs e)
		{
			ComboBoxItem cmbLoggerView = sender as ComboBoxItem;
			if (cmbLoggerView != null && cmbLoggerView.Items.Count > 0)
			{
				// Selects the last item, which is the newest entry.
				cmbLoggerView.SelectedIndex = cmbLoggerView.Items.Count - 1;
			}
		}
		#endregion

		#region Public Methods

		public void UISaveLoggerContent()
		{
			bool containsData=false;

			//We check if we have data in our Logger ...
			if (_LoggerGphControl is RichTextBox)
			{
				if (((RichTextBox)_LoggerGphControl).Text != "")
				{
					containsData = true;
				}
			}
			else if (_LoggerGphControl is ComboBoxItem)
			{
				if (((ComboBoxItem)_LoggerGphControl).Items.Count != 0)
				{
					containsData = true;
				}
			}

			// An empty log shows a message instead of the dialog, so no empty file is written this
			// way.
			if (containsData)
			{
				//And request a file to save in
				DateTime dateTime = DateTime.Now;
				string strDefaultFileName;
				// The default name is the resource text followed by the time and the long date. At
				// 9:05, for example, " - 09.05 " comes before the date, and the name ends with
				// .txt.
				strDefaultFileName = Utilities.GetTextFromKey(_rsM, LOG_SAVE_FILE_NAME);
				strDefaultFileName += " - ";
				strDefaultFileName += dateTime.Hour.ToString("D2");
				strDefaultFileName += ".";
				strDefaultFileName += dateTime.Minute.ToString("D2");
				strDefaultFileName += " ";
				strDefaultFileName += dateTime.ToLongDateString();
				strDefaultFileName += ".txt";

				_saveLoggerDialog = new SaveFileDialog();
				_saveLoggerDialog.Filter = "Txt File|*.txt";
				_saveLoggerDialog.FileName = strDefaultFileName;
				_saveLoggerDialog.RestoreDirectory = true;

				if (_saveLoggerDialog.ShowDialog() == DialogResult.OK)
				{
					if (_saveLoggerDialog.FileName != "")
					{
						if (_LoggerGphControl is RichTextBox)
						{
							this.SaveLoggerContent(_saveLoggerDialog.FileName, (RichTextBox)_LoggerGphControl);
						}
						else if (_LoggerGphControl is ComboBoxItem)
						{
							this.SaveLoggerContent(_saveLoggerDialog.FileName,(ComboBoxItem)_LoggerGphControl);
						}
					}
				}
			}
			else
			{
				MessageBox.Show(Utilities.GetTextFromKey(_rsM, LOG_EMPTY_MSG));
			}
		}

		/// <summary>
		/// Saves straight to the given path, with no dialog and no empty check. If nothing is
		/// attached, nothing is written.
		/// </summary>
		public void UISaveLoggerContent(string path)
		{
			if (_LoggerGphControl is RichTextBox)
			{
				this.SaveLoggerContent(path, (RichTextBox)_LoggerGphControl);
			}
			else if (_LoggerGphControl is ComboBoxItem)
			{
				this.SaveLoggerContent(path,(ComboBoxItem)_LoggerGphControl);
			}
		}


		public void AddLineToLogger(string sLine)
		{
			// Each entry is a space, the current time, "  :  ", the text and a newline, for
			// example " <time>  :  Connected\n".
			string tmpStr = " " + System.DateTime.Now.ToString()
				+ "  :  " + sLine + "\n";

			if (_LoggerGphControl is RichTextBox)
			{
				((RichTextBox)_LoggerGphControl).Refresh();
				((RichTextBox)_LoggerGphControl).Text += tmpStr;
			}
			else if(_LoggerGphControl is ComboBoxItem)
			{
				((ComboBoxItem)_LoggerGphControl).Items.Add(tmpStr);
				((ComboBoxItem)_LoggerGphControl).SelectedIndex = (((ComboBoxItem)_LoggerGphControl).Items.Count - 1);
			}
		}

		public void ClearLogger()
		{
			if (_LoggerGphControl is RichTextBox)
			{
				((RichTextBox)_LoggerGphControl).Clear();
			}
			else if(_LoggerGphControl is ComboBoxItem)
			{
				((ComboBoxItem)_LoggerGphControl).Items.Clear();
			}
		}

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

		#region SaveLog methods

		protected void SaveLoggerContent(string path, RichTextBox rtb)
		{
			// The StreamWriter creates the file at path or overwrites it if it exists.
			StreamWriter sw = new StreamWriter(path);

			//We add each line from our logger window
			string[] allLines = rtb.Text.Split('\n');
			foreach (string s in allLines)
			{
				sw.WriteLine(s);
			}
			
			sw.Close();
		}

		protected void SaveLoggerContent(string path, ComboBoxItem cmb)
		{
			StreamWriter sw = new StreamWriter(path);

			for (int i =0;i < cmb.Items.Count;i++)
				sw.Write(cmb.Items[i].ToString());

			sw.Close();
		}
		#endregion 

		#region Events
		private void _rtbLoggerView_MouseUp(object sender,MouseEventArgs e)
		{
			//If the user click on the right side, we open up
			//our context menu ...
			if (e.Button == System.Windows.Forms.MouseButtons.Right)
			{
				// A new menu is created for each right click and given this manager.
				LoggerContextMenu ContextMenu = new LoggerContextMenu(this);
				ContextMenu.Show();
			}
		}

		#endregion

	}
}
