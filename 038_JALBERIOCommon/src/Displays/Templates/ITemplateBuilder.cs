namespace JALBERIO.Common.Displays.Templates
{
    /// <summary>
    /// Template engine interface
    /// </summary>
    public interface ITemplateBuilder : IBuilder
    {
        /// <summary>
        /// Build and return a new template object containing the passed info
        /// </summary>
        /// <param name="name">template name</param>
        /// <param name="description">Template description</param>
        /// <param name="sourceFile">absolute path of application file containing the template</param>
        /// <returns>The instantiated template</returns>
        IDisplayApplicationTemplate BuildTemplate(string name, string description, string sourceFile);
    }
}
