// Stand-in for DevComponents.DotNetBar: the Rendering and Controls namespaces the callers import.
namespace DevComponents.DotNetBar.Rendering
{
    // The stand-in draws with Windows Forms' own renderers; the namespace is here for its importers.
    internal static class NamespaceHolder
    {
    }
}

namespace DevComponents.DotNetBar.Controls
{
    internal static class NamespaceHolder
    {
    }
}
