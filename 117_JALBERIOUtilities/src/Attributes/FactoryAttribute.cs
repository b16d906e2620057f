using System;

namespace JALBERIO.Utilities.Attributes
{
    /// <summary>
    /// Marks an interface as a factory that FactoryRepository maps to its first implementer.
    /// </summary>
    [AttributeUsage(AttributeTargets.Interface, Inherited = false)]
    public sealed class FactoryAttribute : Attribute
    {
    }
}
