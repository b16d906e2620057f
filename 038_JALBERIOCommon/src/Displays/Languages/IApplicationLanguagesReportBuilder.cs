/*
 * A builder that saves the languages of a display application to a report file and loads them back
 * from one.
 */
namespace JALBERIO.Common.Displays.Languages
{
    public interface IApplicationLanguagesReportBuilder : IBuilder
    {
        void SaveLanguagesReport( IDisplayApplication displayAppl, string filename );
        void LoadLanguagesReport( IDisplayApplication displayAppl, string filename );
    }
}
