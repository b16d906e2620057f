/*
 * COM-visible result shapes handed back by the express loader: a plain status, the application
 * file written by the wizard, the metadata of a new template, and the wizard preferences. Status
 * is read-only on IExpressResult and ICreateAppTemplateResult but settable on the other two, which
 * are filled in after construction.
 */
using System.Runtime.InteropServices;

namespace JALBERIO.FX.Interop.ExpressPlusLoader
{
    /// <summary>
    /// Status of an express operation: 0 completed, 1 cancelled by the user, 2 error.
    /// </summary>
    [ComVisible(true)]
    public interface IExpressResult
    {
        int Status { get; }
    }

    [ComVisible(true)]
    public interface IAppFromTemplateResult
    {
        int Status { get; set; }
        string ApplicationFile { get; set; }
    }

    [ComVisible(true)]
    public interface ICreateAppTemplateResult
    {
        int Status { get; }
        string Name { get; }
        string Category { get; }
        string Model { get; }
        string Author { get; }
        string Revision { get; }
        string Description { get; }
    }

    [ComVisible(true)]
    public interface IAppWizardsPreferencesResult
    {
        int Status { get; set; }
        string OutputPath { get; set; }
        int RequiredProtocolSupportFile { get; set; }
        bool RequiredProtocolDocumentation { get; set; }
        bool RequiredHwIODocumentation { get; set; }
        bool RequiredCompleteDocumentation { get; set; }
    }
}
