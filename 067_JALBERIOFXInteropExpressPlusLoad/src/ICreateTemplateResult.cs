/*
 * Describes a template to be created: its name, category, model, author and description, and a
 * revision held as a System.Version.
 */
using System;

namespace JALBERIO.FX.Interop.ExpressPlusLoader.ApplicationSelector
{
    public interface ICreateTemplateResult : IApplicationSelectorResult
    {
        string Name { get; }
        string Category { get; }
        string Model { get; }
        string Author { get; }
        Version Revision { get; }
        string Description { get;  }
    }
}
