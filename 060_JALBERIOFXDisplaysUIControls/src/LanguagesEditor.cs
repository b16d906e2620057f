using System;
using System.Windows.Forms;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Languages;

namespace JALBERIO.FX.Displays.UI.Controls
{
    /// <summary>
    /// Lists the languages of the application: id, description and which is the master.
    /// </summary>
    public partial class LanguagesEditor : UserControl, ILanguagesEditor
    {
        private IDisplayApplication mApplication;

        public LanguagesEditor()
        {
            InitializeComponent();
        }

        public void BeginInit()
        {
        }

        public void EndInit()
        {
        }

        public void SetContent(IDisplayApplication displayApplication, IApplicationLanguages languages)
        {
            mApplication = displayApplication;
            SetLanguages(languages);
        }

        public void SetLanguages(IApplicationLanguages languages)
        {
            lvLanguages.Items.Clear();
            if (languages == null) return;
            foreach (IApplicationLanguage language in languages)
            {
                ListViewItem item = new ListViewItem(language.LanguageID);
                item.SubItems.Add(language.Description);
                item.SubItems.Add(language.IsMaster ? "Master" : "");
                lvLanguages.Items.Add(item);
            }
        }
    }
}
