/*
 * Declares a provider that returns an IItem for a string reference, with a settable unit system
 * and Timeout.
 */
using JALBERIO.Common.UoM;

namespace JALBERIO.Common.Items.Providers
{
    public interface IDataProvider
    {
        eMeasureSystem UnitsOfMeasure
        {
            get;
            set;
        }

        int Timeout
        {
            get;
            set;
        }

        IItem RetrieveItem(string reference);
    }
}
