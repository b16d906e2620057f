/*
 * Declares a builder that assembles an IFwDatabase for one device ID and firmware version from
 * hex-stream areas and tables, returned by GetResult.
 */
using JALBERIO.Common.Application.Compiler;
using JALBERIO.Common.Types;

namespace JALBERIO.Common.Application.Data
{
    public interface IFwDatabaseBuilder : IUnknownBuilder
    {
        void AddFwDatabase(string strDeviceID, string strFWVersion);
        void AddArea(eDBArea areaType, string hexStream);
        void AddTable(eDBTable tableType, string hexStream);
        void AddTable(ITableKey tablekey, string hexStream);
        eCDBApplicationFormat GetDBFormat();
        IFwDatabase GetResult();
    }
}
