/*
 * Factory that keeps the APD bytes and the uploaded stream bytes given to its constructor. Every
 * createInstance call builds a new CommProApplicationSynchronizer and passes it the same two array
 * references.
 */
using JALBERIO.CommPro.Device.Application;

namespace JALBERIO.FXCommProBACnetApp.Client.Application
{
    //------------------------------------------------
    public class CommProApplicationSynchronizerFactory : SynchronizerFactory
    //------------------------------------------------
    {
        public CommProApplicationSynchronizerFactory(byte[] apdF, byte[] byteStreamF)
        {
            apd = apdF;
            byteStream = byteStreamF;
        }
        public override Synchronizer createInstance()
        {
            return new CommProApplicationSynchronizer(apd, byteStream);
        }

        byte[] apd, byteStream;
    }
}
