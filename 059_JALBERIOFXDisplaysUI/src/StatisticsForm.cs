/*
 * Dialog that lists the application's statistics in a details ListView. The constructor only
 * stores the application, so SetContents must be called before the list shows anything.
 */
using System;
using System.Windows.Forms;
using JALBERIO.Common.Displays;

namespace JALBERIO.FX.Displays.UI
{
    /// <summary>
    /// Shows the application and memory statistics of the display application.
    /// </summary>
    internal partial class StatisticsForm : Form
    {
        private IDisplayApplication mApplication;

        public StatisticsForm(IDisplayApplication application)
        {
            InitializeComponent();
            mApplication = application;
        }

        public void SetContents()
        {
            // Clearing first lets SetContents be called again without duplicating rows.
            // Application statistics are added before Memory ones, and each row holds category,
            // name, value, max and percentage in column order.
            lvStatistics.Items.Clear();
            foreach (StatisticType type in new StatisticType[] { StatisticType.Application, StatisticType.Memory })
            {
                foreach (IStatisticInfo info in mApplication.GetStatisticInfos(type))
                {
                    ListViewItem item = new ListViewItem(info.Category);
                    item.SubItems.Add(info.Name);
                    item.SubItems.Add(info.Value);
                    item.SubItems.Add(info.MaxValue);
                    item.SubItems.Add(info.Percentage);
                    lvStatistics.Items.Add(item);
                }
            }
        }
    }
}
