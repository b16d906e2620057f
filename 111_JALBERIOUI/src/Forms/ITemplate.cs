namespace JALBERIO.UI.Forms
{
    /// <summary>
    /// A template the OpenTemplateDialog offers: IconId is its index in the dialog's image lists.
    /// </summary>
    public interface ITemplate
    {
        string Name { get; }

        string Description { get; }

        string SourceFile { get; }

        int IconId { get; }
    }
}
