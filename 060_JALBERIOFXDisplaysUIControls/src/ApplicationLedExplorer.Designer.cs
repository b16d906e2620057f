using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using JALBERIO.FX.Displays.UI.Controls.TreeNodes;
using JALBERIO.Common.Displays.Leds;
using System.Threading;
using JALBERIO.Common.Displays;
using System.Resources;

namespace JALBERIO.FX.Displays.UI.Controls
{
    public class ApplicationLedExplorer : UserControl, IApplicationLedExplorer, ITreeExplorer<IDisplayApplication, ApplicationLedEventArgs>, IEditor, ISupportInitialize
    {
        #region Component Designer generated code
        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ApplicationLedExplorer));
            this.tvMain = new System.Windows.Forms.TreeView();
            this.ilMain = new System.Windows.Forms.ImageList(this.components);
            this.SuspendLayout();
            // 
            // tvMain
            // 
            this.tvMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tvMain.HideSelection = false;
            this.tvMain.ImageIndex = 0;
            this.tvMain.ImageList = this.ilMain;
            this.tvMain.Location = new System.Drawing.Point(0, 0);
            this.tvMain.Name = "tvMain";
            this.tvMain.SelectedImageIndex = 0;
            this.tvMain.Size = new System.Drawing.Size(198, 239);
            this.tvMain.TabIndex = 0;
            this.tvMain.AfterSelect += tvMain_AfterSelect;
            // 
            // ilMain
            // 
            this.ilMain.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("ilMain.ImageStream")));
            this.ilMain.TransparentColor = System.Drawing.Color.Transparent;
            this.ilMain.Images.SetKeyName(0, "applications.ico");
            this.ilMain.Images.SetKeyName(1, "led_on16.ico");
            this.ilMain.Images.SetKeyName(2, "bookmark.ico");
            // 
            // ApplicationLedExplorer
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.tvMain);
            this.Font = new System.Drawing.Font("Tahoma", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.Name = "ApplicationLedExplorer";
            this.Size = new System.Drawing.Size(198, 239);
            this.ResumeLayout(false);

        }
        #endregion

        private System.ComponentModel.IContainer components = null;

        private TreeView tvMain;
        private ImageList ilMain;

        public ApplicationLedExplorer()
        {
            InitializeComponent();
        }

        public void SetContent(IDisplayApplication content)
        {
            mApplication = content;
            InitializeListViewImages(content.Display);
            FillTree();
        }

        public void UpdateContents()
        {
            throw new NotImplementedException("Method not implemented.");
        }

        public void UpdateSelectedItem(object item)
        {
            if (tvMain.SelectedNode == null)
                return;

            IApplicationLed led = (IApplicationLed)item;
            ApplicationLedNode foundNode = FindNode(led);

            if (foundNode == null)
                throw new InvalidOperationException("Led is not associated with any treenode.");

            UpdateApplicationButtonNode(foundNode);
        }

        public void SuspendEventHandlers()
        {
            foreach (IApplicationLed led in mApplication.ApplicationLeds)
            {
                led.LedConditions.Removed -= new EventHandler<JALBERIO.Utilities.Collections.NotifyCollectionEventArgs>(LedConditions_Removed);
            }
        }

        public void ResumeEventHandlers()
        {
            foreach (IApplicationLed led in mApplication.ApplicationLeds)
            {
                led.LedConditions.Removed += new EventHandler<JALBERIO.Utilities.Collections.NotifyCollectionEventArgs>(LedConditions_Removed);
            }
        }

        public void RefreshAssociations()
        {
            foreach (TreeNode ledNode in RootNode.Nodes)
            {
                // If the button node is not expanded nodes.count will count 0.
                if (ledNode.Nodes.Count > 0)
                {
                    ApplicationLedConditionNode buttonActionNode = ledNode.Nodes[0] as ApplicationLedConditionNode;
                    buttonActionNode.UpdateAssociationText();
                }
            }
        }

        private ApplicationLedNode FindNode(IApplicationLed led)
        {
            foreach (ApplicationLedNode btnNode in RootNode.Nodes)
            {
                if (mNodeFactory.GetAssociatedItem(btnNode) == led)
                    return btnNode;
            }

            return null;
        }


        private void UpdateApplicationButtonNode(ApplicationLedNode ledNode)
        {
            mIsFilling = true;

            tvMain.BeginUpdate();

            IApplicationLed led = ledNode.AssociatedItem;

            ledNode.Nodes.Clear();

            foreach (ILedCondition condition in led.LedConditions)
            {
                ApplicationLedConditionNode conditionNode = new ApplicationLedConditionNode(condition);
                ledNode.Nodes.Add(conditionNode);
            }

            ledNode.Expand();

            tvMain.EndUpdate();

            mIsFilling = false;
        }


        #region IEditor Members

        bool IEditor.Visible
        {
            get { return this.Visible; }
            set { this.Visible = value; }
        }

        bool IEditor.Enabled
        {
            get { return this.Enabled; }
            set { this.Enabled = value; }
        }

        #endregion

        #region ISupportInitialize Members

        public void BeginInit()
        {
        }

        public void EndInit()
        {
        }

        #endregion

        #region ITreeExplorer<IDisplayApplication,ApplicationLedEventArgs> Members

        [Category("Custom")]
        public event EventHandler<ApplicationLedEventArgs> PreviewUserCommand;
        [Category("Custom")]
        public event EventHandler<ApplicationLedEventArgs> UserCommand;
        [Category("Custom")]
        public event EventHandler<MoveCommandEventArgs> PreviewMoveCommand;
        [Category("Custom")]
        public event EventHandler<MoveCommandEventArgs> MoveCommand;

        #endregion

        private ApplicationLedNodeFactory mNodeFactory = new ApplicationLedNodeFactory();
        private IDisplayApplication mApplication;
        private bool mIsFilling;

        private void FillTree()
        {
            mIsFilling = true;

            tvMain.BeginUpdate();
            tvMain.Nodes.Clear();

            if (mApplication == null)
                return;

            TreeNode button = mNodeFactory.CreateTreeNode(mApplication);
            button.Text = "LEDs";
            tvMain.Nodes.Add(button);

            foreach (IApplicationLed led in mApplication.ApplicationLeds)
            {
                TreeNode ledNode = mNodeFactory.CreateTreeNode(mApplication.Display, led);
                led.LedConditions.Removed -= new EventHandler<JALBERIO.Utilities.Collections.NotifyCollectionEventArgs>(LedConditions_Removed);
                led.LedConditions.Removed += new EventHandler<JALBERIO.Utilities.Collections.NotifyCollectionEventArgs>(LedConditions_Removed);
                button.Nodes.Add(ledNode);
            }

            tvMain.SelectedNode = button;
            tvMain.ExpandAll();
            tvMain.EndUpdate();

            mIsFilling = false;
        }

        private void LedConditions_Removed(object sender, EventArgs e)
        {
            if (!mIsFilling)
                FillTree();
        }

        private void tvMain_AfterSelect(object sender, TreeViewEventArgs e)
        {
            InvokeCommand(CommandType.Select, InvokeMode.Default);
        }

        private void InvokeCommand(CommandType commandType, InvokeMode mode)
        {
            ApplicationLedEventArgs eventArgs = RaiseEvent(commandType, tvMain.SelectedNode, mode);

            if (!eventArgs.CanExecute)
                return;

            switch (commandType)
            {
                case CommandType.Load:
                case CommandType.Delete:
                case CommandType.Duplicate:
                case CommandType.Export:
                case CommandType.Refresh:
                case CommandType.Preferences:
                case CommandType.Properties:
                case CommandType.Copy:
                case CommandType.Rename:
                case CommandType.Save:
                case CommandType.MUIClick:
                case CommandType.RGBClick:

                case CommandType.New:
                case CommandType.Cut:
                case CommandType.Paste:
                case CommandType.Up:
                case CommandType.Down:
                case CommandType.SelectAllRGBButtons:
                default:
                    throw new ArgumentException("CommandType not supported: " + commandType.ToString());

                case CommandType.Select:
                    break;
            }
        }

        private ApplicationLedEventArgs RaiseEvent(
            CommandType commandType,
            TreeNode node,
            InvokeMode mode)
        {
            ApplicationLedEventArgs eventArgs = mNodeFactory.CreateEventArgument(commandType, node);

            // Raise a preview event if not disabled.
            if (PreviewUserCommand != null && mode == InvokeMode.Default)
                PreviewUserCommand(this, eventArgs);

            if (mode == InvokeMode.NoPreview)
                eventArgs.CanExecute = true;

            if (eventArgs.CanExecute && UserCommand != null)
            {
                try
                {
                    UserCommand(this, eventArgs);
                }
                finally
                {
                }
            }

            return eventArgs;
        }

        private TreeNode RootNode
        {
            get { return tvMain.Nodes[0]; }
        }


        private void InitializeListViewImages( IDisplay display )
        {
            ResourceSet resourceSet = Resources.Leds.LedImages.ResourceManager.GetResourceSet( Thread.CurrentThread.CurrentCulture, true, true );

            foreach (System.Collections.DictionaryEntry res in resourceSet)
            {
                String key = res.Key.ToString();

                if (key.StartsWith(display.Name))
                {
                    ilMain.Images.Add(key, (System.Drawing.Icon)res.Value);
                }
            }
        }
    }
}
