/*
 * Declares the handler signature that receives a sender and a VMAPBarEventArgs.
 */
namespace JALBERIO.CommPro.VMA
{
    public delegate void VMAPBarHandler(object sender, VMAPBarEventArgs pbea);
}
