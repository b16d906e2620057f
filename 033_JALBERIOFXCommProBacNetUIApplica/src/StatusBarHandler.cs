/*
 * Builds and drives the application's status bar. A logger message list with save and clear
 * buttons, an engine occupancy progress bar and a connection status label are registered with the
 * layout manager in four groups. A background thread started in the constructor polls the engine
 * every 100 ms and marshals each reading onto the UI thread, which updates the bar and raises a
 * one-time saturation warning. ConnectionStatusEvent reads router details from the
 * UISessionManager, so SetUISessionManager must be called before a connected event arrives.
 * FreeResources stops the polling thread.
 */
using System;
using System.Collections.Generic;
using System.Text;
using JALBERIO.CommPro.UI.Layout;
using DevComponents.DotNetBar;
using System.Windows.Forms;
using JALBERIO.FXCommProBacNet.UI.Application.Properties;
using JALBERIO.FXCommProBacNet.UI.Application.Logger;
using JALBERIO.FXCommProBacNet.UI.Application.Session;
using System.Threading;
using JALBERIO.FXCommProBacNet.UI.Application.Forms;
using JALBERIO.FXCommProBacNet.Engine;
using JALBERIO.FXCommProBacNet.Engine.Connection;

namespace JALBERIO.FXCommProBacNet.UI.Application
{
    public class StatusBarHandler
    {
        #region private attributes

        /// <summary>
        /// Occupancy reading that triggers the saturation warning; the bar text shows readings as
        /// percentages, so this is full scale.
        /// </summary>
        private const int WORKER_SATURATION_VALUE = 100;
        private const int WORKER_SATURATION_MAXVAL_HIST = 15;

        private LayoutManager _layoutManager;
        /// <summary>
        /// Every item added to the status bar, kept so items can be found again by their Name.
        /// </summary>
        private List<BaseItem> _statusBarBaseItems;
        private MainForm _mainForm;
        private UILoggerManager _logger;
        private UISessionManager _UISessionManager;
        private IEngineManager _engine;

        /// <summary>
        /// Set once a saturation warning has been shown; cleared when occupancy falls below 85, so
        /// the warning appears once per saturation episode.
        /// </summary>
        private bool _bMessageActive;
        /// <summary>
        /// Loop condition of the polling thread; set in _init and cleared when that thread is
        /// aborted.
        /// </summary>
        private bool _bUpdateNetCongestionBar;
        Thread _occupancyBarThread;
        #endregion

        #region constructor
        public StatusBarHandler(LayoutManager lM, UILoggerManager logger, IEngineManager engine, MainForm mainForm)
        {
            _layoutManager = lM;
            _mainForm = mainForm;
            _logger = logger;
            _engine = engine;
            _statusBarBaseItems = new List<BaseItem>();
            _init();
        }

        #endregion

        #region public attributes


        #endregion
        #region public methods
        /// <summary>
        /// For a connected event, the label gets the router IP and MS/TP network number from the
        /// session settings and the UDP port from the event, as in With
        /// Router:&lt;ip&gt;:&lt;port&gt;  MS/TP Network:&lt;n&gt;; a disconnected event passes an
        /// empty extra text.
        /// </summary>
        public void ConnectionStatusEvent(Object sender, ConnectionEventArgs eventArgs)
        {
            string additionalInfo = string.Empty;

            if (eventArgs.ConnectionStatus == true)
            {
                additionalInfo = "With Router:" +
                        _UISessionManager.NetworkInterfaceSettings.IPAddress.ToString() + ":" +
                        eventArgs.ConnectionParameters.UDPPort +
                        "  MS/TP Network:" + _UISessionManager.NetworkInterfaceSettings.NetworkNumber.ToString();
            }

            this._connectionEnable(eventArgs.ConnectionStatus, additionalInfo);
        }

        /// <summary>
        /// Aborting raises ThreadAbortException in the polling thread, whose handler clears the
        /// loop flag.
        /// </summary>
        public void FreeResources()
        {
            if (_occupancyBarThread.IsAlive)
            {
                _occupancyBarThread.Abort();
            }
        }

        public void SetUISessionManager(UISessionManager session)
        {
            _UISessionManager = session;
        }
        #endregion

        #region private methods
        /// <summary>
        /// Finds the connection label by the name it was given in _init. When enabled it gets a
        /// green icon and the connected text plus details; otherwise a red icon and the
        /// not-connected text. The tooltip always matches the text.
        /// </summary>
        private void _connectionEnable(Boolean enable, string additionalInfo)
        {
            BaseItem connectionStatusBaseItem = _getStatusBarControlByKey(StatusBarPanel.eConnectionIconPanel.ToString());

            if (connectionStatusBaseItem is LabelItem)
            {
                ((LabelItem)connectionStatusBaseItem).Icon = enable ? Resources.Ball_Green : Resources.Ball_Red;
                string key = "STATUS_NOTCONNECTED";
                string text = BACnetResourcesManager.Instance().GetString(key);
                if (enable)
                {
                    text = BACnetResourcesManager.Instance().GetString("STATUS_CONNECTED") + " " + additionalInfo;
                }
                ((LabelItem)connectionStatusBaseItem).Text = text;
                ((LabelItem)connectionStatusBaseItem).Tooltip = text;
            }




        }

        /// <summary>
        /// Adds four groups to the layout manager, in order and with widths 40, 15, 15 and 65: the
        /// logger list with its buttons, an empty group, the occupancy label with its progress bar,
        /// and the connection label. Each item also gets its own percentage within its group, for
        /// example 95 for the logger list.
        /// </summary>
        private void _init()
        {
            List<KeyValuePair<BaseItem, eDimension>> StatusBarControlsList = new List<KeyValuePair<BaseItem, eDimension>>();
            LabelItem LoggerLabelItem = new LabelItem(StatusBarPanel.eLoggerPanel.ToString(), "Logger");
            LoggerLabelItem.Text = "";
            ComboBoxItem Messages = new ComboBoxItem("cmbLogger", "");
            Messages.Name = "cmbLogger";
            // The logger writes its messages into this combo box.
            _logger.SetControlReference(Messages);
            StatusBarControlsList.Add(new KeyValuePair<BaseItem, eDimension>(Messages, eDimension.Percentage_95));

            ButtonItem btnSave = new ButtonItem();
            btnSave.Image = Resources.save;
            btnSave.Click += new System.EventHandler(this.btnSave_Click);
            StatusBarControlsList.Add(new KeyValuePair<BaseItem, eDimension>(btnSave, eDimension.Percentage__5));

            ButtonItem btnClear = new ButtonItem();
            btnClear.Image = Resources.trash;
            btnClear.Click += new System.EventHandler(this.btnClear_Click);
            StatusBarControlsList.Add(new KeyValuePair<BaseItem, eDimension>(btnClear, eDimension.Percentage__5));

            _AddStatusBarToLayoutManager(StatusBarControlsList, eDimension.Percentage_40);


            StatusBarControlsList = new List<KeyValuePair<BaseItem, eDimension>>();
            _AddStatusBarToLayoutManager(StatusBarControlsList, eDimension.Percentage_15);


            StatusBarControlsList = new List<KeyValuePair<BaseItem, eDimension>>();
            LabelItem lbWorkerReadName = new LabelItem("lbWorkerPbarName", BACnetResourcesManager.Instance().GetTextFromKey(eLocalization.KEY_OCCUPANCY));
            lbWorkerReadName.Width = 150;
            lbWorkerReadName.Name = "lbWorkerPbarName";
            lbWorkerReadName.PaddingLeft = 10;
            lbWorkerReadName.PaddingRight = 10;
            StatusBarControlsList.Add(new KeyValuePair<BaseItem, eDimension>(lbWorkerReadName, eDimension.Percentage_40));

            ProgressBarItem pbReadWork = new ProgressBarItem();
            pbReadWork.Name = "wpbStatus";
            pbReadWork.Step = 1;
            pbReadWork.TextVisible = true;
            StatusBarControlsList.Add(new KeyValuePair<BaseItem, eDimension>(pbReadWork, eDimension.Percentage_60));

            _AddStatusBarToLayoutManager(StatusBarControlsList, eDimension.Percentage_15);

            StatusBarControlsList = new List<KeyValuePair<BaseItem, eDimension>>();
            LabelItem lbStatus = new LabelItem(StatusBarPanel.eConnectionIconPanel.ToString(), BACnetResourcesManager.Instance().GetString("STATUS_NOTCONNECTED"));
            lbStatus.PaddingLeft = 5;
            lbStatus.PaddingRight = 5;
            lbStatus.Icon = Resources.Ball_Red;
            lbStatus.Text = BACnetResourcesManager.Instance().GetString("STATUS_NOTCONNECTED");
            StatusBarControlsList.Add(new KeyValuePair<BaseItem, eDimension>(lbStatus, eDimension.Percentage_50));

            _AddStatusBarToLayoutManager(StatusBarControlsList, eDimension.Percentage_65);

            _bUpdateNetCongestionBar = true;
            // The polling thread starts only after every item is registered, so its lookup of the
            // progress bar by name can find it.
            _occupancyBarThread = new Thread(this._updateEngineOccupancyBar);
            _occupancyBarThread.Start();
        }

        private void _AddStatusBarToLayoutManager(List<KeyValuePair<BaseItem, eDimension>> StatusBarControlsList, eDimension StatusBarDimension)
        {
            for (int i = 0; i < StatusBarControlsList.Count; i++)
            {
                _statusBarBaseItems.Add(StatusBarControlsList[i].Key);
            }
            _layoutManager.AddStatusBar(StatusBarControlsList, StatusBarDimension);
        }

        /// <summary>
        /// Linear scan by Name; with duplicate names the last match wins, and null is returned when
        /// none matches, which callers handle through their type checks.
        /// </summary>
        private BaseItem _getStatusBarControlByKey(string Key)
        {
            BaseItem statusBarControlReturn = null;
            for (int i = 0; i < _statusBarBaseItems.Count; i++)
            {
                if (_statusBarBaseItems[i].Name == Key)
                {
                    statusBarControlReturn = _statusBarBaseItems[i];
                }
            }
            return statusBarControlReturn;
        }

        /// <summary>
        /// Polls every 100 ms, reading occupancy while connected and zero otherwise; each value
        /// goes through SetWorkerBarValue, which blocks this thread until the UI thread has handled
        /// it.
        /// </summary>
        private void _updateEngineOccupancyBar()
        {
            try
            {
                while (_bUpdateNetCongestionBar)
                {
                    Thread.Sleep(100);

                    if (_engine.ConnectionManager.IsConnected())
                    {
                        SetWorkerBarValue(_engine.NetworkOccupancy());
                    }
                    else
                    {
                        SetWorkerBarValue(0);
                    }
                }
            }
            catch (ThreadAbortException)
            {
                // Clearing the flag ends the loop; the abort exception is raised again
                // automatically at the end of this block, so the thread ends.
                _bUpdateNetCongestionBar = false;
            }
        }

        private delegate void SetWorkerBarValueCallback(int val);

        /// <summary>
        /// When called from the worker thread, it re-enters itself on the UI thread through Invoke.
        /// The bar and its text take a fresh NetworkOccupancy reading, while val only decides the
        /// warning.
        /// </summary>
        private void SetWorkerBarValue(int val)
        {
            if (_mainForm.InvokeRequired)
            {
                SetWorkerBarValueCallback d = new SetWorkerBarValueCallback(this.SetWorkerBarValue);
                _mainForm.Invoke(d, new object[] { val });
            }
            else
            {
                BaseItem baseItem = _getStatusBarControlByKey("wpbStatus");

                if (baseItem is ProgressBarItem)
                {
                    ((ProgressBarItem)baseItem).Value = _engine.NetworkOccupancy();
                    ((ProgressBarItem)baseItem).Text = _engine.NetworkOccupancy() + "%";
                }

                // The warning dialog is modal on the UI thread, so the worker's Invoke waits and
                // polling pauses until it is closed. Example: readings 100, 90, 100 show one
                // warning, while 100, 84, 100 show two.
                if (!_bMessageActive && val == WORKER_SATURATION_VALUE)
                {
                    _bMessageActive = true;
                    MessageBox.Show(BACnetResourcesManager.Instance().GetTextFromKey(eLocalization.KEY_NETWORK_SATURATED), BACnetResourcesManager.Instance().GetTextFromKey(eLocalization.KEY_WARNING), MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    return;
                }
                else if (val < 85)
                {
                    _bMessageActive = false;
                }

                _bUpdateNetCongestionBar = true;
            }
        }

        private void btnClear_Click(Object sender, System.EventArgs e)
        {
            _logger.ClearLogger();
        }

        private void btnSave_Click(Object sender, System.EventArgs e)
        {
            _logger.UISaveLoggerContent();
        }


        #endregion
    }
}
