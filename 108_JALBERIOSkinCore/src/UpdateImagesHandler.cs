/*
 * Handler signature for image-update notifications carrying ImageUpdateEventArgs.
 */
namespace JALBERIO.Skin.Core
{
	#region delegates

	public delegate void UpdateImagesHandler(object sender, ImageUpdateEventArgs e);

	#endregion delegates
}
