/*
 * Maps a 16-bit device family ID to a device-type name, then loads that type's state images from
 * the assembly's resource manager. The ID becomes a four-digit hex string. FFFF or zero maps to
 * "_3rd". Any other ID is looked up in an embedded XML family table, and an ID not found there
 * also falls back to "_3rd". CreateImageListOfFalmilyId fills a caller-owned ImageList with one
 * keyed image per state frame, and GetIndexOfImageState fills the list on a miss and then returns
 * an index. The GetDeviceImage overloads and GetDeviceImages load images straight from resources
 * on every call.
 */
using System;
using System.IO;
using System.Xml.XPath;
using System.Windows.Forms;
using System.Drawing;
using System.Resources;
using System.Reflection;
using System.Text;
using System.Threading;
using System.Globalization;
using JALBERIO.CommPro.UI.Properties;

namespace JALBERIO.CommPro.UI.Device
{
	public class DevicesImagesLoader : IDevicesImagesLoader
	{
        private Assembly _assembly;
        /// <summary>
        /// Set and closed within each DeviceType lookup that reaches the XML branch; it holds no
        /// state that later calls use.
        /// </summary>
        private Stream _xmlFXDevices;
        /// <summary>
        /// Captured once at construction, so a later change to the thread's UI culture does not
        /// affect lookups made by this instance.
        /// </summary>
        private CultureInfo _ci;

        public DevicesImagesLoader()
        {

            _assembly = Assembly.GetExecutingAssembly();
            _ci = Thread.CurrentThread.CurrentUICulture;
        }
        /// <summary>
        /// Keys are the type name, the state name and, for error and offline, a frame suffix, e.g.
        /// "x_eError_0" through "x_eError_4". The eAppLess key acts as a marker: once present, the
        /// whole set is assumed loaded and repeat calls add nothing.
        /// </summary>
        public virtual void CreateImageListOfFalmilyId(UInt16 familyID, ImageList myImageList)
        {

            string _devType = string.Empty;
            string _key = string.Empty;

            // Example: familyID 65535 gives "ffff", which uppercases to "FFFF", so _devType is
            // "_3rd".
            if (FamilyIDToString(familyID).ToUpper().Equals("FFFF") || familyID == 0)
                _devType = "_3rd";
            else
                _devType = DeviceType(familyID).ToLower();

            _key = _devType + "_" + eDevicesStates.eAppLess.ToString();
            if (!myImageList.Images.ContainsKey(_key))
            {
                myImageList.Images.Add(_key,
                                       LoadImage(_key));

                // With the frames below, each type adds twelve images: one appless, five error,
                // five offline, one running and one none.
                for (int i = 0; i <= 4; i++)
                {
                    _key = _devType + "_" + eDevicesStates.eError.ToString() + "_" + i.ToString();
                    myImageList.Images.Add(_key, LoadImage(_key));
                }
                for (int i = 0; i <= 4; i++)
                {
                    _key = _devType + "_" + eDevicesStates.eOffLine.ToString() + "_" + i.ToString();
                    myImageList.Images.Add(_key, LoadImage(_key));
                }
                _key = _devType + "_" + eDevicesStates.eRunning.ToString();
                myImageList.Images.Add(_key, LoadImage(_key));

                _key = _devType + "_" + eDevicesStates.eNone.ToString();
                myImageList.Images.Add(_key, LoadImage(_key));
            }
        }

        /// <summary>
        /// Keys for eAppLess, eRunning and eNone have no suffix; every other state is looked up by
        /// its frame 0. On a miss the full set is loaded and the key is looked up again, and
        /// IndexOfKey gives -1 if it is still absent.
        /// </summary>
        public int GetIndexOfImageState(UInt16 familyID, ImageList myImageList, eDevicesStates eState)
        {
            string _devType = string.Empty;
            string _key = string.Empty;
            int index = 0;

            if (FamilyIDToString(familyID).ToUpper().Equals("FFFF") || familyID == 0)
                _devType = "_3rd";
            else
                _devType = DeviceType(familyID).ToLower();

            switch (eState)
            {
                case eDevicesStates.eAppLess:
                case eDevicesStates.eRunning:
                case eDevicesStates.eNone:
                    _key = _devType + "_" + eState.ToString();
                    break;
                default:
                    _key = _devType + "_" + eState.ToString() + "_0";
                    break;
            }

            if (myImageList.Images.ContainsKey(_key))
                index = myImageList.Images.IndexOfKey(_key);
            else
            {
                CreateImageListOfFalmilyId(familyID, myImageList);
                index = myImageList.Images.IndexOfKey(_key);
            }
            return index;
        }

        /// <summary>
        /// Indexed states use frame 4 here, not frame 0 as in GetIndexOfImageState. Nothing is
        /// cached, so each call reads the resource again.
        /// </summary>
        public Image GetDeviceImage(UInt16 familyId, eDevicesStates eState)
        {
            Image tmpImg;
            string _devType = string.Empty;
            string _key = string.Empty;

            if (FamilyIDToString(familyId).ToUpper().Equals("FFFF") || familyId == 0)
                _devType = "_3rd";
            else
                _devType = DeviceType(familyId).ToLower();

            switch (eState)
            {
                case eDevicesStates.eAppLess:
                case eDevicesStates.eRunning:
                case eDevicesStates.eNone:
                    _key = _devType + "_" + eState.ToString();
                    break;
                default:
                    _key = _devType + "_" + eState.ToString() + "_4";
                    break;
            }
            tmpImg = LoadImage(_key);

            return tmpImg;
        }

        /// <summary>
        /// devName is used verbatim as the key prefix, with no lowercasing and no family lookup.
        /// </summary>
        public Image GetDeviceImage(string devName, eDevicesStates eState)
        {
            Image tmpImg;
            string _key = string.Empty;

            switch (eState)
            {
                case eDevicesStates.eAppLess:
                case eDevicesStates.eRunning:
                case eDevicesStates.eNone:
                    _key = devName + "_" + eState.ToString();
                    break;
                default:
                    _key = devName + "_" + eState.ToString() + "_4";
                    break;
            }
            tmpImg = LoadImage(_key);

            return tmpImg;
        }

        /// <summary>
        /// The returned list has no keys. For indexed states, frames are added 0 to 4, so each
        /// image's index equals its frame number.
        /// </summary>
        public ImageList GetDeviceImages(UInt16 familyId, eDevicesStates eState)
        {
            ImageList tmpImg = new ImageList();
            string _devType = string.Empty;
            string _key = string.Empty;

            if (FamilyIDToString(familyId).ToUpper().Equals("FFFF") || familyId == 0)
                _devType = "_3rd";
            else
                _devType = DeviceType(familyId).ToLower();

            switch (eState)
            {
                case eDevicesStates.eAppLess:
                case eDevicesStates.eRunning:
                case eDevicesStates.eNone:
                    _key = _devType + "_" + eState.ToString();
                    tmpImg.Images.Add(LoadImage(_key));
                    break;
                default:

                    for (int i = 0; i <= 4; i++)
                    {
                        _key = _devType + "_" + eState.ToString() + "_" + i.ToString();
                        tmpImg.Images.Add(LoadImage(_key));
                    }
                    break;
            }

            return tmpImg;
        }

        /// <summary>
        /// Any exception thrown while fetching the resource or casting it to Bitmap is rethrown
        /// wrapped with the resource name, for example when the object is not a Bitmap.
        /// </summary>
        protected Image LoadImage(string name)
        {
            Image img;

            object res = new object();

            try
            {
                res = Resources.ResourceManager.GetObject(name, _ci);

                img = (Bitmap)res;

            }
            catch (Exception ex)
            {
                throw new FileDeviceImageLoadProblemException("Problem with file: " + name, ex);
            }
            return img;
        }

        /// <summary>
        /// Parses the embedded XML on every call and compares each Family's ID text to "0x" plus
        /// the uppercase hex. For example, 258 gives "0102", which is matched against "0x0102". The
        /// match is an exact string comparison, so the XML IDs must use that case and padding.
        /// </summary>
        protected string DeviceType(UInt16 familyId)
        {
            string strDevType = string.Empty;
            string strFamilyId = FamilyIDToString(familyId);

            if (strFamilyId.ToUpper().Equals("FFFF") || familyId == 0)
                strDevType = "_3rd";
            else
            {
                _xmlFXDevices = _assembly.GetManifestResourceStream("JALBERIO.CommPro.UI.Device.FXDevices.xml");
                XPathDocument doc = new XPathDocument(_xmlFXDevices);
                XPathNavigator nav = doc.CreateNavigator();
                XPathNodeIterator nodes = nav.Select("/DeviceDB/Families/Family");

                while (nodes.MoveNext())
                {
                    nodes.Current.MoveToChild("ID", "");
                    if (nodes.Current.Value.Equals("0x" + strFamilyId.ToUpper()))
                    {
                        // Steps back from the ID node to its Family so the sibling NameFXDevice
                        // can be read.
                        nodes.Current.MoveToParent();
                        nodes.Current.MoveToChild("NameFXDevice", "");
                        strDevType = nodes.Current.Value;
                        break;
                    }
                }
                _xmlFXDevices.Close();

                // No Family matched, so the ID is treated like an unknown third-party device.
                if (strDevType == string.Empty)
                    strDevType = "_3rd";
            }
            return strDevType;
        }

        /// <summary>
        /// Builds lowercase hex from the high and low bytes, which is why callers uppercase the
        /// result before comparing. Example: 6661 / 256 = 26 gives "1a", and 6661 % 256 = 5 gives
        /// "5", padded to "05", so the result is "1a05".
        /// </summary>
        protected string FamilyIDToString(UInt16 familyID)
        {
            StringBuilder myFamilyIDStringBuilder = new StringBuilder();
            String hiWord = Convert.ToString(familyID / 256, 16);
            String loWord = Convert.ToString(familyID % 256, 16);
            myFamilyIDStringBuilder.AppendFormat("{0}{1}", hiWord.PadLeft(2, '0'), loWord.PadLeft(2, '0'));
            return myFamilyIDStringBuilder.ToString();
        }
	}
}
