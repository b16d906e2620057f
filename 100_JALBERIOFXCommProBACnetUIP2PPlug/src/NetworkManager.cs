/*
 * Shows a peer-to-peer controller network in WinForms: a picture box and label for the client
 * controller, and a large-icon list of server controllers. NetworkManager builds that list from
 * the services manager's P2P manager. Servers that bindings point to but that the list lacks are
 * added as placeholders, and their bindings are invalidated. Clicks and keys turn into selection
 * events, removals or a context menu. The helper types wrap controller and object infos in list
 * and tree items, paint a value-plus-button grid cell that turns red for invalid bindings, build a
 * read-only diagnostics row per binding, and relay abort completion from the services manager.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;
using JALBERIO.FXCommProBacNet.Engine.P2P;
using JALBERIO.FXCommProBacNet.Engine.Services;
using JALBERIO.CommPro.UI.Device;
using JALBERIO.FXCommProBacNet.Engine;

namespace JALBERIO.FXCommProBACnet.UI.P2PPlugin
{
   /// <summary>
   /// Keeps the server list view in step with the P2P manager and turns user input on the client
   /// picture box and server list into events or P2P invalidations.
   /// </summary>
   internal class NetworkManager : MarshalByRefObject
   {
      #region Data members

      private IServicesManager _serviceManager;
      /// <summary>
      /// These three controls come from the positional array passed to the constructor and are not
      /// created here.
      /// </summary>
      private PictureBox _clientPictureBox;
      private Label _clientName;
      private ListView _serverListview;
      private ImageList _imgList;
      private Form _ownerForm;

      #endregion
      #region Delegates

      private delegate void InternalMethodInvoker();

      #endregion
      #region Events

      /// <summary>
      /// Raised with the client controller info when the client picture box is clicked.
      /// </summary>
      internal event SelectedDeviceHandler SelectedClientDevice;
      /// <summary>
      /// Raised with the clicked item's controller info on a left mouse-up over a server item.
      /// </summary>
      internal event SelectedDeviceHandler SelectedServerDevice;
      /// <summary>
      /// Raised on a left mouse-up over empty space in the server list.
      /// </summary>
      internal event ClearDetailsHandler ClearDetails;

      #endregion
      #region Ctor

      /// <summary>
      /// The controls array must hold the picture box at index 0, the label at 1 and the list view
      /// at 2; a wrong type becomes null through the as casts. _InitServerListView must run before
      /// Reinitialize because the image-index lookups read the LargeImageList it assigns.
      /// </summary>
      public NetworkManager(Form ownerForm, Control[] controls, IServicesManager serviceManager, ImageList controllersImageList)
      {
         _ownerForm = ownerForm;
         _serviceManager = serviceManager;
         _imgList = controllersImageList;
         _clientPictureBox = controls[0] as PictureBox;
         _clientName = controls[1] as Label;
         _serverListview = controls[2] as ListView;

         _InitServerListView(controllersImageList);
         _FillClientPictureBox();
         Reinitialize();
      }

      #endregion
      #region Methods

      /// <summary>
      /// Returning null gives the remoting lease no expiry, so this object stays reachable across
      /// the remoting boundary for as long as the process lives.
      /// </summary>
      public override object InitializeLifetimeService()
      {
         return null;
      }

      /// <summary>
      /// The dialog receives the current server items. Info retrieval runs only when it closes with
      /// OK and at least one controller was chosen.
      /// </summary>
      internal void LaunchNetworkForm()
      {
         FrmNetwork frm = new FrmNetwork(_serviceManager.P2PManager.NetworkControllers, _serverListview.Items, _imgList);
         frm.StartPosition = FormStartPosition.CenterScreen;
         if (frm.ShowDialog() == DialogResult.OK && frm.ControllerInfos.Count > 0)
         {
            RetrieveInfo(frm.ControllerInfos);
         }
      }

      /// <summary>
      /// Every item is reset to white first, so at most the matching items end up grey; a null
      /// controllerInfo leaves the whole list white.
      /// </summary>
      internal void SelectServerDevice(IP2PControllerInfo controllerInfo)
      {
         foreach (ListViewItem item in _serverListview.Items)
         {
            item.BackColor = Color.White;

            ServerListViewItem serverItem = item as ServerListViewItem;
            if (serverItem != null && controllerInfo != null && serverItem.ControllerInfo.Equals(controllerInfo))
               serverItem.BackColor = Color.LightGray;
         }
      }

      /// <summary>
      /// Items that are not ServerListViewItem are skipped; the result is empty, never null, when
      /// the list has no server items.
      /// </summary>
      internal List<IP2PControllerInfo> GetServerControllers()
      {
         var list = new List<IP2PControllerInfo>();

         foreach (ListViewItem item in _serverListview.Items)
         {
            ServerListViewItem serverItem = item as ServerListViewItem;
            if (serverItem != null)
               list.Add(serverItem.ControllerInfo);
         }

         return list;
      }

      /// <summary>
      /// Rebuilds in two passes: known server controllers first, then placeholders for servers that
      /// only bindings reference, because the second pass finds existing items by MAC address.
      /// </summary>
      internal void Reinitialize()
      {
         _FillServerListView();
         _UpdateServerListView();
         _serverListview.Sort();
      }

      /// <summary>
      /// Each listed item is removed and its controller invalidated. Then every binding in the P2P
      /// manager is invalidated, once for each entry in controllerItems, whether or not that entry
      /// was in the list.
      /// </summary>
      internal void Remove(List<ServerListViewItem> controllerItems)
      {
         foreach (ServerListViewItem item in controllerItems)
         {
            if (_serverListview.Items.Contains(item))
            {
               _serverListview.Items.Remove(item);
               _serviceManager.P2PManager.Invalidate(item.ControllerInfo);
            }


            foreach (IP2PBinding binding in _serviceManager.P2PManager.Bindings)
            {
               _serviceManager.P2PManager.Invalidate(binding);
            }
         }
      }

      /// <summary>
      /// Zero servers gives null and exactly one gives that server whatever autoBindDevice is. More
      /// than one opens a picker only when autoBindDevice is false; for example three servers with
      /// autoBindDevice true return null. GetServerControllers never returns null, so the outer
      /// check always passes.
      /// </summary>
      internal IP2PControllerInfo RetrieveServerDevice(bool autoBindDevice)
      {
         IP2PControllerInfo result = null;
         List<IP2PControllerInfo> serverControllers = GetServerControllers();
         if (serverControllers != null)
         {
            if(serverControllers.Count > 1 && autoBindDevice == false)
            {
               FrmSelectServerDevice frmServerDevice = new FrmSelectServerDevice(serverControllers, _imgList);
               frmServerDevice.StartPosition = FormStartPosition.CenterScreen;
               if (frmServerDevice.ShowDialog() == DialogResult.OK)
               {
                  result = frmServerDevice.ServerController;
               }
            }
            else if(serverControllers.Count == 1)
            {
               result = serverControllers[0];
            }
         }

         return result;
      }

      /// <summary>
      /// Blocks on the modal progress dialog until it closes; its result is not read.
      /// </summary>
      internal void RetrieveInfo(List<IP2PControllerInfo> controllerInfos)
      {
         FrmMultipleProgress frm = new FrmMultipleProgress(_serviceManager, controllerInfos);
         frm.ShowDialog();

      }

      #endregion
      #region Private Methods

      /// <summary>
      /// For each binding whose server controller has no list item with the same MAC, an offline
      /// item is added and the MAC recorded. A second binding to the same server then finds that
      /// item, so each MAC is recorded once. Afterwards every binding to a recorded MAC is
      /// invalidated, and every item with that MAC gets the eNone icon.
      /// </summary>
      private void _UpdateServerListView()
      {
         List<int> unhandledServerMacAddresses = new List<int>();

         foreach (IP2PBinding binding in _serviceManager.P2PManager.Bindings)
         {
            ServerListViewItem serverItem = _RetrieveServerItem(binding.ServerObject.ParentController);

            if (serverItem == null)
            {
               unhandledServerMacAddresses.Add(binding.ServerObject.ParentController.MacAddress);
               // The key joins the generic family number with the state name, giving
               // "65535eOffLine"; IndexOfKey returns -1 when the image list has no such key.
               int index = _serverListview.LargeImageList.Images.IndexOfKey(UInt16.MaxValue.ToString() + eDevicesStates.eOffLine.ToString());
               // isOnline is false because this controller is known only through a binding, not
               // from the P2P manager's server list.
               _serverListview.Items.Add(new ServerListViewItem(binding.ServerObject.ParentController, index, false));
            }
         }

         foreach (int server in unhandledServerMacAddresses)
         {
            foreach (IP2PBinding binding in _serviceManager.P2PManager.Bindings)
            {
               if (binding.ServerObject.ParentController.MacAddress == server)
                  _serviceManager.P2PManager.Invalidate(binding);
            }
         }

         // This pass runs after the items were added above, so every placeholder loses its offline
         // icon for the eNone one.
         foreach (int server in unhandledServerMacAddresses)
         {
            foreach (ListViewItem item in _serverListview.Items)
            {
               ServerListViewItem serverItem = item as ServerListViewItem;
               if (serverItem != null && serverItem.ControllerInfo.MacAddress == server)
                  serverItem.Invalidate();
            }
         }
      }

      /// <summary>
      /// The image list is the caller's object, so the 32x32 size is set on the same instance the
      /// caller holds.
      /// </summary>
      private void _InitServerListView(ImageList controllersImageList)
      {
         _serverListview.View = View.LargeIcon;
         _serverListview.LargeImageList = controllersImageList;
         _serverListview.LargeImageList.ImageSize = new Size(32, 32);

         _serverListview.Enabled = true;
         _serverListview.ShowItemToolTips = false;
         _serverListview.HideSelection = false;
         _serverListview.MultiSelect = true;
         _serverListview.LabelEdit = false;

         // Handlers are attached once here; calling this again would subscribe them twice.
         _clientPictureBox.MouseClick += new MouseEventHandler(_clientPictureBox_MouseClick);
         _serverListview.MouseUp += new MouseEventHandler(_serverListview_MouseUp);
         _serverListview.KeyDown += new KeyEventHandler(_serverListview_KeyDown);

      }

      /// <summary>
      /// Non-FX controllers use UInt16.MaxValue as the family for the image, and FX controllers use
      /// their FamilyID; the client is always drawn in the running state.
      /// </summary>
      private void _FillClientPictureBox()
      {
         IDevicesImagesLoader loader = new DevicesImagesLoader();
         IP2PControllerInfo myController = _serviceManager.P2PManager.ClientController;
         _clientName.Text = myController.Name;

         Image image = null;
         if (myController.IsFx == false)
            image = loader.GetDeviceImage(UInt16.MaxValue, eDevicesStates.eRunning);
         else
            image = loader.GetDeviceImage(myController.FamilyID, eDevicesStates.eRunning);
         _clientPictureBox.Image = image;
      }

      /// <summary>
      /// ListView.Clear also drops columns, and any item removed here is rebuilt only if it appears
      /// in ServerControllers or, later, in a binding.
      /// </summary>
      private void _FillServerListView()
      {
         _serverListview.Clear();
         List<IP2PControllerInfo> controllers = _serviceManager.P2PManager.ServerControllers;
         for (int i = 0; i < controllers.Count; i++)
         {
            // Only NetworkStatus.Online counts as online; every other status gets the offline
            // icon.
            bool isOnline = controllers[i].NetworkStatus == NetworkStatus.Online;
            int imageIndex = _RetrieveImageIndex(controllers[i], isOnline);

            _serverListview.Items.Add(new ServerListViewItem(controllers[i], imageIndex, true));
         }
      }

      /// <summary>
      /// The key is the family number, or 65535 for non-FX servers, followed by the state name. An
      /// online FX server with FamilyID 12 looks up "12eRunning", and -1 comes back if the key is
      /// absent. The initial 0 is always overwritten.
      /// </summary>
      private int _RetrieveImageIndex(IP2PControllerInfo server, bool online)
      {
         int result = 0;
         if (server.IsFx == false)
            result = online ? _serverListview.LargeImageList.Images.IndexOfKey(UInt16.MaxValue.ToString() + eDevicesStates.eRunning.ToString())
                            : _serverListview.LargeImageList.Images.IndexOfKey(UInt16.MaxValue.ToString() + eDevicesStates.eOffLine.ToString());
         else
            result = online ? _serverListview.LargeImageList.Images.IndexOfKey(server.FamilyID.ToString() + eDevicesStates.eRunning.ToString())
                            : _serverListview.LargeImageList.Images.IndexOfKey(server.FamilyID.ToString() + eDevicesStates.eOffLine.ToString());

         return result;
      }

      /// <summary>
      /// Matches on MAC address alone and returns the first hit, so two items sharing a MAC resolve
      /// to the earlier one.
      /// </summary>
      private ServerListViewItem _RetrieveServerItem(IP2PControllerInfo controller)
      {
         foreach (ListViewItem item in _serverListview.Items)
         {
            ServerListViewItem clientItem = item as ServerListViewItem;
            if (clientItem != null && clientItem.ControllerInfo.MacAddress == controller.MacAddress)
               return clientItem;
         }
         return null;
      }

      private void _Dehighlight()
      {
         foreach (ListViewItem item in _serverListview.Items)
         {
            item.BackColor = Color.White;
         }
      }

      #endregion
      #region Event Handlers

      /// <summary>
      /// The event carries the P2P manager's current ClientController, read at click time.
      /// </summary>
      void _clientPictureBox_MouseClick(object sender, MouseEventArgs e)
      {
         if (SelectedClientDevice != null)
            SelectedClientDevice(_serviceManager.P2PManager.ClientController);
      }

      /// <summary>
      /// Highlights are cleared on every mouse-up, whichever button, before the click is handled.
      /// </summary>
      void _serverListview_MouseUp(object sender, MouseEventArgs e)
      {
         _Dehighlight();
         if (e.Button == MouseButtons.Left)
         {
            ServerListViewItem item = _serverListview.GetItemAt(e.X, e.Y) as ServerListViewItem;
            if (item != null)
            {
               if (SelectedServerDevice != null)
                  SelectedServerDevice(item.ControllerInfo);
            }
            else
            {
               if (ClearDetails != null)
                  ClearDetails();
            }
         }
         else if (e.Button == MouseButtons.Right)
         {
            // The menu gets this manager and the live selection, so it acts on whatever is
            // selected when it opens.
            NetworkContextMenu menu = new NetworkContextMenu(this, _serverListview.SelectedItems);
            menu.Show();
         }
      }

      /// <summary>
      /// Delete gathers the selected items, which become null entries if any is not a
      /// ServerListViewItem, and removes them; Ctrl+A selects every item one by one.
      /// </summary>
      void _serverListview_KeyDown(object sender, KeyEventArgs e)
      {
         if (e.KeyValue == (int)Keys.Delete)
         {
            List<ServerListViewItem> items = new List<ServerListViewItem>();
            foreach (ListViewItem item in _serverListview.SelectedItems)
            {
               items.Add(item as ServerListViewItem);
            }

            if(items.Count > 0)
               Remove(items);
         }
         else if(e.Control && e.KeyCode == Keys.A)
         {
            foreach(ListViewItem item in _serverListview.Items)
            {
               item.Selected = true;
            }
         }
      }

      #endregion
   }

   /// <summary>
   /// Adapts the services manager to ISyncOperation: aborts are forwarded to it, and its completion
   /// events are filtered down to aborts.
   /// </summary>
   [Serializable]
   public class ServiceManagerSynchOperation : ISyncOperation
   {
      #region Data members

      private IServicesManager _serviceManager;

      #endregion
      #region Events

      public event EventHandler<EventArgs> AbortCompletedEvent;

      #endregion
      #region Ctor


      public ServiceManagerSynchOperation(IServicesManager serviceManager)
      {
         _serviceManager = serviceManager;
         // The subscription lasts as long as the services manager holds this handler; nothing here
         // removes it.
         _serviceManager.ServiceCompletedEvent += new EventHandler<ServiceEventArgs>(_serviceCompletedEvent);
      }

      #endregion
      #region Methods

      public void AbortOperation()
      {
         _serviceManager.AbortCurrentService();
      }

      void _serviceCompletedEvent(object sender, ServiceEventArgs e)
      {
         // Completions with any status other than eAbort are ignored.
         if (e.OperationStatus == OperationStatus.eAbort && AbortCompletedEvent != null)
         {
            AbortCompletedEvent(this, new EventArgs());
         }
      }

      #endregion
   }

   /// <summary>
   /// A list item carrying its controller info and an online flag; the flag comes from the creator
   /// and is cleared only by Invalidate.
   /// </summary>
   internal class ServerListViewItem : ListViewItem
   {
      #region Data Members

      private IP2PControllerInfo _controller;
      private bool _isOnline;

      #endregion
      #region Ctor

      public ServerListViewItem(IP2PControllerInfo controller, int imageIndex, bool isOnline)
         : base(controller.Name, imageIndex)
      {
         _controller = controller;
         _isOnline = isOnline;
         // An unnamed controller is shown by its MAC in parentheses; MAC 5 shows as "(5)".
         if(string.IsNullOrEmpty(controller.Name))
            this.Text = '(' + controller.MacAddress.ToString() + ')';
         else
            this.Text = controller.Name;
      }

      #endregion
      #region Methods

      /// <summary>
      /// The item must already belong to a ListView with a LargeImageList, since both are read
      /// here; the whole list is refreshed so the new icon appears.
      /// </summary>
      public void Invalidate()
      {
         _isOnline = false;
         this.ImageIndex = this.ListView.LargeImageList.Images.IndexOfKey(UInt16.MaxValue.ToString() + eDevicesStates.eNone.ToString());
         this.ListView.Refresh();
      }

      #endregion
      #region Properties

      public IP2PControllerInfo ControllerInfo
      {
         get { return _controller; }
      }

      public bool IsOnline
      {
         get { return _isOnline; }
      }

      #endregion
      #region Overrides

      /// <summary>
      /// Two items are equal when both carry controller infos with the same DeviceId and
      /// MacAddress. Null infos, or an object that is not a ServerListViewItem, give false.
      /// </summary>
      public override bool Equals(object obj)
      {
         ServerListViewItem item = obj as ServerListViewItem;
         if (item != null)
         {
            if (this.ControllerInfo == null || item.ControllerInfo == null)
            {
               return false;
            }
            else if (this.ControllerInfo.DeviceId == item.ControllerInfo.DeviceId &&
                     this.ControllerInfo.MacAddress == item.ControllerInfo.MacAddress)
            {
               return true;
            }
         }
         return false;
      }

      public override int GetHashCode()
      {
         return base.GetHashCode();
      }

      #endregion
   }

   /// <summary>
   /// A tree node labelled with the object's name at construction that keeps the object info for
   /// later lookup.
   /// </summary>
   internal class BindableTreeNode : TreeNode
   {
      #region Data Members

      private IP2PObjectInfo _objectInfo;

      #endregion
      #region Ctor

      public BindableTreeNode(IP2PObjectInfo objectInfo, int imageIndex, int selectedImageIndex)
         : base(objectInfo.Name, imageIndex, selectedImageIndex)
      {
         _objectInfo = objectInfo;
      }

      #endregion
      #region Properties

      public IP2PObjectInfo ObjectInfo
      {
         get { return _objectInfo; }
      }

      #endregion
   }

   /// <summary>
   /// A grid cell that draws its value as text with a 22-pixel "..." button on the right. Paint
   /// stores the cell and button rectangles for the mouse hit tests.
   /// </summary>
   internal class DGVButtonCell : DataGridViewButtonCell
   {
      private Rectangle _cellBounds;
      private Rectangle _buttonBounds;

      private bool _clicked;
      public bool IsClicked
      {
         get { return _clicked; }
      }


      /// <summary>
      /// Cell mouse locations are relative to the cell, so the stored cell origin is added before
      /// testing against the button rectangle that Paint computed. With the cell at (100,40), a
      /// click at (90,5) is tested as (190,45). Before the first paint both rectangles are empty,
      /// so nothing hits.
      /// </summary>
      protected bool _Contains(Point mousePosition)
      {
         int x = mousePosition.X + _cellBounds.Location.X;
         int y = mousePosition.Y + _cellBounds.Location.Y;
         Point location = new Point(x,y);
         bool isContained = _buttonBounds.Contains(location);
         return isContained;
      }

      /// <summary>
      /// Centres the measured text inside region, where MeasureString wraps within the region size.
      /// A 22x22 region at (178,40) with 10x14 text gives (184,44). Without a grid an empty
      /// rectangle comes back.
      /// </summary>
      protected RectangleF _GetTextArea(Rectangle region, string text, Font font)
      {
         if (DataGridView != null)
         {
            Graphics graphics = DataGridView.CreateGraphics();
            SizeF maxSize = new SizeF(region.Size.Width, region.Size.Height);
            SizeF stringSize = graphics.MeasureString(text, font, maxSize);
            float x = (region.Size.Width - stringSize.Width) / 2 + region.Location.X;
            float y = (region.Size.Height - stringSize.Height) / 2 + region.Location.Y;
            return new RectangleF(new PointF(x, y), stringSize);
         }

         return new RectangleF();

      }

      /// <summary>
      /// Each pass cuts four characters and appends "...", a net loss of one: "ABCDEFGH" becomes
      /// "ABCD...", then "ABC...", and so on. It stops once the text is narrower than the region or
      /// shorter than four characters.
      /// </summary>
      protected string _ResizeString(RectangleF region, string text, Font font)
      {
         if (DataGridView != null)
         {
            string resizedString = text;
            Graphics graphics = DataGridView.CreateGraphics();
            SizeF maxSize = new SizeF(region.Size.Width, region.Size.Height);
            SizeF stringSize = graphics.MeasureString(resizedString, font);
            while (region.Width <= stringSize.Width && resizedString.Length >= 4)
            {
               resizedString = resizedString.Substring(0, resizedString.Length - 4);
               resizedString += "...";
               stringSize = graphics.MeasureString(resizedString, font);
            }
            return resizedString;
         }

         return text;
      }

      /// <summary>
      /// Presses outside the button area reach neither the clicked flag nor the base button
      /// behaviour.
      /// </summary>
      protected override void OnMouseDown(DataGridViewCellMouseEventArgs e)
      {
         if (_Contains(e.Location))
         {
            _clicked = true;
            base.OnMouseDown(e);
         }
      }

      protected override void OnMouseUp(DataGridViewCellMouseEventArgs e)
      {
         if (_Contains(e.Location))
         {
            _clicked = false;
            base.OnMouseUp(e);
         }
      }

      /// <summary>
      /// Selected cells use the grid's selection colours. Otherwise the row's inherited back colour
      /// is used, and the text turns red when the row is an ObjectBindingRow whose binding reports
      /// IsValid as false.
      /// </summary>
      protected override void Paint(Graphics graphics, Rectangle clipBounds, Rectangle cellBounds, int rowIndex, DataGridViewElementStates elementState, object value, object formattedValue, string errorText, DataGridViewCellStyle cellStyle, DataGridViewAdvancedBorderStyle advancedBorderStyle, DataGridViewPaintParts paintParts)
      {
         if (DataGridView == null)
            return;

         DataGridView.SuspendLayout();
         Color foreColor, backColor;

         if (Selected)
         {
            backColor = DataGridView.DefaultCellStyle.SelectionBackColor;
            foreColor = DataGridView.DefaultCellStyle.SelectionForeColor;
         }
         else
         {
            backColor = DataGridView.Rows[RowIndex].InheritedStyle.BackColor;
            ObjectBindingRow bindingRow = this.DataGridView.Rows[this.RowIndex] as ObjectBindingRow;
            if (bindingRow != null && bindingRow.Binding != null && bindingRow.Binding.IsValid == false)
               foreColor = Color.Red;
            else
               foreColor = DataGridView.ForeColor;
         }

         // The whole cell is filled and bordered here, because the base paint below covers only
         // the button rectangle.
         graphics.FillRectangle(new SolidBrush(backColor), cellBounds);
         base.PaintBorder(graphics, clipBounds, cellBounds, cellStyle, advancedBorderStyle);
         // Stored so that _Contains can convert the cell-relative mouse positions it receives.
         _cellBounds = cellBounds;
         int sizeButton = 22;
         Point textLocation = cellBounds.Location;
         Size textSize = new Size(cellBounds.Size.Width - sizeButton, cellBounds.Height);
         Point imgLocation = new Point(cellBounds.Location.X + cellBounds.Size.Width - sizeButton, cellBounds.Location.Y);
         Rectangle textBounds = new Rectangle(textLocation, textSize);
         _buttonBounds = new Rectangle(imgLocation, new Size(sizeButton, 22));

         // The base draws only the button chrome, with foreground content and the error icon
         // masked out, so the "..." and the value can be drawn by hand.
         base.Paint(graphics, clipBounds, _buttonBounds, rowIndex, elementState, value, formattedValue, errorText, cellStyle, advancedBorderStyle, paintParts & ~(DataGridViewPaintParts.ContentForeground | DataGridViewPaintParts.ErrorIcon));

         //Draw the possibilities button
         string str = "...";
         Font font = DataGridView.Font;
         graphics.DrawString(str, font, Brushes.Black, _GetTextArea(_buttonBounds, str, font));

         //Drawing the value
         str = _ResizeString(textBounds, this.Value.ToString(), font);
         using (SolidBrush foreBrush = new SolidBrush(foreColor))
            graphics.DrawString(str, font, foreBrush, _GetTextArea(textBounds, str, font));
         DataGridView.ResumeLayout();
      }
   }

   /// <summary>
   /// One read-only grid row per binding. Its eleven cells are added in a fixed order, which must
   /// match the grid's column order.
   /// </summary>
   internal class DiagnosticBindingRow : DataGridViewRow
   {
      #region Data Members

      private IP2PBinding _binding;
      private BACnetResourcesManager _resMan;

      #endregion
      #region Ctor

      public DiagnosticBindingRow(IP2PBinding binding)
      {
         _binding = binding;
         _resMan = BACnetResourcesManager.Instance();
         _Init();
      }

      #endregion
      #region Properties

      public IP2PBinding Binding
      {
         get { return _binding; }
      }

      #endregion
      #region Private Methods

      private void _Init()
      {    
         _BuildClientDeviceCell();
         _BuildClientObjectCell();
         _BuildServerDeviceCell();
         _BuildServerObjectCell();

         _BuildCurrentStateCell();
         _BuildCurrentSubStateCell();
         _BuildLastFailureTimeCell();
         _BuildLastErrorTypeCell();
         _BuildLastErrorClassCell();
         _BuildLastErrorCodeCell();
         _BuildNumberOfFailuresCell();

         foreach (DataGridViewCell cell in Cells)
            cell.ReadOnly = true;
      }

      protected void _BuildClientDeviceCell()
      {
         DataGridViewTextBoxCell cell = new DataGridViewTextBoxCell();
         IP2PControllerInfo controller = _binding.ClientObject.ParentController;
         // Formats as name then MAC in parentheses, for example "Ctl (12)".
         cell.Value = controller.Name + " (" + controller.MacAddress + ")";
         Cells.Add(cell);
      }

      protected void _BuildClientObjectCell()
      {
         DataGridViewTextBoxCell cell = new DataGridViewTextBoxCell();
         // Formats as type, name and instance, for example "AI - Temp (3)".
         cell.Value = _binding.ClientObject.Type + " - " + _binding.ClientObject.Name + " (" + _binding.ClientObject.Instance + ")";
         Cells.Add(cell);
      }

      protected void _BuildServerDeviceCell()
      {
         DataGridViewTextBoxCell cell = new DataGridViewTextBoxCell();
         IP2PControllerInfo controller = _binding.ServerObject.ParentController;
         cell.Value = controller.Name + " (" + controller.MacAddress + ")";
         Cells.Add(cell);
      }

      protected void _BuildServerObjectCell()
      {
         DataGridViewTextBoxCell cell = new DataGridViewTextBoxCell();
         cell.Value = _binding.ServerObject.Type + " - " + _binding.ServerObject.Name + " (" + _binding.ServerObject.Instance + ")";
         Cells.Add(cell);
      }

      protected void _BuildCurrentStateCell()
      {
         DataGridViewTextBoxCell cell = new DataGridViewTextBoxCell();
         // The resource key is "DIAGNOSTICS_" followed by the state's string form.
         cell.Value = _resMan.GetTextFromKey("DIAGNOSTICS_"+_binding.DiagnosticInfo.CurrentState);
         Cells.Add(cell);
      }

      protected void _BuildCurrentSubStateCell()
      {
         DataGridViewTextBoxCell cell = new DataGridViewTextBoxCell();
         cell.Value = _resMan.GetTextFromKey("DIAGNOSTICS_" + _binding.DiagnosticInfo.CurrentSubState);
         Cells.Add(cell);
      }

      protected void _BuildLastFailureTimeCell()
      {
         DataGridViewTextBoxCell cell = new DataGridViewTextBoxCell();
         // A default DateTime means no failure time was recorded, so the cell stays blank.
         if (_binding.DiagnosticInfo.LastFailureTime != default(DateTime))
            cell.Value = _binding.DiagnosticInfo.LastFailureTime.ToString();
         else
            cell.Value = string.Empty;
         Cells.Add(cell);
      }

      protected void _BuildLastErrorTypeCell()
      {
         DataGridViewTextBoxCell cell = new DataGridViewTextBoxCell();
         cell.Value = _resMan.GetTextFromKey("DIAGNOSTICS_" + _binding.DiagnosticInfo.ErrorType);
         Cells.Add(cell);
      }

      protected void _BuildLastErrorClassCell()
      {
         DataGridViewTextBoxCell cell = new DataGridViewTextBoxCell();
         cell.Value = _resMan.GetTextFromKey("DIAGNOSTICS_" + _binding.DiagnosticInfo.ErrorClass);
         Cells.Add(cell);
      }

      protected void _BuildLastErrorCodeCell()
      {
         DataGridViewTextBoxCell cell = new DataGridViewTextBoxCell();
         // The error code is shown as is, unlike the error type and class, which go through the
         // resource lookup.
         cell.Value = _binding.DiagnosticInfo.ErrorCode;
         Cells.Add(cell);
      }

      protected void _BuildNumberOfFailuresCell()
      {
         DataGridViewTextBoxCell cell = new DataGridViewTextBoxCell();
         cell.Value = _binding.DiagnosticInfo.NumberOfFailures.ToString();
         Cells.Add(cell);
      }

      #endregion
   }

   /// <summary>
   /// Event data carrying the P2P object info chosen by the user.
   /// </summary>
   internal class SelectedObjectEventArgs : EventArgs
   {
      #region Data Members

      private IP2PObjectInfo _objectInfo;

      #endregion
      #region Ctor

      public SelectedObjectEventArgs(IP2PObjectInfo objectInfo)
      {
         _objectInfo = objectInfo;
      }

      #endregion
      #region Properties

      public IP2PObjectInfo ObjectInfo
      {
         get { return _objectInfo; }
      }

      #endregion
   }
}
