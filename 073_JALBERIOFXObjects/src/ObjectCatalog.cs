/*
 * Groups object templates by category. An ObjectCatalog owns one ObjectCategories list, and each
 * ObjectCategory has a name and a mutable list of UIObjectTemplate.
 */
using System.Collections.Generic;

namespace JALBERIO.FX.Objects
{
    public class ObjectCategory
    {
        private List<UIObjectTemplate> moTemplates = null;
        // Variable specifying the name of the category
        private string msCategory = null;

        public ObjectCategory(string CatName)
        {
            msCategory = CatName;
            moTemplates = new List<UIObjectTemplate>();
        }
        public List<UIObjectTemplate> Templates
        {
            get { return moTemplates; }
        }
        public string CategoryName
        {
            get { return msCategory; }
        }
    }

    public class ObjectCategories : List<ObjectCategory>
    {
        public ObjectCategory this[string name]
        {
            // Returns the first category whose name matches exactly and case sensitively, or null
            // when none does; nothing prevents two categories with the same name.
            get { return this.Find(o => o.CategoryName == name); }
        }
    }

    public class ObjectCatalog
    {
        ObjectCategories moObjectCatecory;

        public ObjectCatalog()
        {
            moObjectCatecory = new ObjectCategories();
        }

        public ObjectCategories Categories
        {
            get { return moObjectCatecory; }
        }
    }
}
