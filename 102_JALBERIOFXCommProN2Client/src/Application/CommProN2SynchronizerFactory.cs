/*
 * Stores an old APD stream, an update byte stream and a path string, and passes all three
 * unchanged to a new CommProN2Synchronizer each time createInstance is called.
 */
#region USING DIRECTIVES

using System;

using JALBERIO.CommPro.Device.Application;

#endregion

namespace JALBERIO.FXCommProN2.Client.Application
{
    public class CommProN2SynchronizerFactory : SynchronizerFactory
    {
        private byte[] apd;
        private byte[] byteStream;
        private String snvtPath;

        public CommProN2SynchronizerFactory(byte[] apdF, byte[] byteStreamF, String snvtP)
        {
            this.apd = apdF;
            this.byteStream = byteStreamF;
            this.snvtPath = snvtP;
        }

        /// <summary>
        /// Each call builds a separate synchronizer that holds the same array references kept here.
        /// </summary>
        public override Synchronizer createInstance()
        {
            CommProN2Synchronizer cpnSync = new CommProN2Synchronizer(apd, byteStream, snvtPath);

            return cpnSync;
        }
    }
}
