namespace JALBERIO.Common.Application.Data
{
    /// <summary>
    /// Opaque handle a builder returns for an object it created; only that builder reads what the
    /// handle holds, when the handle is passed back to it.
    /// </summary>
    public interface IHandle<T>
    {
    }
}
