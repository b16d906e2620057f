/*
 * Gives parsers one option: whether graphic symbols should be loaded.
 */
namespace JALBERIO.Common.Application.Data
{
    public interface IParseContext
    {
        bool LoadGraphicSymbols { get; }
    }
}
