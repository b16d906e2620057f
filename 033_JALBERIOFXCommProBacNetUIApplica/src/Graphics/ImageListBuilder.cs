/*
 * Supplies 16x16 icons for a Windows Forms UI from the application's resources. It holds two image
 * lists. One holds BACnet object-type icons keyed by each type's integer value written as a
 * string, plus the extra keys "CP" and "Root". The other holds status icons looked up by position.
 * Instance() hands out one shared builder, and its constructor fills the object list.
 * GetTotalObjectImageList and GetStateImage rebuild their list on every call, while GetObjectImage
 * reads whatever object list was built last.
 */
using System.Drawing;
using System.Windows.Forms;
using JALBERIO.BACnet.Core;
using JALBERIO.FXCommProBacNet.UI.Application.Properties;

namespace JALBERIO.FXCommProBacNet.UI.Application.Graphics
{
    public class ImageListBuilder
    {
        /// <summary>
        /// Each value is a position in the status list, so the order of the Add calls in
        /// _getStatesImageList must match these numbers. For example, InAlarm = 2 selects the third
        /// image added, Caution.
        /// </summary>
        public enum eStatusIconKey : int
        {
            Normal = 0,
            NotOperational = 1,
            InAlarm = 2,
            Fault = 3,
            Overridden = 4,
            OutOfService = 5,

            // Event Enrollment Icons
            EE_Normal = 6,
            EE_OffNormal = 7,
            EE_LifeSafety = 8,
            EE_OutOfLimit = 9
        }

        #region Fields
        private const string kRunningKey = "_RUNNING";
        private const string kApplessKey = "_APPLESS";
        private const string kOfflineKey = "_OFFLINE_";

        #endregion

        #region Constructors
        /// <summary>
        /// Building the object list here lets GetObjectImage work right after Instance() returns,
        /// without a prior call to GetTotalObjectImageList.
        /// </summary>
        protected ImageListBuilder()
        {
            this._LoadObjectImages();
        }
        #endregion

        #region Static Members
        /// <summary>
        /// The builder is created on the first call, and every later call returns that same object.
        /// </summary>
        public static ImageListBuilder Instance()
        {
            if (_instance == null)
            {
                _instance = new ImageListBuilder();
            }
            return _instance;
        }
        #endregion

        #region Instance Members
        /// <summary>
        /// The list is reloaded before it is returned, so each call puts a new ImageList in
        /// _objectImageList. Lists returned by earlier calls stay separate objects.
        /// </summary>
        public ImageList GetTotalObjectImageList()
        {
            this._LoadObjectImages();
            return _objectImageList;
        }

        public Image GetObjectImage(eBACnetObjectTypes ObjectType)
        {
            // The lookup key is the enum's integer value as a decimal string, which matches the
            // keys used in _LoadObjectImages. For a type that was never added, IndexOfKey returns
            // -1 and the indexer then throws ArgumentOutOfRangeException.
            return _objectImageList.Images[_objectImageList.Images.IndexOfKey(((int)ObjectType).ToString())];
        }

        public Image GetStateImage(eStatusIconKey Key)
        {
            // The returned list is ignored here. The call is made for its side effect of assigning
            // a freshly built list to _ilObjectStates.
            this._getStatesImageList();

            // The enum value is used directly as the index. For example, EE_OutOfLimit = 9 gives
            // the tenth image added, FlagBlue.
            Image retval = _ilObjectStates.Images[(int)Key];

            return retval;
        }

        private ImageList _getStatesImageList()
        {
            // A new list is built on each call, and the ten Add calls below fill positions 0
            // through 9 in order.
            this._ilObjectStates = new ImageList();
            this._ilObjectStates.ImageSize = new Size(16, 16);
            this._ilObjectStates.Images.Add(global::JALBERIO.FXCommProBacNet.UI.Application.Properties.Resources.Ball_Green);
            this._ilObjectStates.Images.Add(global::JALBERIO.FXCommProBacNet.UI.Application.Properties.Resources.Ball_Red);
            this._ilObjectStates.Images.Add(global::JALBERIO.FXCommProBacNet.UI.Application.Properties.Resources.Caution);
            this._ilObjectStates.Images.Add(global::JALBERIO.FXCommProBacNet.UI.Application.Properties.Resources.Warning);
            this._ilObjectStates.Images.Add(global::JALBERIO.FXCommProBacNet.UI.Application.Properties.Resources.Manual_Override);
            this._ilObjectStates.Images.Add(global::JALBERIO.FXCommProBacNet.UI.Application.Properties.Resources.Out_Of_Service);

            // Event Enrollment Icons
            this._ilObjectStates.Images.Add(global::JALBERIO.FXCommProBacNet.UI.Application.Properties.Resources.FlagGreen);
            this._ilObjectStates.Images.Add(global::JALBERIO.FXCommProBacNet.UI.Application.Properties.Resources.FlagYellow);
            this._ilObjectStates.Images.Add(global::JALBERIO.FXCommProBacNet.UI.Application.Properties.Resources.FlagRed);
            this._ilObjectStates.Images.Add(global::JALBERIO.FXCommProBacNet.UI.Application.Properties.Resources.FlagBlue);

            return this._ilObjectStates;
        }

        private void _LoadObjectImages()
        {
            this._objectImageList = new ImageList();
            this._objectImageList.ImageSize = new Size(16, 16);

            // Analog Objects
            _objectImageList.Images.Add(((int)eBACnetObjectTypes.AI).ToString(), global::JALBERIO.FXCommProBacNet.UI.Application.Properties.Resources.AI);
            _objectImageList.Images.Add(((int)eBACnetObjectTypes.AO).ToString(), global::JALBERIO.FXCommProBacNet.UI.Application.Properties.Resources.AO);
            _objectImageList.Images.Add(((int)eBACnetObjectTypes.AV).ToString(), global::JALBERIO.FXCommProBacNet.UI.Application.Properties.Resources.AV);

            // Binary Objects
            _objectImageList.Images.Add(((int)eBACnetObjectTypes.BI).ToString(), global::JALBERIO.FXCommProBacNet.UI.Application.Properties.Resources.BI);
            _objectImageList.Images.Add(((int)eBACnetObjectTypes.BO).ToString(), global::JALBERIO.FXCommProBacNet.UI.Application.Properties.Resources.BO);
            _objectImageList.Images.Add(((int)eBACnetObjectTypes.BV).ToString(), global::JALBERIO.FXCommProBacNet.UI.Application.Properties.Resources.BV);

            // Multistate Binary Object
            _objectImageList.Images.Add(((int)eBACnetObjectTypes.MSV).ToString(), global::JALBERIO.FXCommProBacNet.UI.Application.Properties.Resources.MSV);

            // Other Objects
            _objectImageList.Images.Add(((int)eBACnetObjectTypes.Calendar).ToString(), global::JALBERIO.FXCommProBacNet.UI.Application.Properties.Resources.calendar);
            _objectImageList.Images.Add(((int)eBACnetObjectTypes.Schedule).ToString(), global::JALBERIO.FXCommProBacNet.UI.Application.Properties.Resources.Schedule);
            // This key is a literal rather than an enum cast, so GetObjectImage finds this image
            // only for an object type whose integer value is 10.
            _objectImageList.Images.Add("10", global::JALBERIO.FXCommProBacNet.UI.Application.Properties.Resources.File);
            _objectImageList.Images.Add(((int)eBACnetObjectTypes.EventEnrollment).ToString(), global::JALBERIO.FXCommProBacNet.UI.Application.Properties.Resources.Event_Enrollment);
            _objectImageList.Images.Add(((int)eBACnetObjectTypes.NotificationClass).ToString(), global::JALBERIO.FXCommProBacNet.UI.Application.Properties.Resources.Event_Notification);
            _objectImageList.Images.Add(((int)eBACnetObjectTypes.Device).ToString(), global::JALBERIO.FXCommProBacNet.UI.Application.Properties.Resources.Device);

            // "CP" and "Root" are not numeric, so GetObjectImage can never reach them. They can
            // only be found by key in the list returned from GetTotalObjectImageList.
            _objectImageList.Images.Add("CP", global::JALBERIO.FXCommProBacNet.UI.Application.Properties.Resources.Custom_Point_tree);

            _objectImageList.Images.Add("Root", global::JALBERIO.FXCommProBacNet.UI.Application.Properties.Resources.Controller);
        }


        #endregion


        #region Fields
        /// <summary>
        /// This field is replaced by each call to _LoadObjectImages, which runs in the constructor
        /// and in GetTotalObjectImageList.
        /// </summary>
        private ImageList   _objectImageList;
        private ImageList _ilObjectStates;
        #endregion

        private static ImageListBuilder _instance = null;
    }
}
