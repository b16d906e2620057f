/*
 * Exposes a template's identifying GUID and revision, both as strings.
 */
using System;

namespace JALBERIO.Common.Application.Data
{
    public interface ITemplateInfo 
    {
        string Guid { get; }
        string Revision { get; }
    }
}
