/*
 * Carries the data of a folder, page or point command from the explorer to its handlers. The
 * constructor sets the source folder, page, point or application, each for its own kind of
 * command, and fields it does not set stay null. Target folder, page and point are set later
 * through the Set methods, and HostingPage can only be set from inside this assembly. EventMessage
 * is the one value any holder may change after construction.
 */
using System;
using JALBERIO.Common.Displays.Folders;
using JALBERIO.Common.Displays.Pages;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Items;
using JALBERIO.Common.Events;
using JALBERIO.Common.Displays.Points;

namespace JALBERIO.FX.Displays.UI.Controls
{
    public class FolderPageEventArgs : CommandEventArgs
    {
        private IFolder mFolder;
        private IPage   mPage;
        private IFolder mTargetFolder;
        private IPage   mTargetPage;

        private IPoint  mPoint;
        private IPoint  mTargetPoint;

        private IPage mHostingPage = null;
       
        private String mNewItemName = null;
        private String mMsg = "";

        /// <summary>
        /// Only the command type is stored, so every item property returns null.
        /// </summary>
        public FolderPageEventArgs(CommandType commandType)
            : base(commandType)
        { }

        public FolderPageEventArgs(CommandType commandType, IPoint point)
            : base(commandType)
        {
            mPoint = point;
        }

        /// <summary>
        /// Chains to the four-argument constructor with a null new item name.
        /// </summary>
        public FolderPageEventArgs(CommandType commandType, IFolder folder, IPage page)
            : this (commandType, folder, page, null)
        { }

        /// <summary>
        /// The point and all the target fields are not set here and stay null.
        /// </summary>
        public FolderPageEventArgs(CommandType commandType, IFolder folder, IPage page, String newItemName)
            : base(commandType)
        {
            mPage       = page;
            mFolder     = folder;
            mNewItemName = newItemName;
            mMsg        = "";
        }

        /// <summary>
        /// The application goes to the base class, and the folder, page and point stay null.
        /// </summary>
        public FolderPageEventArgs(CommandType commandType, IDisplayApplication application)
            : base(commandType, application)
        {           
        }

        /// <summary>
        /// Set after construction, because a move or copy target is only known once the command's
        /// destination is chosen.
        /// </summary>
        public void SetTargetFolder(IFolder targetFolder)
        {
            mTargetFolder = targetFolder;
        }

        public void SetTargetPage(IPage targetPage)
        {
            mTargetPage = targetPage;
        }

        public IFolder Folder
        { 
            get { return mFolder;} 
        }

        public IPage Page
        { 
            get { return mPage; }
        }

        public IPoint Point
        {
            get { return mPoint; }
        }

        public IFolder TargetFolder
        {
            get { return mTargetFolder; }
        }

        public IPage TargetPage
        {
            get { return mTargetPage; }
        }

        /// <summary>
        /// Handlers may overwrite this value, so the last one to set it decides what the caller
        /// reads.
        /// </summary>
        public String EventMessage
        { 
            get { return mMsg;}
            set { mMsg = value; }
        }

        public void SetTargetPoint(IPoint targetPoint)
        {
            mTargetPoint = targetPoint;
        }

        public IPoint TargetPoint
        {
            get { return mTargetPoint; }
        }

        public IPage HostingPage
        {
            get { return mHostingPage; }
            // Only code in this assembly can set this value, so outside handlers can read the
            // hosting page but not replace it.
            internal set { mHostingPage = value; }
        }

        public String NewItemName
        {
            get { return mNewItemName; }
        }
    }
}
