/*
 * An ordered, indexable list of IomInput objects with no extra behaviour.
 */
namespace JALBERIO.FX.Objects.Iom
{
    public class IomInputCollection: System.Collections.ObjectModel.Collection<IomInput>
    {
        public IomInputCollection()
            :base()
        {
        }
    }
}
