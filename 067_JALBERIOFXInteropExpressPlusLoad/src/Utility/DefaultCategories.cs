/*
 * Loads the application model XML file and builds one Category for each ApplicationModels/Category
 * element, adding each Model element's Name to its Models in document order. A missing Name
 * attribute gives an empty string, and a file that cannot be loaded throws from the constructor.
 */
using System.Collections.Generic;
using System.Xml;

namespace JALBERIO.FX.Interop.ExpressPlusLoader.ApplicationSelector.Utility
{
    /// <summary>
    /// The categories and models a new template may take, read from the application model file
    /// (ApplicationModels/Category[@Name]/Model[@Name]).
    /// </summary>
    public class DefaultCategories : List<Category>
    {
        public DefaultCategories(string appModelXmlFile)
        {
            XmlDocument doc = new XmlDocument();
            doc.Load(appModelXmlFile);
            foreach (XmlElement catEl in doc.SelectNodes("ApplicationModels/Category"))
            {
                Category cat = new Category(catEl.GetAttribute("Name"));
                foreach (XmlElement modelEl in catEl.SelectNodes("Model"))
                {
                    cat.Models.Add(modelEl.GetAttribute("Name"));
                }
                Add(cat);
            }
        }

        /// <summary>
        /// Returns the first category whose name matches exactly, or null when none does.
        /// </summary>
        public Category GetCategory(string name)
        {
            return Find(c => c.Name == name);
        }
    }
}
