using JALBERIO.Common;

namespace JALBERIO.FX.Displays.Interfaces
{
    /// <summary>
    /// Represents a builder that can be used for creating display templates.
    /// </summary>
    public interface ITemplateBuilder : IBuilder
    {
        /// <summary>
        /// Builds a template.
        /// </summary>
        /// <param name="name">Name of the template.</param>
        /// <param name="description">The description.</param>
        /// <param name="sourceFile">The source file.</param>
        IDisplayApplicationTemplate BuildTemplate(string name, string description, string sourceFile);
    }
}
