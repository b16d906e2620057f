/*
 * Supplies images for BACnet object types and status flags by delegating to the shared
 * ImageListBuilder, reached through one lazily created instance. Object and state images pass
 * straight through, while StatusImage turns a flag string into a single status icon, with the
 * first set flag winning and Normal as the fallback.
 */
using System;
using System.Drawing;

using JALBERIO.FXCommProBacNet.UI.Application.Graphics;
using System.Windows.Forms;
using JALBERIO.BACnet.Core;

namespace JALBERIO.FXCommProBacNet.UI.Application.Watch
{
    internal class DeviceObjectImageList
    {
        /// <summary>
        /// Created on the first Instance call and reused afterwards; the constructor is private, so
        /// Instance is the only way to obtain the object.
        /// </summary>
        private static DeviceObjectImageList _instance;

        private ImageListBuilder _imageBuilder;

        private    DeviceObjectImageList()
        {
            _imageBuilder = ImageListBuilder.Instance();
        }

        public static DeviceObjectImageList Instance()
        {
            if (_instance == null)
            {
                _instance = new DeviceObjectImageList();
            }
            return _instance;
        }

        public Image GetObjectImage(eBACnetObjectTypes ObjectType)
        {
            return _imageBuilder.GetObjectImage(ObjectType);
        }

        public Image GetStateImage(ImageListBuilder.eStatusIconKey Key)
        {
            return _imageBuilder.GetStateImage(Key);
        }

        /// <summary>
        /// Reads statusFlags one character per flag, left to right; for "0100" index 0 is 0 and
        /// index 1 is 1, so the Fault icon is returned. An empty string yields Normal.
        /// </summary>
        public Image StatusImage(string statusFlags)
        {
            Image img = null;
            bool foundIconFlag = false;

              for (int i = 0; i < statusFlags.Length; i++)
              {
                 
                    
                  string flag = statusFlags.Substring(i, 1);
                    try
                   {
                    // A character that is not a digit makes Convert.ToInt32 throw; the catch stops
                    // the scan and, with no flag found, Normal is used.
                    int iFlag = Convert.ToInt32(flag);
                    if (iFlag == 1)
                     {
                        foundIconFlag = true;
                        img = _imageBuilder.GetStateImage(_getIconKeyByIndx(i));
                        break;
                    }
                }
                   catch
               {
                        break;
                  }
                  
              }

            if (!foundIconFlag)
            {
                img = _imageBuilder.GetStateImage(ImageListBuilder.eStatusIconKey.Normal);
            }
            return img;
        }

        /// <summary>
        /// Positions past 3 keep the Normal default.
        /// </summary>
        private ImageListBuilder.eStatusIconKey _getIconKeyByIndx(int indx)
        {
            ImageListBuilder.eStatusIconKey key = ImageListBuilder.eStatusIconKey.Normal;
                switch (indx)
                {
                    case 0: //In Alarm
                        key = ImageListBuilder.eStatusIconKey.InAlarm;
                        break;
                    case 1: //Fault
                        key = ImageListBuilder.eStatusIconKey.Fault;
                        break;
                    case 2: //Overridden
                        key = ImageListBuilder.eStatusIconKey.Overridden;
                        break;
                    case 3: //Out Of Service
                         key = ImageListBuilder.eStatusIconKey.OutOfService;
                         break;
                }

                return key;
        }
    }
}
