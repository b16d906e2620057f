/*
 * Builds an ITemplateInfo from the GUID and revision given to AddInfo.
 */
using System;

namespace JALBERIO.Common.Application.Data
{
    public interface ITemplateInfoBuilder : IUnknownBuilder
    {
        void AddInfo(string Guid, string Revision);
        ITemplateInfo GetResult();
    }
}
