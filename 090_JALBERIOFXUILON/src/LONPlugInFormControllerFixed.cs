/*
 * Drives the LON plug-in form for fixed-map profiles, where each NV and CP item of the profile is
 * shown as a grid row whose combo picks the network point it is bound to. Load builds a pool of
 * free network points keyed by PointKey, loads the four tab pages, adds one row per NV item and
 * then one per CP item, and fills the combos. Load must run before UpdateName or the populate
 * helpers, because they read the points tab it sets. The free pool is shared state: binding a
 * point in UpdateName takes it out of the pool and every other combo loses its name, while
 * unbinding puts it back and compatible rows are rebuilt. ApplyChanges snapshots the edited
 * profile as OutProfile, and the XIF and documentation commands write files from the current
 * profile.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using JALBERIO.Common.Items;
using JALBERIO.Common.Network;
using JALBERIO.Common.Network.LON;
using JALBERIO.Common.UoM;
using JALBERIO.FX.Profiles.LON;
using JALBERIO.FX.UI.LON.Control;
using JALBERIO.FX.UI.LON.Exception;
using JALBERIO.FX.Profiles;
using JALBERIO.FX.Types;
using JALBERIO.Common;
using JALBERIO.Common.Utilities;


namespace JALBERIO.FX.UI.LON
{
    /// <summary>
    /// Summary description for LONPlugInFormController.
    /// </summary>
    public class LONPlugInFormControllerFixed : BaseLONPlugInFormController
    {
        private LONProfile _profile;
        private TypeBuilderEx _typeBuilder;
        private DBConnections _connections;

        public override LONProfile OutProfile
        {
            get{ return _OutProfile;}
        }
        /// <summary>
        /// Stays null until ApplyChanges stores a clone of the working profile here.
        /// </summary>
        private LONProfile _OutProfile = null;
        private INetworkProfile _networkProfile = null;
        private String _deviceName = "";
        /// <summary>
        /// Network points not bound to any row, keyed by PointKey; a combo lists only names from
        /// this pool, plus its own bound name.
        /// </summary>
        private Dictionary<string,INetworkItem> _networkItemsFree = new Dictionary<string,INetworkItem>();
        private MeasureSystem _measureSystem = MeasureSystem.Undefined;

        #region Constructors

        /// <summary>
        /// Only stores its arguments; nothing is checked until Load, which rejects a null network
        /// profile or a null LON profile.
        /// </summary>
        public LONPlugInFormControllerFixed(INetworkProfile networkProfile, LONProfile profile, String deviceName, MeasureSystem measureSystem, TypeBuilderEx typeBuilder, DBConnections connections)
        {
            _networkProfile = networkProfile;
            _profile = profile;
            _deviceName = deviceName;
            _measureSystem = measureSystem;
            _typeBuilder = typeBuilder;
            _connections = connections;
        }
        #endregion

        //*************************************************
        // PROPIEDADES
        /// <summary>
        /// Retorno del profile trabajado en los tabs
        /// </summary>
        public override LONProfile Profile
        {
            get { return _profile; }
        }

		public override String DeviceName
		{
			get { return _deviceName;}
		}

        public override MeasureSystem MeasureSystem
        {
            get{ return _measureSystem; }
        }

        public override TypeBuilderEx TypeBuilder
        {
            get{ return _typeBuilder; }
        }

        /// <summary>
        /// Carga de los tabsheet con los datos de la informacion del profile
        /// </summary>
        /// <param name="theForm">formulario con los tabsheet a inicializar</param>
        public override void Load(LONPlugInForm theForm, DBConnections connections)
        {
            // Both profiles are required, since Load reads from each of them below.
            if(_networkProfile == null || _profile == null)
            {
                throw new LONUIException(LONUIException.eLONUIExceptionExceptionType.ArgumentNull);
            }

            // Clase de Control correcta?
            if(_profile.Type != eLONProfileType.FixedMap)
            {
                throw new LONUIException(LONUIException.eLONUIExceptionExceptionType.ArgumentNull);
            }

            int i;
            // aux ends up holding only the points that no NV or CP item is bound to, and it is
            // handed to each row; the free pool, by contrast, still holds every point until
            // pPopulatePointNameList removes the bound ones.
            Dictionary<string, INetworkItem> aux = new Dictionary<string, INetworkItem>();

            //cargo todos los puntos de la red
            for(i=0; i<_networkProfile.NetworkItems.Count; i++)
            {
                // Dictionary.Add throws on a repeated key, so every network point's PointKey must
                // be unique.
                _networkItemsFree.Add(_networkProfile.NetworkItems[i].PointKey, _networkProfile.NetworkItems[i]);
                aux.Add(_networkProfile.NetworkItems[i].PointKey, _networkProfile.NetworkItems[i]);
            }

            //remuevo los que estan realmente aplicados
            ILONNetworkItem lonItem;
            foreach(ILONNetworkNV nv in _profile.NVItems)
            {
                lonItem = (ILONNetworkItem)nv;
                // Items with no bound point have nothing to remove from aux.
                if(lonItem.NetworkItem == null) continue;

                if(aux.ContainsKey(lonItem.NetworkItem.PointKey))
                    aux.Remove(lonItem.NetworkItem.PointKey);
            }

            foreach(ILONNetworkCP cp in _profile.CPItems)
            {
                lonItem = (ILONNetworkItem)cp;
                if(lonItem.NetworkItem == null) continue;

                if(aux.ContainsKey(lonItem.NetworkItem.PointKey))
                    aux.Remove(lonItem.NetworkItem.PointKey);
            }

            // TAB POINTS

            _pagePoints = theForm.GetTabPagePoints();
            _pagePoints.GetNetworkItemGrid().LONPlugInFormController = this;
            // Each tab gets the profile and this controller before its own Load runs.
            _pagePoints.Profile = _profile;
            _pagePoints.LONPlugInFormController = this;
            _pagePoints.Load();

            // TAB FUNCTIONAL BLOCKS

            _pageFunctionalBlocks = theForm.GetTabPageFunctionalBlocks();
            _pageFunctionalBlocks.Profile = _profile;
            _pageFunctionalBlocks.LONPlugInFormController = this;
            _pageFunctionalBlocks.Load();

            // TAB PROGRAM ID

            _pageProgramID = theForm.GetTabPageProgramID();
            _pageProgramID.Profile = _profile;
            _pageProgramID.LONPlugInFormController = this;
            _pageProgramID.Load();

            // TAB NETWORK TUNING

            _pageNetworkTuning = theForm.GetTabPageNetworkTuning();
            _pageNetworkTuning.Profile = _profile;
            _pageNetworkTuning.LONPlugInFormController = this;
            _pageNetworkTuning.Load();

            // MAP

            m_oListTabs.Add(_pagePoints);
            m_oListTabs.Add(_pageFunctionalBlocks);
            m_oListTabs.Add(_pageProgramID);
            m_oListTabs.Add(_pageNetworkTuning);

            DataGridViewPoint grid = _pagePoints.GetNetworkItemGrid();
            grid.LONPlugInFormController = this;

            // Rows are added before the combos are filled, because pPopulatePointNameList walks
            // grid.Rows.
            for (i = 0; i < Profile.NVItems.Count; i++)
                grid.Rows.Add(new DataGridViewRowFixedMap(Profile, _networkProfile, Profile.NVItems[i], _measureSystem, aux));
            
            for (i = 0; i < Profile.CPItems.Count; i++)
                grid.Rows.Add(new DataGridViewRowFixedMap(Profile, _networkProfile, Profile.CPItems[i], _measureSystem, aux));

            pPopulatePointNameList();

            grid.CustomSort();
        }

        /// <summary>
        /// Rebinds a row's LON item to the free network point whose display name is newValue, or
        /// leaves it unbound when newValue is null or empty.
        /// </summary>
        public void UpdateName(
            DataGridViewRowPoint row,
            string newValue)
        {
            DataGridViewPoint grid = _pagePoints.GetNetworkItemGrid();

            LONNetworkItem lonItem = (LONNetworkItem)row.LONNetworkItem;

            // Let's update free nodes
            if(lonItem.NetworkItem != null)
            {
                // The old point goes back into the free pool first, so the rebuild below offers
                // its name again in every row with the same permanence, type and direction.
                _networkItemsFree.Add(lonItem.NetworkItem.PointKey, lonItem.NetworkItem);
                pPopulatePointNameListWithFilter(lonItem);
                lonItem.OnTheNetwork = false;
            }
            // The item is left unbound here and is bound again only if a free point with the new
            // name is found.
            lonItem.NetworkItem = null;

            if(newValue != null && newValue != "")
            {
				INetworkItem item = this.pGetNetworkItemFromName(newValue);
                if(item != null)
                {
                    // Taking the point out of the pool stops it from being offered or picked
                    // again.
                    _networkItemsFree.Remove(item.PointKey);
                    lonItem.NetworkItem = item;
                    lonItem.OnTheNetwork = true;

                    ILONNetworkItem lonItemGrid;
                    DataGridViewComboBoxCell cell;
                    for(int i=0; i < grid.Rows.Count; i++)
                    {
                        lonItemGrid = ((DataGridViewRowFixedMap)grid.Rows[i]).LONNetworkItem;
                        cell = (DataGridViewComboBoxCell)grid.Rows[i].Cells[0];
                            
                        if(lonItemGrid == lonItem)
                            continue;

                        // A combo left with only the blank entry has no point to choose, so it is
                        // greyed out and locked; for example, a row offering "" and "Temp1" drops
                        // to "" once another row takes Temp1.
                        cell.Items.Remove(newValue);
                        if(cell.Items.Count == 1)
                        {
                            // Actualizamos el estilo por nodos no disponibles
                            cell.Style.ForeColor = DataGridViewRowPoint.GetForeColor();
                                cell.Style.SelectionForeColor = DataGridViewRowPoint.GetForeColor();
                            cell.Style.BackColor = DataGridViewRowPoint.GetBackColorDisable();
                            cell.Style.SelectionBackColor = DataGridViewRowPoint.GetBackColorDisable();
                            cell.ReadOnly = true;
                        }
                    }
                }
            }

            // Column 4 holds the on-the-network checkbox, which mirrors OnTheNetwork and is true
            // only after a successful bind.
            DataGridViewCheckBoxCellExt checkboxCell = (DataGridViewCheckBoxCellExt)row.Cells[4];
            if (checkboxCell != null)
            {
                checkboxCell.Value = lonItem.OnTheNetwork;
            }

            // Read-only flags may have changed in either direction, so the drop-down buttons are
            // refreshed on all rows.
            this.pUpdateComboStyle();

        }

        /// <summary>
        /// Hides the drop-down button on read-only combos and shows it on editable ones, so locked
        /// cells don't look selectable.
        /// </summary>
        private void pUpdateComboStyle()
        {
            DataGridViewPoint grid = _pagePoints.GetNetworkItemGrid();

            DataGridViewComboBoxCell cell;
            foreach (DataGridViewRow row in grid.Rows)
            {
                cell = (DataGridViewComboBoxCell)row.Cells[0];
                if (cell.ReadOnly)
                    cell.DisplayStyle = DataGridViewComboBoxDisplayStyle.Nothing;
                else
                    cell.DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton;
            }
        }

        /// <summary>
        /// Obtiene el item en base al pointKey
        /// </summary>
        /// <param name="pointKey">pointKey del item a retornar</param>
        /// <returns>item indicado, Null si no lo encuentra</returns>
        private ILONNetworkItem pGetNetworkItemFromPointKey(String pointKey)
        {
            int i;

            for(i=0; i<_profile.NVItems.Count; i++)
            {
                if (_profile.NVItems[i].NetworkItem.PointKey == pointKey)
                {
                    return (ILONNetworkItem)_profile.NVItems[i];
                }
            }

            for(i=0; i<_profile.CPItems.Count; i++)
            {
                if (_profile.CPItems[i].NetworkItem.PointKey == pointKey)
                {
                    return (ILONNetworkItem)_profile.CPItems[i];
                }
            }

            return null;
        }

		/// <summary>
		/// Obtiene el network Item en base al nombre
		/// </summary>
		/// <param name="itemName">nombre del item</param>
		/// <returns>networkItem si exite</returns>
		private INetworkItem pGetNetworkItemFromName(String itemName)
		{
			int i;
			// Points are matched by display Name, not PointKey; the first free item with that
			// name wins.
			for(i=0; i<((NetworkProfile)this._networkProfile).NetworkItems.Count; i++)
			{
				// Returns null when the name exists only on points that are already bound, so
				// UpdateName then leaves the row unbound.
				if(((NetworkProfile)this._networkProfile).NetworkItems[i].Name == itemName &&
				   _networkItemsFree.ContainsKey(((NetworkProfile)this._networkProfile).NetworkItems[i].PointKey))
				{
					return ((NetworkProfile)this._networkProfile).NetworkItems[i];
				}
			}

			return null;
		}

        /// <summary>
        /// Carga los nombres de los puntos en el combo del grid
        /// </summary>
        private void pPopulatePointNameList()
        {
            DataGridViewPoint grid = _pagePoints.GetNetworkItemGrid();
            DataGridViewRowFixedMap row;
            DataGridViewRowFixedMap otherRow;
            DataGridViewComboBoxCell cell;
            DataGridViewComboBoxCell otherCell;
            ILONNetworkItem lonItem;
            INetworkItem titem;

            // First pass: each combo gets a blank entry plus the name of every pooled point with
            // the same permanence, type ID and direction as the row's item; bound points are still
            // in the pool at this stage, so their names are listed too.
            for(int i=0; i<grid.Rows.Count; i++)
            {
                row = (DataGridViewRowFixedMap)grid.Rows[i];
                lonItem = row.LONNetworkItem;
                cell = row.GetPointNameCell();
                cell.Items.Add("");

                foreach(KeyValuePair<string, INetworkItem> kv in _networkItemsFree)
                {
                    titem = kv.Value;
                    if (lonItem.IsPermanent == titem.IsPermanent &&
                        titem.Type.NumericID == lonItem.Type.NumericID &&
                        titem.Direction == lonItem.Direction)
                    {
                        cell.Items.Add(titem.Name);
                    }
                }

            }

            // Vuelvo a escanear los items seteando lo que ya esta configurado
            // y removiendo lo q ya esta en la lista
            DataGridViewCheckBoxCellExt checkboxCell;
            // Second pass, for example: rows R0 and R1 both list "", A and B; R0 is bound to A, so
            // its value becomes A, A leaves the pool, and R1 drops to "" and B.
            for (int i = 0; i < grid.Rows.Count; i++)
            {
                row = (DataGridViewRowFixedMap)grid.Rows[i];
                cell = row.GetPointNameCell();
                lonItem = row.LONNetworkItem;

                if (lonItem.NetworkItem != null)
                {
                    // Seteamos flag
                    cell.ReadOnly = false;
                    cell.Style.BackColor = System.Drawing.Color.White;
                    cell.Style.SelectionBackColor = System.Drawing.Color.White;

                    cell.Value = lonItem.NetworkItem.Name;
                    // Bound points are removed from the pool here rather than in Load, which is
                    // why the first pass also sees them.
                    _networkItemsFree.Remove(lonItem.NetworkItem.PointKey);

                    checkboxCell = (DataGridViewCheckBoxCellExt)row.Cells[4];
                    if (checkboxCell != null)
                    {
                        checkboxCell.Value = ((LONNetworkItem)lonItem).OnTheNetwork;
                    }

                    // Removemos de los otros combos el nombre del item
                    // porque ya se seteo
                    for (int j = 0; j < grid.Rows.Count; j++)
                    {
                        if (j == i)
                            continue;

                        otherRow = (DataGridViewRowFixedMap)grid.Rows[j];
                        otherCell = otherRow.GetPointNameCell();
                        // Removal is by name, so points that share one display name disappear
                        // together from the other combos.
                        otherCell.Items.Remove(lonItem.NetworkItem.Name);
                    }

                }

            }
        }

        /// <summary>
        /// Rebuilds, from the current free pool, the combo list of every row whose item matches the
        /// given item in permanence, type ID and direction.
        /// </summary>
        private void pPopulatePointNameListWithFilter(ILONNetworkItem item)
        {
            ILONNetworkItem lonItem;
            DataGridViewPoint grid = _pagePoints.GetNetworkItemGrid();
            DataGridViewRowFixedMap row;
            DataGridViewComboBoxCell cell;

            string currentValue;
            INetworkItem titem;
            for (int i = 0; i < grid.Rows.Count; i++)
            {
                row = (DataGridViewRowFixedMap)grid.Rows[i];
                lonItem = row.LONNetworkItem;
                if (item.IsPermanent == lonItem.IsPermanent &&
                    lonItem.Type.NumericID == item.Type.NumericID &&
                    lonItem.Direction == item.Direction)
                {
                    cell = row.GetPointNameCell();
                    // The current choice is saved before Clear so it can be restored if it is no
                    // longer in the pool.
                    currentValue = Convert.ToString(cell.Value);
                    cell.Items.Clear();
                    cell.Items.Add("");

                    foreach (KeyValuePair<string, INetworkItem> kv in _networkItemsFree)
                    {
                        titem = kv.Value;
                        if (item.IsPermanent == titem.IsPermanent &&
                            titem.Type.NumericID == item.Type.NumericID &&
                            titem.Direction == item.Direction)
                        {
                            // Names already listed are skipped, so points that share a display
                            // name show only once.
                            if (cell.Items.Contains(titem.Name))
                            {
                                continue;
                            }
                            else
                            {
                                cell.Items.Add(titem.Name);
                                // A row is unlocked only when at least one name is added;
                                // system-variable rows get the names but keep their existing style
                                // and read-only state.
                                if (!((LONNetworkItem)lonItem).IsSystemVariable)
                                {
                                    cell.Style.ForeColor = DataGridViewRowPoint.GetForeColor();
                                    cell.Style.SelectionForeColor = System.Drawing.Color.White;
                                    cell.Style.BackColor = DataGridViewRowPoint.GetBackColorEnable();
                                    cell.Style.SelectionBackColor = DataGridViewRowPoint.GetBackColorEnable();
                                    cell.ReadOnly = false;
                                }
                            }
                        }
                    }
                    if (currentValue != null && currentValue != "")
                    {
                        // A row's own bound point is not in the pool, so its name is added back
                        // and selected to keep the cell showing it.
                        if (!cell.Items.Contains(currentValue))
                        {
                            cell.Items.Add(currentValue);
                            cell.Value = currentValue;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Snapshots the working profile as OutProfile; it always returns true.
        /// </summary>
        public override bool ApplyChanges()
        {
            _OutProfile = (LONProfile)_profile.Clone();
            bool retValue = true;

            return retValue; 
        }

        /// <summary>
        /// Writes a XIF file for the current profile plus a companion UCPTs XML, but only if the
        /// profile validates; otherwise the validator's error text is shown.
        /// </summary>
        public override void GenerateXifFile()
        {
            String errorDesc = String.Empty;
            LONProfileValidator profValidator = null;

            if(this.Profile.IsValid(ref errorDesc, ref profValidator))
            {
                SaveFileDialog saveFileDialog = new SaveFileDialog();
                saveFileDialog.Filter = "XIF files|*.XIF";
				DialogResult result = saveFileDialog.ShowDialog();
				// Cancelling the dialog stops before any synchronisation or file writing.
				if ( result != DialogResult.OK )
					return;
				
				Syncronizer syncronizer = Syncronizer.CreateInstance(_networkProfile, Profile);
				// CP self-documentation is synchronised with the measure system before either file
				// is written.
				syncronizer.SyncronizeCPSelfDocs(MeasureSystem);
                
                String fileName = saveFileDialog.FileName;
				// The whole path is upper-cased and .XIF is replaced by _UCPTS.XML; for example,
				// C:\out\dev.xif becomes C:\OUT\DEV_UCPTS.XML.
				fileName = fileName.ToUpper().Replace(".XIF", "_UCPTS.XML");
                new LONFactory().CreateUCPTsBuilder(this.Profile, (JALBERIO.Common.UoM.eMeasureSystem)this.MeasureSystem).SaveBackwardCompatibility(fileName);

				// Only the part after the last backslash is kept, for example DEV_UCPTS.XML, and
				// it is stored on the profile before the profile is passed to XifBuilder.
				Profile.CPUserFile = fileName.Substring(fileName.LastIndexOf('\\') + 1);

                // The XIF itself uses the path exactly as chosen in the dialog, not the
                // upper-cased one.
                XifBuilder xif = new XifBuilder(_connections, saveFileDialog.FileName, _deviceName);
                fileName = xif.Save(_networkProfile, Profile);
				// An empty name returned by Save means no file was written, so no confirmation is
				// shown.
				if ( fileName != String.Empty )
					MessageBox.Show("XIF File \"" + fileName + "\" generated correctly","Information", MessageBoxButtons.OK,MessageBoxIcon.Information);
            }
            else
            {
                MessageBox.Show("Unable to generate XIF File, Error description: " + errorDesc,"Error", MessageBoxButtons.OK,MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Asks for a .DOC or .RTF target and writes the profile's documentation there using the
        /// current measure system; the result of Write picks the message, and any exception thrown
        /// by Write is shown as an error.
        /// </summary>
        public override void ShowDocumentation()
        {
            SaveFileDialog saveFileDialog = new SaveFileDialog();
            saveFileDialog.Filter = "Word files (*.DOC)|*.DOC|Rich Text files (*.RTF)|*.RTF" ;
			DialogResult result = saveFileDialog.ShowDialog();
			if ( result != DialogResult.OK )
				return;
				
			DocumentationBuilder docBuilder = new DocumentationBuilder(this.Profile, saveFileDialog.FileName, this.MeasureSystem);

            try
            {
                if(docBuilder.Write())
                    MessageBox.Show("Documentation File generated correctly", "Save File", MessageBoxButtons.OK);
                else
                    MessageBox.Show("Documentation File not generated", "Save File", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
            catch(System.Exception ex)
            {
                MessageBox.Show(ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }
    }
}
