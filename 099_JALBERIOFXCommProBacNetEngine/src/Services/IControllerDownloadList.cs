/*
 * Groups controllers with one application file path; IServicesManager.DownloadApplication accepts
 * a list of these groups.
 */
using System;
using System.Collections.Generic;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;

namespace JALBERIO.FXCommProBacNet.Engine.Services
{
    public interface IControllerDownloadList
    {
        List<IController> Controllers
        {
            get;
        }

        String AppFilePath
        {
            get;
        }
    }
}
