/*
 * Abstract pair: a factory creates a synchronizer, whose Synchronize call yields a stream.
 */
using System.IO;

namespace JALBERIO.CommPro.Device.Application
{
    public abstract class Synchronizer
    {
        public abstract System.IO.Stream Synchronize();
    }

    public abstract class SynchronizerFactory
    {
        public abstract Synchronizer createInstance();
    }
}
