/*
 * Represents a catalogue category backed by a folder. Its name comes from the folder name, and its
 * applications are built from the folder path and the shared skin collection. It has no
 * subcategories or colour.
 */
using System;
using System.IO;

namespace JALBERIO.Catalogue.FS
{
    class Category : ICategory
    {
        const string	STR_CAT_PREFIX	= "cat_";

        string name;

        IApplicationIDs applications;        

        public Category ( string	path,
                          Catalogue.SkinCollection skins )
        {
            // Replace strips every occurrence of the prefix, not only a leading one; for example,
            // the folder cat_Tools gives the name Tools.
            name = Path.GetFileName(path).Replace(STR_CAT_PREFIX, "");

            applications = new Applications ( this, path, skins );


        }


        #region ICategory Members

        public IApplicationIDs Applications
        {
            get { return applications; }
        }

        public ICategories SubCategories
        {
            get { return null; }
        }

        #endregion

        #region IBaseObject Members

        public string Name
        {
            get { return name; }
        }

        #endregion

        #region IObjWithColor Members

        public IColor GetColor(EUsage usage)
        {
            return null;
        }

        #endregion

    }
}
