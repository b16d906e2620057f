/*
 * Represents a skin stored in a folder, deriving its name, media list and icon from that folder
 * path, while the owning category and model are passed in by the caller. Several ISkin members
 * return null or fixed placeholder text rather than data read from the folder.
 */
using System.Drawing;
using System.IO;

namespace JALBERIO.Catalogue.FS
{
    class Skin : ISkin 
    {
        const string    APPL_ICO_FILE_EXT   = ".ico";

        string name;
        string path;
        string model;
        Medias medias;
        ICategory categ;


        public Skin ( ICategory categ, 
                      string path,
                      Catalogue.SkinCollection skins,
                      string model )
        {
            this.path = path;
            name = Path.GetFileName(path);
            // The media list receives this skin, its folder path and the shared skin collection.
            medias = new Medias(this, path, skins );
            this.categ = categ;
            this.model = model;
        }


        #region ISkin Members

        public IProfiles Profiles
        { get { return null; } }

        public IApplicationIDs AppIDs
        { get { return null; } }

        public string Description
        {  get { return "Descr"; } }

        public IMedias Medias
        { get { return medias; } }

        public string DocumentationFile
        {
            get
            {
                // A PDF documentation file takes priority over a Word one, and only the first
                // media of the chosen subtype is returned; null means neither subtype has any
                // entries.
                IMedias mediaDocs = Medias[EMediaSubType.PDF_DOCUMENTATION];
                if (mediaDocs != null && mediaDocs.Count > 0)
                    return mediaDocs[0].FullPath;
                else
                {
                    mediaDocs = Medias[EMediaSubType.WORD_DOCUMENTATION];
                    if (mediaDocs != null && mediaDocs.Count > 0)
                        return mediaDocs[0].FullPath;
                    else return null;
                }
            }
        }

        public Image Image
        { get { return null; }}
        
        public Image Icon
        {
            get
            {
                // The icon must be named after the folder itself; for example, a skin folder
                // Skins/Player is expected to hold Skins/Player/Player.ico, otherwise null is
                // returned.
                string iconPath = Path.Combine(path, 
                                               Path.GetFileName(path) + APPL_ICO_FILE_EXT);
                if (File.Exists(iconPath))
                {
                    // A new Bitmap is created on every read of this property.
                    Image img = new Bitmap(iconPath);
                    return img;
                }
                else return null;
            }
        
        }

        
        /// <summary>
        /// The serial depends on the object's hash code, so it is not derived from the skin's
        /// folder or content.
        /// </summary>
        public string Serial
        { get { return "Serial " + GetHashCode ().ToString(); } }

        public string Culture
        { get { return null; } }

        public string Author
        { get { return "Sample Author"; } }

        public IDevices Devices
        { get { return null; } }

        #endregion

        #region IBaseObject Members

        public string Name
        { get { return name; } }

        #endregion


        public string Revision
        { get { return "Revision"; } }
             

        #region ISkin Members


        public EProtocol Protocol
        {
            get { return EProtocol.Unknown; }
        }

        

        #endregion

        #region IObjWithParentCategory Members

        public ICategory Category
        {
            get { return categ; }
        }

        #endregion


        public string        Model
        { get { return model; } }
    }
}
