/*
 * Base for application-object items: it stores firmware info, the owning object, a compatible-type
 * list, presentation order, and visibility, mandatory and UI-writable flags. Visibility is linked
 * to the item's connections only when it sits in a MacroObject. There, an output item combines its
 * own flag with its source's, an input item combines its own flag with its targets', and setting
 * the flag writes through to those linked items. IsMandatory likewise turns true from any
 * mandatory target when the item has no container or sits in an IMacroObject. The container is set
 * from inside the assembly through SetContainerObject.
 */
using System;
using System.Text;

using JALBERIO.Common.Items;
using JALBERIO.Common.Types;
using JALBERIO.Common.Drawing;
using JALBERIO.Common.Utilities;
using JALBERIO.Common.Objects;

using JALBERIO.FX;
using JALBERIO.FX.Common;


using JALBERIO.FX.Objects;

namespace JALBERIO.FX.Objects.Items
{
	/// <summary>
	/// Represents base class for all C3 Application Framework hardware items
	/// </summary>
	[Serializable]
	public abstract class ObjectItem : BaseItem, ISource, IGraphicTarget
	{
		#region Member data
		private int					m_nPresentationOrder;
		protected bool				mbVisible;		
		private IFwInfo				moFWInfo;

		protected IAppObject		m_ContainerObject;
		protected ITypeInfoList		moVarTypeIDs;

		private IGraphicPath		m_GraphicPath;

		private bool				mbMandatory;
		protected bool				mbUIVisible;
		protected bool				mbUIWritable;
		protected bool				mbCanChangeVisibility;
		protected bool				mbCanChangeUIVisibility;
		#endregion

		#region Constructors
		public ObjectItem(string sName, bool bVisible) : this(sName, null, bVisible, null, false, sName)
		{
		}

        public ObjectItem(string sName, bool bVisible, FWInfo oFWInfo) : this(sName, null, bVisible, oFWInfo, false, sName)
		{
		}

		public ObjectItem(string sName, IType oType, bool bVisible) : this(sName, oType, bVisible, null, false, sName)
		{
		}

		/// <summary>
		/// All other constructors end here. Every UI and change-permission flag starts false, so
		/// the IsVisible and IsUIVisible setters do nothing until a subclass calls
		/// SetCanChangeVisibility or SetCanChangeUIVisibility with true.
		/// </summary>
		public ObjectItem(string sName, IType oType, bool bVisible, IFwInfo oFWInfo, bool bMandatory, string sUserName) : base(sName, sUserName, oType)
		{
			mbVisible			= bVisible;
			mbMandatory			= bMandatory;
			moFWInfo			= oFWInfo;
			mbUIVisible			= false;
			mbUIWritable		= false;
			mbCanChangeVisibility	= false;
			mbCanChangeUIVisibility	= false;
		}

		public ObjectItem(string sName, string sUserName, bool bVisible) : this(sName, null, bVisible, null, false, sUserName)
		{
		}
		#endregion

		#region Protected members
		public IAppObject ContainerObject						{	get	{	return m_ContainerObject;	} }

		public void SetCompatibleList(ITypeInfoList list)
		{
			moVarTypeIDs = list;
		}

		public IFwInfo FWInfo									{	get	{	return moFWInfo;	} }

		internal void SetContainerObject(IAppObject parent)		
		{
			m_ContainerObject = parent;
		}

		protected void SetCanChangeVisibility(bool visible)	{	mbCanChangeVisibility = visible;		}

        protected void SetCanChangeUIVisibility(bool visible) {	mbCanChangeUIVisibility = visible;	}
		#endregion

		public ITypeInfoList CompatibleList
		{
			get
			{
				return moVarTypeIDs;
			}
			set
			{
				moVarTypeIDs = value;
			}
		}

		/// <summary>
		/// Reads the item's own flag, but when there is no container or the container is an
		/// IMacroObject, any mandatory target makes the item mandatory. The setter stores only the
		/// own flag, so a true result that comes from targets survives setting false.
		/// </summary>
		public bool IsMandatory
		{
			get
			{
				bool bRetValue = mbMandatory;
				if (m_ContainerObject == null || m_ContainerObject is IMacroObject)
				{
					if (base.Targets != null)
					{
						foreach (IInternalItem oTg in base.Targets)
						{
							if (oTg.IsMandatory)
							{
								bRetValue = true;
								break;
							}
						}
					}
				}
				return bRetValue;
			}
			set	{	mbMandatory = value;	}
		}

		public override bool IsPermanent
		{
			get	{	return false;	}
		}
		/// <summary>
		/// Flag of visibility of the item
		/// </summary>
		public virtual bool IsVisible 
		{
			get { return pGetVisibility(); }
			set 
			{
				if (mbCanChangeVisibility)
				{
					mbVisible = value;
					pSetVisibility(value);
				}
			}
		}
		/// <summary>
		/// Flag of visibility of the item in UI
		/// </summary>
		public virtual bool IsUIVisible
		{
			get	{	return pGetUIVisibility(); }
			set
			{
				if (mbCanChangeUIVisibility)
				{
					mbUIVisible = value;
					pSetUIVisibility(value);
				}
			}
		}
		/// <summary>
		/// Flag if item is writable in the UI
		/// </summary>
		public virtual bool IsUIWritable
		{
			// True only when the item is UI-visible and its writable flag is set; with
			// mbUIWritable true but IsUIVisible false it reports false.
			get	{	return IsUIVisible & mbUIWritable;	}
			set	{	mbUIWritable = value;				}
		}
		/// <summary>
		/// Flag if we can change the visibility of the item
		/// </summary>
		public virtual bool CanChangeVisibility	{	get	{	return mbCanChangeVisibility;		}	}
		/// <summary>
		/// Flag if we can hange the visibility of the items in UI
		/// </summary>
		public virtual bool CanChangeUIVisibility {	get	{	return this.mbCanChangeUIVisibility;	}}

		public IGraphicPath PathToSource
		{
			get	{	return this.m_GraphicPath;	}
			set	{	this.m_GraphicPath = value;	}
		}

		/// <summary>
		/// Produces text such as "Key: K, Name: N, Type: 5, Direction: Output", where 5 is the
		/// type's NumericID; the number and its comma are left out when Type is null.
		/// </summary>
		public override string ToString()
		{
			System.Text.StringBuilder sb = new System.Text.StringBuilder().
				Append("Key: ").
				Append(base.Key).
				Append(", ").
				Append("Name: ").
				Append(base.Name).
				Append(", ").
				Append("Type: ");

			if (this.Type != null)
				sb.Append(this.Type.NumericID.ToString()).
					Append(", ");

			sb.Append("Direction: ").
				Append(this.Direction);

			return sb.ToString();
		}

		/// <summary>
		/// In a MacroObject, an output item is visible if its own flag or its source is, and an
		/// input item is visible if its own flag or any target is; elsewhere only the own flag
		/// counts. With no object-item source an output item reads as visible, because the source
		/// getter defaults to true, while with no targets an input item falls back to its own flag.
		/// </summary>
		protected bool pGetVisibility()
		{
			bool value;
			if (m_ContainerObject is MacroObject)
			{
				if (Direction == eDirection.Output)
				{
					value = mbVisible | pSourceVisibility;
				}
				else
				{
					value = mbVisible | TargetsVisibility;
				}
			}
			else
			{
				value = mbVisible;
			}
			return value;
		}

		protected bool pGetUIVisibility()
		{
			bool value;
			if (m_ContainerObject is MacroObject)
			{
				if (Direction == eDirection.Output)
				{
					value = mbUIVisible | pSourceUIVisibility;
				}
				else
				{
					value = mbUIVisible | pTargetsUIVisibility;
				}
			}
			else
			{
				value = mbUIVisible;
			}
			return value;
		}


		/// <summary>
		/// Pushes the value to the linked source or to every object-item target, and only inside a
		/// MacroObject. A linked ObjectItem applies it only when its own change-visibility flag
		/// allows, and may then pass it on along its own links.
		/// </summary>
		protected void pSetVisibility(bool visible) 
		{
			if (m_ContainerObject is MacroObject)
			{
				if (Direction == eDirection.Output)
				{
					pSourceVisibility = visible;
				}
				else
				{
					TargetsVisibility = visible;
				}
			}
		}

		/// <summary>
		/// Mirrors pSetVisibility for the UI flag, again acting only inside a MacroObject.
		/// </summary>
		protected void pSetUIVisibility(bool visible) 
		{
			if (m_ContainerObject is MacroObject)
			{
				if (Direction == eDirection.Output)	pSourceUIVisibility = visible;
				else								pTargetsUIVisibility = visible;
			}
		}

		private bool pSourceVisibility
		{
			get
			{
				bool ret = true;
				if (m_Source != null && m_Source is IObjectItem)
				{
					ret = ((IObjectItem)m_Source).IsVisible;
				}
				return ret;
			}
			set
			{
				if (m_Source != null && m_Source is IObjectItem)
				{
					((IObjectItem)m_Source).IsVisible = value;
				}
			}
		}

		/// <summary>
		/// The setter writes the value to every target that is an object item and skips all other
		/// targets.
		/// </summary>
		private bool TargetsVisibility
		{
			get
			{
				// Reports true only if at least one target that is an object item is visible.
				bool ret = false;
				if (m_Targets != null)
				{
					foreach (ITarget target in m_Targets)
					{
						if (target is IObjectItem)
						{
							IObjectItem item = (IObjectItem)target;
							if (item.IsVisible)
							{
								ret = true;
								break;
							}
						}
					}
				}
				return ret;
			}
			set
			{
				if (m_Targets != null)
				{
					foreach (ITarget target in m_Targets)
					{
						if (target is IObjectItem)
						{
							IObjectItem item = (IObjectItem)target;
							item.IsVisible = value;
						}
					}
				}
			}
		}

		private bool pSourceUIVisibility
		{
			get
			{
				bool ret = true;
				if (m_Source != null && m_Source is IObjectItem)
				{
					ret = ((IObjectItem)m_Source).IsUIVisible;
				}
				return ret;
			}
			set
			{
				if (m_Source != null && m_Source is IObjectItem)
				{
					((IObjectItem)m_Source).IsUIVisible = value;
				}
			}
		}

		private bool pTargetsUIVisibility
		{
			get
			{
				// As in TargetsVisibility, reports true only if at least one target that is an
				// object item is UI-visible.
				bool ret = false;
				if (m_Targets != null)
				{
					foreach (ITarget target in m_Targets)
					{
						if (target is IObjectItem)
						{
							IObjectItem item = (IObjectItem)target;
							if (item.IsUIVisible)
							{
								ret = true;
								break;
							}
						}
					}
				}
				return ret;
			}
			set
			{
				if (m_Targets != null)
				{
					foreach (ITarget target in m_Targets)
					{
						if (target is IObjectItem)
						{
							IObjectItem item = (IObjectItem)target;
							item.IsUIVisible = value;
						}
					}
				}
			}
		}

		#region IGraphicTarget Members

		public int PresentationOrder
		{
			get	{	return m_nPresentationOrder;	}
			set	{	m_nPresentationOrder = value;	}
		}

		#endregion

		#region ISource Members

		/// <summary>
		/// These explicit interface members hand out the base-class targets, source and computed
		/// compatibility list unchanged.
		/// </summary>
		ITargets ISource.Targets
		{
			get { return base.Targets;}
		}

		#endregion

		#region ITarget Members

		ITypeInfoList ITarget.GetCalculatedCompatibilityList()
		{
			return base.GetCalculatedCompatibilityList();
		}

		ISource ITarget.Source
		{
			get { return base.Source; }
			set { base.Source = value; }
		}

		#endregion
	}
}
