namespace JALBERIO.FXCommProBacNet.Engine.Services
{
    using System.Collections.Generic;
    using JALBERIO.FXCommProBacNet.Engine.ObjectModel;

    /// <summary>
    /// Class to return controller list and applicatioln file path for download.
    /// </summary>
    internal class ControllerDownloadList : IControllerDownloadList
    {
        /// <summary>
        /// Variable to keep the controller's list.
        /// </summary>
        private List<IController> _controllers;

        /// <summary>
        /// Variable to keep the path of the application.
        /// </summary>
        private string _appFilePath = string.Empty;

        /// <summary>
        /// Initializes a new instance of the ControllerDownloadList class.
        /// </summary>
        /// <param name="controllers">Collction of controller objects.</param>
        /// <param name="appFilePath">Path of the application.</param>
        public ControllerDownloadList(List<IController> controllers, string appFilePath)
        {
            // The list is stored by reference, not copied, so later changes by the caller to this
            // list show up in Controllers; null is stored as given.
            _controllers = controllers;
            // A null argument replaces the empty-string default, so AppFilePath can return null.
            _appFilePath = appFilePath;
        }

        /// <summary>
        /// Gets the controller list selected for download.
        /// </summary>
        public List<IController> Controllers
        {
            get
            {
                // Hands out the stored list itself, so callers can add or remove controllers in
                // place.
                return _controllers;
            }
        }

        /// <summary>
        /// Gets the application file.
        /// </summary>
        public string AppFilePath
        {
            get
            {
                return _appFilePath;
            }
        }
    }
}
