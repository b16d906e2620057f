/*
 * Gives COM clients an instance class whose methods forward their arguments to the static show and
 * close calls on Splasher.
 */
using JALBERIO.FX.UI;
using System;
namespace JALBERIO.FX.UI
{
    [System.Runtime.InteropServices.ComVisible(true)]
    public class SplashInterop
    {
        public void LaunchSplash(String tool, String version, String copyright, String rigths)
        {
            // Always passes true for the automatic-close flag; callers that need to choose it use
            // Launch instead.
            Splasher.LaunchSplash(tool, version, copyright, rigths, true);
        }
        public void Launch(String tool, String version, String copyright, String rigths, Boolean automaticClose){
            Splasher.LaunchSplash(tool, version, copyright, rigths, automaticClose);
        }
        public void CloseSplash()
        {
            Splasher.CloseSplash();
        }
    }
}
