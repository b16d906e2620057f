/*
 * A property of a P2P object, with its value as text.
 */
namespace JALBERIO.FXCommProBacNet.Engine.P2P
{
    public interface IP2PPropertyInfo
    {
        int Id { get; }
        string Value { get; }
        IP2PObjectInfo ParentObject { get; }

        
    }
}
