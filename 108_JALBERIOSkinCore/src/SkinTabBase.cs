/*
 * Defines the base for tab plug-ins: subclasses supply an assembly name, an icon and the control
 * to show, and the factory calls Initialize to attach the skin, its provider and the tab.
 * PlaceholderSkinTab is the fallback when no plug-in type is available.
 */
using System.Drawing;
using System.Windows.Forms;
using JALBERIO.Common.Items.Providers;

namespace JALBERIO.Skin.Core
{
	public abstract class SkinTabBase
	{
		public abstract string Assembly{ get; }
		public abstract Icon Icon{ get; }
		public abstract UserControl GetContext();
		private Tab mTab;
		private IDataProvider mProvider;
		private SkinBase mSkin;
		private Color mAmbientColor;
		private Color mTextColor;
		private Font mHeaderFont;

		public SkinTabBase()
		{
		}

		protected IDataProvider Provider
		{
			get{ return mProvider; }
		}

		protected SkinBase Skin
		{
			get{ return mSkin; }
		}

		public Tab Tab
		{
			get{ return mTab; }
		}

		public Color AmbientColor
		{
			get{ return mAmbientColor; }
			set{ mAmbientColor = value; }
		}

		public Color TextColor
		{
			get{ return mTextColor; }
			set{ mTextColor = value; }
		}
		public Font HeaderFont
		{
			get{ return mHeaderFont; }
			set{ mHeaderFont = value; }
		}

		public virtual void Dispose()
		{	
		}

		/// <summary>
		/// Internal, so only code in this assembly wires a tab up; colours and font are not set
		/// here and keep their defaults until assigned.
		/// </summary>
		internal void Initialize( SkinBase skin, Tab tab )
		{
			mTab = tab;
			mProvider = skin.Provider;
			mSkin = skin;
		}
	}

	public class PlaceholderSkinTab : SkinTabBase
	{
		public override string Assembly
		{
			get{ return "PlaceholderSkinTab"; }
		}

		private UserControl mPlaceholder;
		public override UserControl GetContext()
		{
			// Created on the first request; the same control is returned afterwards.
			if( mPlaceholder == null )
			{
				mPlaceholder = new PlaceholderControl();
			}
			return mPlaceholder;
		}
		public override Icon Icon
		{
			// Each access loads a new Icon from the objects.ico resource scoped to this type.
			get{ return new Icon( GetType(), "objects.ico" ); }
		}
	}
}
