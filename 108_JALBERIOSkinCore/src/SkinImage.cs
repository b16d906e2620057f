/*
 * Names one image and links its visibility to an optional Condition: with no condition it is
 * always enabled, otherwise Enabled follows Signaled. The condition's Update is passed on as this
 * image's Update, with the image as sender. The bitmap is fetched by name from the shared
 * SkinImageFactory on every access to Image.
 */
using System;
using System.Drawing;

namespace JALBERIO.Skin.Core
{
	public class SkinImage
	{
		private string mName;
		private Condition mCondition;
		private EventHandler mUpdateEvent;
		private SkinImageFactory mSkinImageFactory;

		public SkinImage(SkinImageFactory skinImageFactory, string name, Condition controllingCondition)
		{
			mName = name;
			mCondition = controllingCondition;
			mSkinImageFactory = skinImageFactory;

			if (mCondition != null)
			{
				mCondition.Update += new EventHandler(mCondition_Update);
			}
		}

		public string Name
		{
			get {return mName;}
		}

		public bool Enabled
		{
			get 
			{
				return mCondition == null ? true : mCondition.Signaled;
			}
		}

		public Bitmap Image
		{
			get 
			{
				try
				{
					return mSkinImageFactory.FromName(this.Name);
				}
				catch
				{
					throw;
				}
			}
		}

		private void mCondition_Update(object sender, EventArgs e)
		{
			if (mUpdateEvent != null)
			{
				mUpdateEvent(this, EventArgs.Empty);
			}
		}

		public event EventHandler Update
		{
			add {mUpdateEvent = (EventHandler)Delegate.Combine(mUpdateEvent, value);}
			remove {mUpdateEvent = (EventHandler)Delegate.Remove(mUpdateEvent, value);}
		}
	}
}
