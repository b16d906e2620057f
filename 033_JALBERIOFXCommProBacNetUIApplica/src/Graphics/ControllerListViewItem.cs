/*
 * Shows a controller as a list view item. Its tooltip shows the controller's name, address and
 * network number, and its icon and text colour reflect the controller's network and operational
 * state. UpdateImageStatus picks third-party slave images for slave controllers and family-based
 * images for all other controllers. An offline controller gets its error image animated; otherwise
 * a still image is shown. The item must already belong to a ListView before its status is updated,
 * because the current view is read.
 */
using System.Windows.Forms;
using System.Drawing;
using JALBERIO.CommPro.UI.Device;
using JALBERIO.FXCommProBacNet.Engine;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.Utilities.DesignByContract;
using JALBERIO.FXCommProBacNet.UI.Graphics;
namespace JALBERIO.FXCommProBacNet.UI.Application.Graphics
{
	/// <summary>
	/// Summary description for ControllerListViewItem.
	/// </summary>
	public class ControllerListViewItem : ListViewExItem
	{
		private IController _controller;
		public ControllerListViewItem(IController controller) :
			base(controller.Name)
		{
			_controller = controller;
			// The tooltip is built here and rebuilt only by ChangeControllerName, so a rename made
			// directly on the controller shows up only after that method runs.
			ToolTipText = _formatToolTipText(); 
		}
		
		public IController Controller
		{
			get 
			{
				Check.Ensure(_controller != null);
				return _controller; 
			}
		}

		public void ChangeControllerName(string newName)
		{
			_controller.Name = newName;
			ToolTipText = _formatToolTipText(); 
		}

		public void UpdateImageStatus()
		{
			UpdateImageStatus(_controller.NetworkStatus);
		}
		public void UpdateImageStatus(NetworkStatus status)
		{
			IDevicesImagesLoaderBACnet loader = new DevicesImagesLoaderBACnet();
			// the initial value need to be unsigned 
			ushort familyID = _controller.IsFx()?((IFxController)_controller).FamilyID:ushort.MaxValue;
			eDevicesStates  state = eDevicesStates.eNone;
			// True for every view except View.List. Images change only in those views, while the
			// text colour is always set.
			bool bIsListView = !(ListView.View == View.List); 
			if(_controller is ISlaveController)
			{
				if(_controller.NetworkStatus == NetworkStatus.Offline)
				{
					ForeColor = Color.Red;
					if(bIsListView)
					{
						Animation(loader.GetIndexOfImageStateThirdPartySlave(ImageList, eDevicesStates.eError)); 
					}
				}
				else
				{
					ForeColor = Color.Black;
					// An online controller shows the running image if it is operational and the
					// offline image if not. Only the Offline network status gives red text and the
					// animated error image.
					if(_controller.IsOperational())
					{
						state = eDevicesStates.eRunning ; 
					}
					else 
					{
						state = eDevicesStates.eOffLine;
					}
					if(bIsListView)
					{
						SetItemImageStopAnimation(loader.GetIndexOfImageStateThirdPartySlave(ImageList, state)); 
					}
				}
			}
			else
			{
				if(_controller.NetworkStatus == NetworkStatus.Offline)
				{
					ForeColor = Color.Red;
					if(bIsListView)
					{
						Animation(loader.GetIndexOfImageState(familyID,ImageList, eDevicesStates.eError)); 
					}
				}
				else
				{
					ForeColor = Color.Black;
					if(_controller.IsOperational())
					{
						state = eDevicesStates.eRunning ; 
					}
					else 
					{
						state = eDevicesStates.eOffLine;
					}
					if(bIsListView)
					{
						SetItemImageStopAnimation(loader.GetIndexOfImageState(familyID,ImageList, state));
					}
				}
			}
		}

		private string _formatToolTipText()
		{
			return string.Format("Name: {0}\nAddress: {1}\nNetwork Number:{2}", Controller.Name ,Controller.MacAddress ,Controller.NetworkNumber.ToString()); 
		}
	}
}
