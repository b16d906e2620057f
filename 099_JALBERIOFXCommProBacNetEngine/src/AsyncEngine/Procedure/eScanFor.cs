/*
 * Internal enum that picks which device roles a scan targets: masters, slaves or both.
 */
using JALBERIO.FXCommProBacNet.Engine.Object;

namespace JALBERIO.FXCommProBacNet.Engine.AsyncEngine.Procedure
{
    //-----
    enum eScanFor
    //-----
    {
        Master = 0,
        Slave = 1,
        Both = 3
    }
}
