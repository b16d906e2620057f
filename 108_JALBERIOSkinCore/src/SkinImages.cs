/*
 * Collects SkinImage objects and turns each image's Update into one collection-level Update, whose
 * ImageUpdateEventArgs names the image that changed. Add skips null images and subscribes to each
 * image it adds.
 */
using System;
using System.Collections;

namespace JALBERIO.Skin.Core
{
	public class SkinImages : CollectionBase
	{
		private UpdateImagesHandler mUpdateHandler;

		public void Add (SkinImage image)
		{
			if (image != null)
			{
				InnerList.Add(image);
				image.Update += new EventHandler(image_Update);
			}
		}

		public SkinImage this [int index]
		{
			get {return (SkinImage)InnerList[index];}
		}

		private void image_Update(object sender, EventArgs e)
		{
			if (mUpdateHandler != null)
			{
				mUpdateHandler(this, new ImageUpdateEventArgs((SkinImage)sender));
			}
		}

		public event UpdateImagesHandler Update
		{
			add {mUpdateHandler = (UpdateImagesHandler)Delegate.Combine(mUpdateHandler, value);}
			remove {mUpdateHandler = (UpdateImagesHandler)Delegate.Remove(mUpdateHandler, value);}
		}
	}

	public class ImageUpdateEventArgs : EventArgs
	{
		private SkinImage mImage;

		public ImageUpdateEventArgs(SkinImage image)
		{
			mImage = image;
		}

		public SkinImage Image
		{
			get {return mImage;}
		}
	}
}
