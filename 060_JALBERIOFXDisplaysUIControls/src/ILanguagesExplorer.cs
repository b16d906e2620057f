using JALBERIO.Common.Displays;

namespace JALBERIO.FX.Displays.UI.Controls
{
    public interface ILanguagesExplorer : ITreeExplorer<IDisplayApplication, LanguageEventArgs>, IEditor, System.ComponentModel.ISupportInitialize
    {
    }
}
