using System.Collections.Generic;

namespace JALBERIO.UI.Forms
{
    /// <summary>
    /// Gives the OpenTemplateDialog its templates: the default ones, or the ones found in a folder.
    /// </summary>
    public interface ITemplateProvider
    {
        IEnumerable<ITemplate> GetAvailableTemplates();

        IEnumerable<ITemplate> GetAvailableTemplates(string path);
    }
}
