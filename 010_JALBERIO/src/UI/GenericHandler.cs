/*
 * Untyped event handler taking any sender and any argument object.
 */
namespace JALBERIO.UI
{
    public delegate void GenericHandler(object sender, object args);
}
