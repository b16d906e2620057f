/*
 * Holds display data for an object template: name, category, description, software ID and icon
 * come from the constructor, while Key and UserName start null until set.
 */
using JALBERIO.Common.Objects;
using System.Drawing;


namespace JALBERIO.FX.Objects
{
    public class UIObjectTemplate : IBaseObject
    {
        string msSwID;
        string msCategory;
        string msDescription;
        string msUsername;
        string msName;
        Icon moIcon;
        string msKey;

        public UIObjectTemplate(string name, string category, string description, string id, Icon icon)
        {
            msName = name;
            msDescription = description;
            moIcon = icon;
            msSwID = id;
            msCategory = category;
        }

        #region IDisplayable Members

        /// <summary>
        /// Software ID has no setter, so it is fixed at construction.
        /// </summary>
        public string swId
        {
            get { return msSwID; }
        }

        public string Category
        {
            get { return msCategory; }
        }

        /// <summary>
        /// Description is settable, unlike the name and category.
        /// </summary>
        public string Description
        {
            get { return msDescription; }
            set { msDescription = value; }
        }

        public string Key
        {
            get { return msKey; }
            set { msKey = value; }
        }




        public string Name
        {
            get { return msName; }
        }

        public string UserName
        {
            get { return msUsername; }
            set { msUsername = value; }
        }

        #endregion
    }
}
