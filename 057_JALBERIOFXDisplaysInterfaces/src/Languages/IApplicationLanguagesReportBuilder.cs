using JALBERIO.Common;

namespace JALBERIO.FX.Displays.Interfaces.Languages
{
    /// <summary>
    /// Represents an instance that can be used to save and load xml reports about application's langauges.
    /// </summary>
    public interface IApplicationLanguagesReportBuilder : IBuilder
    {
        /// <summary>
        /// Writes or reads the application's texts for all languages to or from an xml file.
        /// </summary>
        void SaveLanguagesReport(IDisplayApplication displayAppl, string filename);

        void LoadLanguagesReport(IDisplayApplication displayAppl, string filename);

    }
}
