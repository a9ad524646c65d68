/*
 * Keeps a WinForms MetroGrid of load assets in step with three things: the in-memory shipping
 * detail list OperatorInterfaceForm.selectedShipList, the database and the parent form's map
 * markers. AddBoatToGrid adds rows and stores each row's Asset in its Tag. Rows are found again by
 * AssetId, or, for items whose tag type is Unknown, by Model compared with a detail's RowPointer.
 * UpdateAssetLoadStatus applies status changes: it recolors rows and rewrites their SELECT/LOAD
 * labels through setRowState. Grid clicks move details between Ready, picked up and Loaded and
 * persist them through CoreDatabaseControl, while assetSelected and selectedAsset hold the asset
 * this station has picked up and decide whether other rows offer SELECT or show "...".
 */
using ZalraRex;
using RenroVo.Zalrero.TagStructure;
using RenleTro.Zalrero.Core;
using RenleTro.Zalrero.Core.Shipping;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using TagType = RenroVo.Zalrero.TagStructure.Zalrero128.TagType;

namespace AlbeRia
{
	/// <summary>
	/// Must be built after the grid's columns exist, because it keeps their indexes and subscribes
	/// to grid events at once. All work happens in grid event handlers or in public calls from the
	/// form.
	/// </summary>
	class BoatGridManager
    {
        /// <summary>
        /// Pixel height given to the column header. It is the whole grid height when there are no
        /// rows, and it is added on top of the row area when more than five rows show.
        /// </summary>
        private const int GRID_COLUMN_HEIGHT = 16;
        /// <summary>
        /// Used twice. AddBoatToGrid enlarges each new row by it, and UpdateBoatGridHeight
        /// multiplies the already enlarged Rows[0].Height by it again.
        /// </summary>
        private const double ROW_HEIGHT_MULTIPLIER = 1.5;

        private OperatorInterfaceForm _parentForm;
        private MetroFramework.Controls.MetroGrid _boatGrid;
        private CoreDatabaseControl _coreDatabaseControl;

        /// <summary>
        /// Indexes into _boatGrid.Columns supplied by the caller. Every handler compares
        /// e.ColumnIndex against these, so they must agree with the value order AddBoatToGrid
        /// passes to Rows.Add.
        /// </summary>
        private int _boatStatusColumnIndex;
        private int _markerVisibleColumnIndex;
        private int _hinNumberColumnIndex;
        private int _boatTypeColumnIndex;
        private int _removeMarkerColumnIndex;

        /// <summary>
        /// These two columns hold text labels ("LOAD", "UNLOAD", "SELECT", "UNSELECT" or "...")
        /// that setRowState writes and _boatGrid_CellClick reads. A "..." label turns the click on
        /// that cell off.
        /// </summary>
        private int _loadAssetColumnIndex;
        private int _selectAssetColumnIndex;

        // this is for if an asset has been selected for loading
        public static bool assetSelected = false;
        /// <summary>
        /// The asset picked up at this station: its AssetId for tagged assets, or its Model for
        /// Unknown-tag items, since findShipDetailByAsset matches those against RowPointer. The
        /// flag above is static and so shared by every manager, while this string belongs to one
        /// instance.
        /// </summary>
        public string selectedAsset = "";

        /// <summary>
        /// Marker icon URLs built once from the configured icon base URL. Yellow marks picked up,
        /// blue marks ready and green marks loaded, matching the row colors Yellow, DarkCyan and
        /// Green used below.
        /// </summary>
        public string yellowMarker = AppConfigManager.Configuration.GoogleMapsIconURL + "/yellow-dot.png";
        public string greenMarker = AppConfigManager.Configuration.GoogleMapsIconURL + "/green-dot.png";
        public string blueMarker = AppConfigManager.Configuration.GoogleMapsIconURL + "/blue-dot.png";

        /// <summary>
        /// Stores the form, grid and database links and the column indexes, then subscribes seven
        /// grid events. RowsAdded and RowsRemoved keep the grid's height in step with its row count
        /// through UpdateBoatGridHeight.
        /// </summary>
        public BoatGridManager(OperatorInterfaceForm parentForm
                                , MetroFramework.Controls.MetroGrid boatGrid
                                , CoreDatabaseControl coreDatabaseControl
                                , int boatStatusColumnIndex
                                , int markerVisibleColumnIndex
                                , int hinNumberColumnIndex
                                , int removeMarkerColumnIndex
                                , int loadAssetColumnIndex
                                , int selectAssetColumnIndex
                                , int boatTypeColumnIndex)
        {
            _parentForm = parentForm;
            _boatGrid = boatGrid;
            _coreDatabaseControl = coreDatabaseControl;

            _boatTypeColumnIndex = boatTypeColumnIndex;
            _boatStatusColumnIndex = boatStatusColumnIndex;
            _markerVisibleColumnIndex = markerVisibleColumnIndex;
            _hinNumberColumnIndex = hinNumberColumnIndex;
            _removeMarkerColumnIndex = removeMarkerColumnIndex;
            _loadAssetColumnIndex = loadAssetColumnIndex;
            _selectAssetColumnIndex = selectAssetColumnIndex;

            // Attach event handlers
            _boatGrid.CellValueChanged += new DataGridViewCellEventHandler(_boatGrid_CellValueChanged);
            _boatGrid.SelectionChanged += new EventHandler(_boatGrid_SelectionChanged);
            // This handler commits a checkbox click at once. That way CellValueChanged fires
            // immediately instead of waiting for the cell to lose focus.
            _boatGrid.CurrentCellDirtyStateChanged += new EventHandler(_boatGrid_CurrentCellDirtyStateChanged);
            _boatGrid.CellClick += new DataGridViewCellEventHandler(_boatGrid_CellClick);
            _boatGrid.CellPainting += new DataGridViewCellPaintingEventHandler(_boatGrid_CellPainting);
            _boatGrid.RowsAdded += new DataGridViewRowsAddedEventHandler(_boatGrid_RowsAdded);
            _boatGrid.RowsRemoved += new DataGridViewRowsRemovedEventHandler(_boatGrid_RowsRemoved);
        }

        /// <summary>
        /// Linear scan comparing each row Tag's AssetId with assetID; the first hit returns true.
        /// Any exception during the scan is traced and reported as false, the same answer as "not
        /// found".
        /// </summary>
        public bool AssetExistsInList(string assetID)
        {
            try
            {
                foreach (DataGridViewRow row in _boatGrid.Rows)
                {
                    Asset asset = row.Tag as Asset;

                    if (asset.AssetId == assetID)
                    {
                        return true;
                    }
                }

                return false;
            }
            catch (Exception ex)
            {
                new TraceEntry("Unexpected exception in AssetExistsInList(" + assetID + "): " + ex.Message, System.Diagnostics.TraceLevel.Error, "System");
                return false;
            }
        }

        /// <summary>
        /// True only when the grid has no rows. An exception is traced and also gives false.
        /// </summary>
        public bool IsEmpty()
        {
            try
            {
                return _boatGrid.RowCount == 0;
            }
            catch (Exception ex)
            {
                new TraceEntry("Unexpected exception in IsEmpty(): " + ex.Message, System.Diagnostics.TraceLevel.Error, "System");
                return false;
            }
        }

        /// <summary>
        /// Copies only Latitude and Longitude into the Asset held in each matching row's Tag, and
        /// no cell is repainted. _boatGrid_CellClick reads these values from the Tag when the HIN
        /// cell is clicked to center the map.
        /// </summary>
        public void UpdateAsset(Asset asset)
        {
            try
            {
                foreach (DataGridViewRow row in _boatGrid.Rows)
                {
                    Asset boatTag = row.Tag as Asset;

                    // Rows with no Asset tag are skipped, so one untagged row does not stop the
                    // update.
                    if (boatTag == null)
                        continue;
                    
                    if (boatTag.AssetId == asset.AssetId)
                    {
                        boatTag.Latitude = asset.Latitude;
                        boatTag.Longitude = asset.Longitude;
                    }
                }
            }
            catch (Exception ex)
            {
                DialogResult result = MetroFramework.MetroMessageBox.Show(_parentForm, "Failed to update asset " + asset.AssetId + " : " + ex.Message, "Update Asset", MessageBoxButtons.OK, MessageBoxIcon.Error);
                new TraceEntry(string.Format("UpdateAsset error dialog result: {0}", result), System.Diagnostics.TraceLevel.Error, "System");
            }
        }

        /// <summary>
        /// Sets both parts of the selection state together. Because assetSelected is static, the
        /// flag changes for every BoatGridManager, while selectedAsset changes only for this one.
        /// </summary>
        public void SetSelectedAsset(string AssetID, bool isAssetSelected)
        {
            selectedAsset = AssetID;
            assetSelected = isAssetSelected;
        }

        /// <summary>
        /// Applies a new load status to every row whose Asset has the given AssetId, or whose Model
        /// equals rowPointer (the key for Unknown-tag items). Each matched row gets its status cell
        /// and Asset updated, and so does its ShippingDtl in selectedShipList. For tagged assets
        /// the map marker is replaced, and the cells are colored and labelled through setRowState.
        /// A row with no ShippingDtl only gets its status cell and Asset.LoadStatus changed.
        /// </summary>
        public void UpdateAssetLoadStatus(string assetID, string newLoadStatus, string rowPointer)
        {
            try
            {
                List<DataGridViewRow> gridRows = new List<DataGridViewRow>();

                foreach (DataGridViewRow row in _boatGrid.Rows)
                {
                    // Every row's DefaultCellStyle is reset on each call, matching or not.
                    // Per-cell Style colors set earlier still take precedence over it.
                    row.DefaultCellStyle = _boatGrid.DefaultCellStyle;

                    Asset boatTag = row.Tag as Asset;

                    if (boatTag == null)
                        continue;

                    // Both keys are tried, so one call can reach a tagged asset by AssetId and an
                    // item by its RowPointer. Several rows may match, and each one is updated in
                    // the second loop.
                    if (boatTag.AssetId == assetID)
                    {
                        gridRows.Add(row);
                    }
                    else if (boatTag.Model == rowPointer)
                    {
                        gridRows.Add(row);
                    }
                }

                if (gridRows.Count == 0)
                {
                    //This could be valid behavior, because we only add boats to the grid that are on the LoadShipDtl table.
                    // Asset coming from the locator might not be on the load, but we will still update the server with its location
                    return;
                }

                foreach (DataGridViewRow gridRow in gridRows)
                {
                    Asset boatTag = gridRow.Tag as Asset;

                    boatTag.LoadStatus = newLoadStatus;
                    gridRow.Cells[_boatStatusColumnIndex].Value = newLoadStatus;

                    // Start from the grid defaults. Only the three known statuses below replace
                    // them, so any other status repaints the row in the default colors.
                    Color backColor = _boatGrid.DefaultCellStyle.BackColor;
                    Color foreColor = _boatGrid.DefaultCellStyle.ForeColor;

                    // findShipDetailByAsset returns the selectedShipList element itself, so the
                    // AssetShipStatus assignments below change the in-memory list directly.
                    ShippingDtl shipDtl = findShipDetailByAsset(boatTag);

                    if(boatTag != null && shipDtl != null)
                    {
                        // The trace wording depends on tag type: tagged assets are named by
                        // HIN_VIN, items by Description and RowPointer.
                        if(boatTag.TagType != TagType.Unknown)
                        {
                            new TraceEntry("Received core callback to internally update the ship status of asset: " + shipDtl.HIN_VIN + " to " + "\"" + newLoadStatus + "\"", System.Diagnostics.TraceLevel.Info, "System");
                        }
                        else
                        {
                            new TraceEntry("Received core callback to internally update the ship status of item: " + shipDtl.Description + " to : " + "\"" + newLoadStatus + "\"" + " (RowPointer: " + shipDtl.RowPointer + ")", System.Diagnostics.TraceLevel.Info, "System");
                        }
                    }

                    if (shipDtl != null)
                    {
                        // Picked up turns the row yellow. Only the row that is this station's
                        // selected asset, matched by AssetId or Model, keeps UNSELECT/LOAD; any
                        // other picked-up row shows "..." in both label cells, so it can be
                        // neither selected nor loaded here.
                        if (newLoadStatus == AppConfigManager.Configuration.LoadStatusPickedUp)
                        {
                            shipDtl.AssetShipStatus = AppConfigManager.Configuration.LoadStatusPickedUp;
                            // inUpdateShipDetailStatus also copies the status to any other list
                            // entry that shares this RowPointer.
                            inUpdateShipDetailStatus(shipDtl);
                            if(boatTag.TagType != TagType.Unknown)
                            {
                                // Items (Unknown tag type) have no map marker, so only tagged
                                // assets get their marker replaced.
                                setMarkerColor(boatTag, yellowMarker);
                            }
                            backColor = Color.Yellow;
                            foreColor = Color.Black;
                            if (assetSelected && (selectedAsset == assetID || selectedAsset == boatTag.Model))
                            {
                                setRowState(gridRow.Index, "In Process|UNSELECT|LOAD");
                            }
                            else
                            {
                                setRowState(gridRow.Index, "In Process|...|...");
                            }
                        }
                        else if (newLoadStatus == AppConfigManager.Configuration.LoadStatusReady)
                        {
                            // Ready turns the row cyan and keeps LOAD available. SELECT is offered
                            // only while nothing is selected; otherwise "..." keeps a second
                            // selection from starting.
                            shipDtl.AssetShipStatus = AppConfigManager.Configuration.LoadStatusReady;
                            inUpdateShipDetailStatus(shipDtl);
                            if (boatTag.TagType != TagType.Unknown)
                            {
                                setMarkerColor(boatTag, blueMarker);
                            }
                            backColor = Color.DarkCyan;
                            foreColor = Color.Black;
                            if (!assetSelected)
                            {
                                setRowState(gridRow.Index, "Ready|SELECT|LOAD");
                            }
                            else
                            {
                                setRowState(gridRow.Index, "Ready|...|LOAD");
                            }
                        }
                        else if (newLoadStatus == AppConfigManager.Configuration.LoadStatusLoaded)
                        {
                            // Loaded turns the row green with UNLOAD as the load label. The select
                            // label follows the same assetSelected rule as Ready.
                            shipDtl.AssetShipStatus = AppConfigManager.Configuration.LoadStatusLoaded;
                            inUpdateShipDetailStatus(shipDtl);
                            if (boatTag.TagType != TagType.Unknown)
                            {
                                setMarkerColor(boatTag, greenMarker);
                            }
                            backColor = Color.Green;
                            foreColor = Color.Black;
                            if (!assetSelected)
                            {
                                setRowState(gridRow.Index, "Loaded|SELECT|UNLOAD");
                            }
                            else
                            {
                                setRowState(gridRow.Index, "Loaded|...|UNLOAD");
                            }
                        }

                        // Used for determining the corresponding color and hitting rows on the grid
                        foreach (DataGridViewCell cell in gridRow.Cells)
                        {
                            // The colors go on each cell's own Style, which takes precedence over
                            // the DefaultCellStyle reset at the top of the method.
                            cell.Style.BackColor = backColor;
                            cell.Style.ForeColor = foreColor;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // An exception stops the loop, leaving rows handled earlier updated and later ones
                // untouched. It is shown in a dialog, and the dialog result is traced.
                DialogResult result = MetroFramework.MetroMessageBox.Show(_parentForm, "Failed to update asset load status for asset " + assetID + " : " + ex.Message, "Update Asset Load Status", MessageBoxButtons.OK, MessageBoxIcon.Error);
                new TraceEntry(string.Format("UpdateAssetLoadStatus error dialog result: {0}", result), System.Diagnostics.TraceLevel.Error, "System");
            }
        }

        /// <summary>
        /// Writes a status change to the database. The detail, looked up by asset when none is
        /// passed, is stamped with this station's RFIDStationName as ForkTruck and given the new
        /// AssetShipStatus before CoreDatabaseControl.UpdateShipDetail stores it. AddBoatToGrid and
        /// checkForSelectedAssets later compare that ForkTruck stamp to tell whether a picked-up
        /// asset belongs to this station. The grid is not repainted here.
        /// </summary>
        public void UpdateShipDetailAssetShipStatus(Asset asset, string newLoadStatus, ShippingDtl shipDtlToUpdate = null, string rowPointer = "")
        {
            try
            {
                // If this lookup also finds nothing, the null detail raises an exception at the
                // next line. The catch below reports it in a dialog and nothing is written.
                if (shipDtlToUpdate == null)
                    shipDtlToUpdate = findShipDetailByAsset(asset);

                // When the detail came from selectedShipList, these assignments also change the
                // in-memory list, before and whether or not the database call succeeds.
                shipDtlToUpdate.ForkTruck = AppConfigManager.Configuration.RFIDStationName;

                shipDtlToUpdate.AssetShipStatus = newLoadStatus;

                _coreDatabaseControl.UpdateShipDetail(shipDtlToUpdate);
            }
            catch (Exception ex)
            {
                DialogResult result;
                // The dialog names tagged assets by AssetId and items by Model, the value that
                // items are matched on against RowPointer.
                if (asset.TagType != TagType.Unknown)
                {
                    result = MetroFramework.MetroMessageBox.Show(_parentForm, "Failed to update asset ship status for ship detail with HIN/IN: " + asset.AssetId + " : " + ex.Message, "Update Asset Ship Status", MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
                else
                {
                    result = MetroFramework.MetroMessageBox.Show(_parentForm, "Failed to update asset ship status for ship detail with RowPointer: " + asset.Model + " : " + ex.Message, "Update Asset Ship Status", MessageBoxButtons.OK, MessageBoxIcon.Error);
                }

                new TraceEntry(string.Format("UpdateShipDetailAssetShipStatus error dialog result: {0}", result), System.Diagnostics.TraceLevel.Error, "System");
            }
        }

        /// <summary>
        /// Finds the selectedShipList entry for an asset: tagged assets match HIN_VIN to AssetId,
        /// and Unknown-tag items match RowPointer to Model. The loops do not stop at a hit, so with
        /// duplicates the last matching entry is returned. A list without a match returns null with
        /// no trace; only a null list writes the "Failed to find" trace.
        /// </summary>
        public ShippingDtl findShipDetailByAsset(Asset asset)
        {
            try
            {
                ShippingDtl shipDtl = new ShippingDtl();
                shipDtl = null;

                if (OperatorInterfaceForm.selectedShipList != null)
                {
                    if(asset.TagType != TagType.Unknown)
                    {
                        foreach (ShippingDtl shipDtls in OperatorInterfaceForm.selectedShipList)
                        {
                            if (shipDtls.HIN_VIN == asset.AssetId)
                            {
                                shipDtl = shipDtls;
                            }
                        }
                    }
                    else
                    {
                        foreach (ShippingDtl shipDtls in OperatorInterfaceForm.selectedShipList)
                        {
                            if (shipDtls.RowPointer == asset.Model)
                            {
                                shipDtl = shipDtls;
                            }
                        }
                    }
                    return shipDtl;
                }

                if (asset.TagType != TagType.Unknown)
                {
                    new TraceEntry("Failed to find row in Ship Detail Table for the currently selected load with HIN/VIN : " + asset.AssetId, System.Diagnostics.TraceLevel.Info, "System");
                }
                else
                {
                    new TraceEntry("Failed to find row in Ship Detail Table for the currently selected load with RowPointer : " + asset.Model, System.Diagnostics.TraceLevel.Info, "System");
                }
                return null;
            }
            catch (Exception ex)
            {
                new TraceEntry("Unexpected exception in findShipDetailByAsset: " + ex.Message, System.Diagnostics.TraceLevel.Error, "System");
                return null;
            }
        }

        /// <summary>
        /// Copies newShipDtl's AssetShipStatus into every selectedShipList entry with the same
        /// RowPointer. Later calls to findShipDetailByAsset and areAllAssetsLoaded then see the new
        /// status even before the database is written. Any exception is only traced.
        /// </summary>
        public void inUpdateShipDetailStatus(ShippingDtl newShipDtl)
        {
            try
            {
                foreach (ShippingDtl shipDtls in OperatorInterfaceForm.selectedShipList)
                {
                    if (shipDtls.RowPointer == newShipDtl.RowPointer)
                    {
                        shipDtls.AssetShipStatus = newShipDtl.AssetShipStatus;
                    }
                }
            }
            catch(Exception ex)
            {
                new TraceEntry("Unexpected exception in inUpdateShipDetailStatus: " + ex.Message, System.Diagnostics.TraceLevel.Error, "System");
            }
        }

        /// <summary>
        /// Adds one row per call and stores the Asset in the row's Tag. Cells are filled in order:
        /// id, dealer, model, type, marker checkbox, status, the SELECT and LOAD labels, then "-".
        /// If the asset has no ShippingDtl, it gets a gray row with empty status and labels.
        /// Otherwise the detail's AssetShipStatus sets the map marker, row color and labels, and a
        /// picked-up detail stamped with this station's name restores the selection state.
        /// </summary>
        public void AddBoatToGrid(Asset asset)
        {
            try
            {
                int rowIndex;
                Color backColor = _boatGrid.DefaultCellStyle.BackColor;
                Color foreColor = _boatGrid.DefaultCellStyle.ForeColor;

                ShippingDtl shipDtl = findShipDetailByAsset(asset);

                // No detail means the asset is not on the selected load, or no list exists. The
                // row is still shown, but its status and label cells are empty, so load and select
                // clicks on it find no detail and do nothing.
                if (shipDtl == null)
                {
                    if(asset.TagType != TagType.Unknown)
                    {
                        rowIndex = _boatGrid.Rows.Add
                                                    (
                                                        asset.AssetId,
                                                        asset.Dealer,
                                                        asset.Model,
                                                        asset.Description,
                                                        true,
                                                        "",
                                                        "",
                                                        "",
                                                        "-"
                                                    );
                    }
                    else
                    {
                        // Items get "Item" in the type column, which _boatGrid_CellValueChanged
                        // checks to skip marker handling, and an unchecked marker box.
                        rowIndex = _boatGrid.Rows.Add
                                                    (
                                                        asset.AssetId,
                                                        "",             //no dealer for item
                                                        "",             //no model for item
                                                        "Item",         // Boat type
                                                        false,          // MarkerVisible - no marker for item
                                                        "",
                                                        "",
                                                        "",
                                                        "-"
                                                    );
                    }


                    DataGridViewRow newRow = _boatGrid.Rows[rowIndex];
                    // Enlarges the row by ROW_HEIGHT_MULTIPLIER with truncation: a 22-pixel row
                    // becomes (int)(22 × 1.5) = 33.
                    newRow.Height = (int)(newRow.Height * ROW_HEIGHT_MULTIPLIER);
                    newRow.Tag = asset;

                    foreach (DataGridViewCell cell in newRow.Cells)
                    {
                        // Gray marks an asset that is not on the load. UpdateAssetLoadStatus does
                        // not recolor it later, because coloring there needs a matching
                        // ShippingDtl.
                        cell.Style.BackColor = Color.Gray;
                    }

                    // The warning appears only while a load is selected, judged by the label text
                    // differing from "Load: None".
                    if (_parentForm.lblSelectedLoad.Text != "Load: None")
                    {
                        DialogResult result = MetroFramework.MetroMessageBox.Show(_parentForm, "This asset " + asset.AssetId + " is not assigned to the current load", "Unknown Asset Picked Up", MessageBoxButtons.OK, MessageBoxIcon.Error);
                        new TraceEntry("An asset not on the current load was picked up with HIN/VIN: " + asset.AssetId, System.Diagnostics.TraceLevel.Info, "System");
                    }

                    return;
                }

                // Markers are placed before the row exists, and only for details with a non-empty
                // HIN_VIN. Any status other than these three leaves the map alone.
                if (shipDtl.AssetShipStatus == AppConfigManager.Configuration.LoadStatusLoaded 
                    && !string.IsNullOrEmpty(shipDtl.HIN_VIN))
                {
                    setMarkerColor(asset, greenMarker);
                }
                else if (shipDtl.AssetShipStatus == AppConfigManager.Configuration.LoadStatusPickedUp 
                            && !string.IsNullOrEmpty(shipDtl.HIN_VIN))
                {
                    setMarkerColor(asset, yellowMarker);
                }
                else if (shipDtl.AssetShipStatus == AppConfigManager.Configuration.LoadStatusReady 
                            && !string.IsNullOrEmpty(shipDtl.HIN_VIN))
                {
                    setMarkerColor(asset, blueMarker);
                }

                if (asset.TagType != TagType.Unknown)
                {
                    rowIndex = _boatGrid.Rows.Add
                                                (
                                                    asset.AssetId,
                                                    asset.Dealer,
                                                    asset.Model,
                                                    asset.Description,
                                                    true,
                                                    shipDtl.AssetShipStatus,
                                                    "SELECT",
                                                    "LOAD",
                                                    "-"
                                                );
                }
                else
                {
                    rowIndex = _boatGrid.Rows.Add
                                                (
                                                    asset.AssetId,
                                                    "",             //no dealer for item
                                                    "",             //no model for item
                                                    "Item",         // Boat type
                                                    false,          // MarkerVisible - no marker for item
                                                    shipDtl.AssetShipStatus,
                                                    "SELECT",
                                                    "LOAD",
                                                    "-"
                                                );
                }

                DataGridViewRow row = _boatGrid.Rows[rowIndex];
                // Same enlargement as the gray-row path, so every row this method adds is taller
                // than the grid's row template.
                row.Height = (int)(row.Height * ROW_HEIGHT_MULTIPLIER);
                row.Tag = asset;

                // Used for determining the corresponding color and hitting rows on the grid
                if (shipDtl.AssetShipStatus == AppConfigManager.Configuration.LoadStatusPickedUp)
                {
                    // Picked up turns the row yellow. If another station stamped ForkTruck, the
                    // row is locked with "..." labels. If this station did, the row keeps
                    // UNSELECT/LOAD and the selection state is restored, using Model for items to
                    // match how findShipDetailByAsset keys them.
                    backColor = Color.Yellow;
                    foreColor = Color.Black;
                    if (shipDtl.ForkTruck != AppConfigManager.Configuration.RFIDStationName)
                    {
                        setRowState(rowIndex, "In Process|...|...");
                    }
                    else
                    {
                        setRowState(rowIndex, "In Process|UNSELECT|LOAD");
                        // Set after setRowState, so rows added later in the same pass see the
                        // selection and show "..." for SELECT.
                        assetSelected = true;
                        if (asset.TagType != TagType.Unknown)
                        {
                            selectedAsset = asset.AssetId;
                        }
                        else
                        {
                            selectedAsset = asset.Model;
                        }
                    }
                }
                else if (shipDtl.AssetShipStatus == AppConfigManager.Configuration.LoadStatusReady)
                {
                    // The label depends on assetSelected at the moment this row is added, so
                    // adding order matters. A Ready row added before the restored selection is
                    // relabelled "..." by setRowState when the selected row arrives.
                    backColor = Color.DarkCyan;
                    foreColor = Color.Black;

                    if (assetSelected)
                    {
                        setRowState(rowIndex, "Ready|...|LOAD");
                    }
                    else
                    {
                        setRowState(rowIndex, "Ready|SELECT|LOAD");
                    }
                }
                else if (shipDtl.AssetShipStatus == (AppConfigManager.Configuration.LoadStatusLoaded))
                {
                    // Loaded rows offer UNLOAD. SELECT follows the same assetSelected rule as
                    // Ready rows.
                    backColor = Color.Green;
                    foreColor = Color.Black;
                    if (!assetSelected)
                    {
                        setRowState(rowIndex, "Loaded|SELECT|UNLOAD");
                    }
                    else
                    {
                        setRowState(rowIndex, "Loaded|...|UNLOAD");
                    }
                }

                foreach (DataGridViewCell cell in row.Cells)
                {
                    // Colors go on each cell's Style, so the row's DefaultCellStyle cannot
                    // override them.
                    cell.Style.BackColor = backColor;
                    cell.Style.ForeColor = foreColor;
                }
            }
            catch (Exception ex)
            {
                // Any exception is shown to the operator in a dialog, and the dialog result is
                // traced.
                DialogResult result = MetroFramework.MetroMessageBox.Show(_parentForm, "Failed to add item to grid for asset " + asset.AssetId + " : " + ex.Message, "Add Item To Grid", MessageBoxButtons.OK, MessageBoxIcon.Error);
                new TraceEntry(string.Format("AddBoatToGrid error dialog result: {0}", result), System.Diagnostics.TraceLevel.Error, "System");
            }
        }

        /// <summary>
        /// Rebuilds the selection state from selectedShipList. The first entry picked up by this
        /// station (same ForkTruck) becomes selectedAsset, by HIN_VIN or by RowPointer when HIN_VIN
        /// is empty. For example, with [Ready A, picked-up-here B, Ready C], A clears the state, B
        /// sets it and the break keeps C from clearing it. With no match the state ends cleared,
        /// and an empty list leaves it unchanged.
        /// </summary>
        public void checkForSelectedAssets()
        {
            foreach (ShippingDtl shipDtl in OperatorInterfaceForm.selectedShipList)
            {
                if (shipDtl.ForkTruck == AppConfigManager.Configuration.RFIDStationName && shipDtl.AssetShipStatus == AppConfigManager.Configuration.LoadStatusPickedUp)
                {
                    assetSelected = true;
                    if (!string.IsNullOrEmpty(shipDtl.HIN_VIN))
                    {
                        selectedAsset = shipDtl.HIN_VIN;
                    }
                    else
                    {
                        selectedAsset = shipDtl.RowPointer;
                    }
                    break;
                }
                else
                {
                    assetSelected = false;
                    selectedAsset = "";
                }
            }
        }

        /// <summary>
        /// Overload that removes by the asset's AssetId, items included.
        /// </summary>
        public void RemoveBoatFromGrid(Asset asset)
        {
            RemoveBoatFromGrid(asset.AssetId);
        }

        /// <summary>
        /// Removes the first row whose Asset has this AssetId; no match does nothing. The removal
        /// is done after the loop rather than while the rows are being enumerated. It raises
        /// RowsRemoved, which resizes the grid.
        /// </summary>
        public void RemoveBoatFromGrid(string assetID)
        {
            try
            {
                DataGridViewRow rowToRemove = null;

                foreach (DataGridViewRow row in _boatGrid.Rows)
                {
                    Asset boatTag = (Asset)row.Tag;

                    if (boatTag.AssetId == assetID)
                    {
                        // There should only be one, so this can be an exit condition
                        rowToRemove = row;
                        break;
                    }
                }

                if (rowToRemove != null)
                {
                    _boatGrid.Rows.Remove(rowToRemove);
                }
            }
            catch (Exception ex)
            {
                DialogResult result = MetroFramework.MetroMessageBox.Show(_parentForm, "Failed to remove item from grid for asset " + assetID + " : " + ex.Message, "Remove Item From Grid", MessageBoxButtons.OK, MessageBoxIcon.Error);
                new TraceEntry(string.Format("RemoveBoatFromGrid error dialog result: {0}", result), System.Diagnostics.TraceLevel.Error, "System");
            }
        }

        /// <summary>
        /// Removes every row. assetSelected, selectedAsset and the map markers are left as they
        /// are.
        /// </summary>
        public void Clear()
        {
            try
            {
                _boatGrid.Rows.Clear();
            }
            catch (Exception ex)
            {
                DialogResult result = MetroFramework.MetroMessageBox.Show(_parentForm, "Failed to clear load list grid: " + ex.Message, "Clear Load List", MessageBoxButtons.OK, MessageBoxIcon.Error);
                new TraceEntry(string.Format("Clear error dialog result: {0}", result), System.Diagnostics.TraceLevel.Error, "System");
            }
        }

        /// <summary>
        /// Unsubscribes the value, selection, dirty-state, click and painting handlers. Each new
        /// delegate compares equal to the one added because it wraps the same method on the same
        /// instance.
        /// </summary>
        public void Shutdown()
        {
            // Detach event handlers
            _boatGrid.CellValueChanged -= new DataGridViewCellEventHandler(_boatGrid_CellValueChanged);
            _boatGrid.SelectionChanged -= new EventHandler(_boatGrid_SelectionChanged);
            _boatGrid.CurrentCellDirtyStateChanged -= new EventHandler(_boatGrid_CurrentCellDirtyStateChanged);
            _boatGrid.CellClick -= new DataGridViewCellEventHandler(_boatGrid_CellClick);
            _boatGrid.CellPainting -= new DataGridViewCellPaintingEventHandler(_boatGrid_CellPainting);
        }

        /// <summary>
        /// Works only if the HIN column is a DataGridViewLinkColumn. Otherwise the cast throws and
        /// the failure is only traced.
        /// </summary>
        public void SetHyperlinkColor(Color linkColor, Color visitedLinkColor)
        {
            try
            {
                DataGridViewLinkColumn hyperlinkColumn = (DataGridViewLinkColumn)_boatGrid.Columns[_hinNumberColumnIndex];
                hyperlinkColumn.LinkColor = linkColor;
                hyperlinkColumn.VisitedLinkColor = visitedLinkColor;
            }
            catch (Exception ex)
            {
                new TraceEntry(string.Format("Unexpected exception in SetHyperlinkColor({0}, {1}): {2}", linkColor, visitedLinkColor, ex.Message), System.Diagnostics.TraceLevel.Error, "System");
            }
        }

        /// <summary>
        /// Clears any selection as soon as it is made, so the selection highlight never covers the
        /// status colors. Clicks still reach _boatGrid_CellClick.
        /// </summary>
        private void _boatGrid_SelectionChanged(object sender, EventArgs e)
        {
            try
            {
                _boatGrid.ClearSelection();
            }
            catch (Exception ex)
            {
                new TraceEntry("Unexpected exception in _boatGrid_SelectionChanged: " + ex.Message, System.Diagnostics.TraceLevel.Error, "System");
            }
        }

        /// <summary>
        /// Only marker-checkbox and remove-marker changes act here; a remove-marker change takes the
        /// marker and the row away. The hard-coded columns 5 (status) and 3 (type)
        /// follow the value order used in AddBoatToGrid.
        /// </summary>
        private void _boatGrid_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            try
            {
                int colIndex = e.ColumnIndex;

                if (colIndex != _markerVisibleColumnIndex && colIndex != _removeMarkerColumnIndex)
                    return;

                int rowIndex = e.RowIndex;

                // Events with a negative row index carry no data row and are ignored.
                if (rowIndex < 0)
                    return;

                DataGridViewRow dataGridViewRow = _boatGrid.Rows[rowIndex];

                if (dataGridViewRow.Tag == null)
                    return;

                Asset boatTag = (Asset)dataGridViewRow.Tag;

                // Removal needs a non-empty AssetId. The marker is taken off the map first, then
                // the row is removed by AssetId.
                if (colIndex == _removeMarkerColumnIndex)
                {
                    if (!string.IsNullOrEmpty(boatTag.AssetId))
                    {
                        _parentForm.RemoveBoatMarker(boatTag);

                        // Indpendently remove it from the grid
                        RemoveBoatFromGrid(boatTag);
                    }
                }
                else
                {
                    // The checkbox value is already the new state: either
                    // _boatGrid_CurrentCellDirtyStateChanged committed it or _boatGrid_CellClick
                    // set it directly.
                    bool visible = ((bool)(_boatGrid[colIndex, rowIndex].Value));
                    string state = _boatGrid[5, rowIndex].Value.ToString();
                    bool isItem = false;

                    // Items never get a marker change from the checkbox, whatever its value.
                    if(_boatGrid[3, rowIndex].Value.ToString() == "Item")
                    {
                        isItem = true;
                    }

                    if (!isItem)
                    {
                        if (visible)
                        {
                            // The marker color follows the current status text. An empty or
                            // unknown status places a marker with an empty icon string.
                            if (state == AppConfigManager.Configuration.LoadStatusLoaded)
                            {
                                _parentForm.PlaceBoatMarker(boatTag, greenMarker);
                            }
                            else if (state == AppConfigManager.Configuration.LoadStatusPickedUp)
                            {
                                _parentForm.PlaceBoatMarker(boatTag, yellowMarker);
                            }
                            else if (state == AppConfigManager.Configuration.LoadStatusReady)
                            {
                                _parentForm.PlaceBoatMarker(boatTag, blueMarker);
                            }
                            else
                            {
                                _parentForm.PlaceBoatMarker(boatTag, "");
                            }
                        }
                        else
                        {
                            // Unchecking removes the marker whatever the status is.
                            _parentForm.RemoveBoatMarker(boatTag);
                        }
                    }
                }
            }
            catch (Exception exception)
            {
                new TraceEntry("Unexpected exception in _boatGrid_CellValueChanged: " + exception.Message, System.Diagnostics.TraceLevel.Error, "System");
            }
        }

        /// <summary>
        /// Runs whenever the current cell turns dirty or clean. Committing only while dirty pushes
        /// a new checkbox value through at once, without committing again when the cell becomes
        /// clean.
        /// </summary>
        private void _boatGrid_CurrentCellDirtyStateChanged(object sender, EventArgs e)
        {
            try
            {
                if (_boatGrid.IsCurrentCellDirty)
                {
                    // This fires the CellValueChanged event for checkboxes
                    _boatGrid.CommitEdit(DataGridViewDataErrorContexts.Commit);
                }
            }
            catch (Exception ex)
            {
                new TraceEntry("Unexpected exception in _boatGrid_CurrentCellDirtyStateChanged: " + ex.Message, System.Diagnostics.TraceLevel.Error, "System");
            }
        }

        /// <summary>
        /// Handles a click by column. The HIN column centers the map, the marker column toggles the
        /// checkbox and the remove column deletes the row. Load and select move the asset's
        /// ShippingDtl between Ready, picked up and Loaded and write it to the database. These two
        /// are refused with a dialog while InternetMonitor reports no connection, while other
        /// columns still work offline. Row colors and labels are changed elsewhere, by
        /// UpdateAssetLoadStatus.
        /// </summary>
        private void _boatGrid_CellClick(object sender, DataGridViewCellEventArgs e)
        {
            try
            {
                int clickedColumn = e.ColumnIndex;

                if(!OperatorInterfaceForm._ioContainer.InternetMonitor.IsInternetConnected)
                {
                    // MessageBox the user that it's offline
                    if(clickedColumn == _loadAssetColumnIndex || clickedColumn == _selectAssetColumnIndex)
                    {
                        DialogResult result = MetroFramework.MetroMessageBox.Show(_parentForm, "Internet connection was lost", "Error Updating AssetLoadStatus", MessageBoxButtons.OK, MessageBoxIcon.Error);
                        return;
                    }
                }

                int clickedRow = e.RowIndex;

                if (clickedRow < 0)
                    return;

                DataGridViewRow row = _boatGrid.Rows[clickedRow];

                if (row.Tag == null)
                    return;

                Asset asset = (Asset)row.Tag;

                DataGridViewCell cell = _boatGrid[clickedColumn, clickedRow];

                // The label texts decide below whether load and select clicks act; "..." turns
                // them off.
                string loadStatus = row.Cells[_loadAssetColumnIndex].Value.ToString();
                string selectAsset = row.Cells[_selectAssetColumnIndex].Value.ToString();

                if (clickedColumn == _hinNumberColumnIndex)
                {
                    if(asset.TagType != TagType.Unknown)
                    {
                        // Centers on the position last stored by UpdateAsset. It then asks the
                        // form to keep both the configured "you are here" marker and this asset's
                        // marker, keyed by AssetId, in view.
                        _parentForm.SetMapCenter((float)asset.Latitude, (float)asset.Longitude);
                        _parentForm.SetMapZoom(100);

                        _parentForm.EnsureMapMarkersVisible(new List<string>() { AppConfigManager.Configuration.GoogleMapsYouAreHereMarkerName, asset.AssetId });
                    }
                    // Do nothing to the map for items.
                }
                else if (clickedColumn == _markerVisibleColumnIndex)
                {
                    if(asset.TagType != TagType.Unknown)
                    {
                        // Flipping the value raises CellValueChanged, which places or removes the
                        // marker. Item checkboxes are left unchanged.
                        bool value = (bool)cell.Value;
                        cell.Value = !value;
                    }
                }
                else if (clickedColumn == _removeMarkerColumnIndex)
                {
                    bool confirmation = true;

                    if (confirmation)
                    {
                        // Only tagged assets have a map marker to remove; the row is removed for
                        // both kinds.
                        if (asset.TagType != TagType.Unknown)
                        {
                            _parentForm.RemoveBoatMarker(asset);
                        }
                        RemoveBoatFromGrid(asset);
                    }
                }
                else if (clickedColumn == _loadAssetColumnIndex && loadStatus != "...")
                {
                    try
                    {
                        ShippingDtl shipDtl = findShipDetailByAsset(asset);

                        if (shipDtl != null)
                        {
                            // Loaded means unload. The detail goes back to Ready in the database,
                            // and the whole ship group's master is set to "Ready", even if it had
                            // been "Completed".
                            if (shipDtl.AssetShipStatus.ToString() == AppConfigManager.Configuration.LoadStatusLoaded)
                            {
                                UpdateShipDetailAssetShipStatus(asset, AppConfigManager.Configuration.LoadStatusReady, shipDtl);

                                asset.LoadStatus = AppConfigManager.Configuration.LoadStatusReady;
                                UpdateLoadStatus(shipDtl.ShipGroup, "Ready");
                            }
                            else
                            {
                                // Any other status is loaded, whether it was Ready or picked up.
                                // Loading the selected asset first releases the selection.
                                if (shipDtl.AssetShipStatus == AppConfigManager.Configuration.LoadStatusPickedUp)
                                {
                                    assetSelected = false;
                                    selectedAsset = "";
                                }

                                shipDtl.AssetShipStatus = AppConfigManager.Configuration.LoadStatusLoaded;
                                // The in-memory list must show Loaded before areAllAssetsLoaded
                                // runs. For example, a group with two Loaded details and this
                                // Ready one then has none Ready or picked up, so it is marked
                                // "Completed".
                                inUpdateShipDetailStatus(shipDtl);

                                if (areAllAssetsLoaded(shipDtl.ShipGroup))
                                {
                                    UpdateLoadStatus(shipDtl.ShipGroup, "Completed");
                                }
                                // The database write comes after the completion check. If it
                                // fails, its own dialog appears, but the list and the ship master
                                // have already been updated.
                                UpdateShipDetailAssetShipStatus(asset, AppConfigManager.Configuration.LoadStatusLoaded, shipDtl);

                                asset.LoadStatus = AppConfigManager.Configuration.LoadStatusLoaded;
                            }
                        }
                    }
                    catch (Exception Ex)
                    {
                        // The trace names the asset when it has an AssetId.
                        if (asset.AssetId != null)
                        {
                            new TraceEntry($"Error Loading/Unloading Asset :{asset.AssetId}, in _boatGrid_CellClick: {Ex.Message}", System.Diagnostics.TraceLevel.Error, "System");
                        }
                        else
                        {
                            new TraceEntry("Error Loading/Unloading an Asset in _boatGrid_CellClick: " + Ex.Message, System.Diagnostics.TraceLevel.Error, "System");
                        }
                    }
                }
                else if (clickedColumn == _selectAssetColumnIndex && selectAsset != "...")
                {
                    // Select toggles between picked up and Ready, and a Loaded detail is not
                    // changed. Picking up records this asset as this station's selection, with
                    // Model as the key for items, and stamps ForkTruck through
                    // UpdateShipDetailAssetShipStatus.
                    ShippingDtl shipDtl = findShipDetailByAsset(asset);

                    if (shipDtl != null)
                    {
                        if (shipDtl.AssetShipStatus == AppConfigManager.Configuration.LoadStatusPickedUp)
                        {
                            assetSelected = false;
                            selectedAsset = "";
                            UpdateShipDetailAssetShipStatus(asset, AppConfigManager.Configuration.LoadStatusReady, shipDtl);
                            asset.LoadStatus = AppConfigManager.Configuration.LoadStatusReady;
                        }
                        else if (shipDtl.AssetShipStatus == AppConfigManager.Configuration.LoadStatusReady)
                        {
                            assetSelected = true;
                            if(asset.TagType != TagType.Unknown)
                            {
                                selectedAsset = asset.AssetId;
                            }
                            else
                            {
                                selectedAsset = asset.Model;
                            }
                            UpdateShipDetailAssetShipStatus(asset, AppConfigManager.Configuration.LoadStatusPickedUp, shipDtl);

                            asset.LoadStatus = AppConfigManager.Configuration.LoadStatusPickedUp;
                        }
                    }
                }
            }
            catch(Exception ex)
            {
                new TraceEntry("Unexpected exception in _boatGrid_CellClick: " + ex.Message, System.Diagnostics.TraceLevel.Error, "System");
            }
        }

        /// <summary>
        /// Draws checkbox cells itself. It paints the background, then a checkbox inset from the
        /// cell, and sets Handled so the default painting is skipped. For example, a 60×33 cell at
        /// (x, y) gets a box at (x+1, y+1) sized 55×28. Any exception, including a null checkbox
        /// value failing the bool cast, is only traced.
        /// </summary>
        private void _boatGrid_CellPainting(object sender, DataGridViewCellPaintingEventArgs e)
        {
            try
            {
                // Header cells have index -1 and keep their default painting.
                if (e.RowIndex < 0 || e.ColumnIndex < 0)
                {
                    return;
                }

                DataGridView dataGridView = (DataGridView)sender;
                // The HIN column's alignment is reassigned on every cell paint with the same value
                // each time.
                dataGridView.Columns[_hinNumberColumnIndex].DefaultCellStyle.Alignment = DataGridViewContentAlignment.TopLeft;

                if (dataGridView.Columns[e.ColumnIndex] is DataGridViewCheckBoxColumn)
                {
                    e.PaintBackground(e.CellBounds, true);

                    Rectangle rect = new Rectangle();
                    rect.X = e.CellBounds.X + 1;
                    rect.Y = e.CellBounds.Y + 1;
                    rect.Width = e.CellBounds.Width - 5;
                    rect.Height = e.CellBounds.Height - 5;

                    bool isChecked = (bool)dataGridView[e.ColumnIndex, e.RowIndex].Value;
                    ControlPaint.DrawCheckBox(e.Graphics, rect, isChecked ? ButtonState.Checked : ButtonState.Normal);
                    e.Handled = true;
                }
            }
            catch (Exception ex)
            {
                new TraceEntry("Unexpected exception in _boatGrid_CellPainting: " + ex.Message, System.Diagnostics.TraceLevel.Error, "System");
            }
        }

        private void _boatGrid_RowsRemoved(object sender, DataGridViewRowsRemovedEventArgs e)
        {
            // Removing rows resizes the grid through UpdateBoatGridHeight.
            UpdateBoatGridHeight();
        }

        private void _boatGrid_RowsAdded(object sender, DataGridViewRowsAddedEventArgs e)
        {
            // Adding rows, including through AddBoatToGrid, resizes the grid the same way.
            UpdateBoatGridHeight();
        }

        /// <summary>
        /// Sets one row's select and load labels from a "status|select|load" code. The status part
        /// is not written here; callers set the status cell themselves. Some codes also relabel
        /// other rows: taking a selection locks SELECT everywhere else, and releasing one offers it
        /// again. An unrecognized code changes nothing.
        /// </summary>
        private void setRowState(int rowIndex, string rowStatus)
        {
            try
            {
                DataGridViewRow row = _boatGrid.Rows[rowIndex];
                Asset asset = (Asset)row.Tag;

                if (row != null)
                {
                    if (rowStatus == "In Process|UNSELECT|LOAD")
                    {
                        row.Cells[_selectAssetColumnIndex].Value = "UNSELECT";
                        row.Cells[_loadAssetColumnIndex].Value = "LOAD";
                        // Every other row with a non-empty status gets "..." for SELECT, so only
                        // one asset can be selected. Empty-status rows, which are assets not on
                        // the load, are skipped.
                        for (int i = 0; i < _boatGrid.Rows.Count; i++)
                        {
                            if (i == rowIndex)
                            {
                                //do nothing
                            }
                            else if (_boatGrid.Rows[i].Cells[_boatStatusColumnIndex].Value.ToString() != "")
                            {
                                _boatGrid.Rows[i].Cells[_selectAssetColumnIndex].Value = "...";
                            }
                        }
                    }
                    else if (rowStatus == "In Process|...|...")
                    {
                        row.Cells[_selectAssetColumnIndex].Value = "...";
                        row.Cells[_loadAssetColumnIndex].Value = "...";
                    }
                    else if (rowStatus == "Ready|SELECT|LOAD")
                    {
                        row.Cells[_selectAssetColumnIndex].Value = "SELECT";
                        row.Cells[_loadAssetColumnIndex].Value = "LOAD";
                        // Offers SELECT again on every other row whose status is not picked up,
                        // including Loaded and empty-status rows. Rows that are still picked up
                        // keep their "...". The LOAD labels of other rows are not touched.
                        for (int i = 0; i < _boatGrid.Rows.Count; i++)
                        {
                            if (i == rowIndex)
                            {
                                //do nothing
                            }
                            else if (_boatGrid.Rows[i].Cells[_boatStatusColumnIndex].Value.ToString() != AppConfigManager.Configuration.LoadStatusPickedUp || _boatGrid.Rows[i].Cells[_boatStatusColumnIndex].Value.ToString() == "")
                            {
                                _boatGrid.Rows[i].Cells[_selectAssetColumnIndex].Value = "SELECT";
                            }
                        }
                    }
                    else if (rowStatus == "Ready|...|LOAD")
                    {
                        row.Cells[_selectAssetColumnIndex].Value = "...";
                        row.Cells[_loadAssetColumnIndex].Value = "LOAD";
                    }
                    else if (rowStatus == "Loaded|SELECT|UNLOAD")
                    {
                        row.Cells[_selectAssetColumnIndex].Value = "SELECT";
                        row.Cells[_loadAssetColumnIndex].Value = "UNLOAD";
                        // A Loaded row releases the other rows only when nothing is selected, so
                        // an existing selection's locks stay in place.
                        if (!assetSelected)
                        {
                            for (int i = 0; i < _boatGrid.Rows.Count; i++)
                            {
                                if (i == rowIndex)
                                {
                                    //do nothing
                                }
                                else if (_boatGrid.Rows[i].Cells[_boatStatusColumnIndex].Value.ToString() != AppConfigManager.Configuration.LoadStatusPickedUp || _boatGrid.Rows[i].Cells[_boatStatusColumnIndex].Value.ToString() == "")
                                {
                                    _boatGrid.Rows[i].Cells[_selectAssetColumnIndex].Value = "SELECT";
                                }
                            }
                        }
                    }
                    else if (rowStatus == "Loaded|...|UNLOAD")
                    {
                        row.Cells[_selectAssetColumnIndex].Value = "...";
                        row.Cells[_loadAssetColumnIndex].Value = "UNLOAD";
                    }
                }
            }
            catch (Exception ex)
            {
                new TraceEntry("Unexpected exception in setRowState: " + ex.Message, System.Diagnostics.TraceLevel.Error, "System");
            }
        }

        /// <summary>
        /// True when no detail of the ship group is still Ready or picked up; any other status
        /// counts as done. A group with no details gives true. An exception gives false, so the
        /// load is not marked Completed on error.
        /// </summary>
        private bool areAllAssetsLoaded(string shipGroup)
        {
            try
            {
                foreach (ShippingDtl shipDtl in OperatorInterfaceForm.selectedShipList)
                {
                    if (shipDtl.ShipGroup == shipGroup)
                    {
                        if (shipDtl.AssetShipStatus == AppConfigManager.Configuration.LoadStatusPickedUp || shipDtl.AssetShipStatus == AppConfigManager.Configuration.LoadStatusReady)
                        {
                            return false;
                        }
                    }
                }
                return true;
            }
            catch (Exception ex)
            {
                new TraceEntry("Unexpected exception in areAllAssetsLoaded: " + ex.Message, System.Diagnostics.TraceLevel.Error, "System");
                return false;
            }
        }

        /// <summary>
        /// Sets the status and a local DateTime.Now timestamp on every ShippingMstr of the group in
        /// OperatorInterfaceForm.shipMstrList, writing each one to the database. A failure part-way
        /// leaves the earlier masters already written.
        /// </summary>
        private void UpdateLoadStatus(string shipGroup, string status)
        {
            try
            {
                foreach (ShippingMstr shipMstr in OperatorInterfaceForm.shipMstrList)
                {
                    if (shipMstr.ShipGroup == shipGroup)
                    {
                        shipMstr.LoadShipStatus = status;
                        shipMstr.LoadShipStatusDate = DateTime.Now;
                        _coreDatabaseControl.UpdateShipMaster(shipMstr);
                    }
                }
            }
            catch (Exception ex)
            {
                DialogResult result = MetroFramework.MetroMessageBox.Show(_parentForm, "Failed to update load status for load " + shipGroup + " : " + ex.Message, "Update Asset Ship Status", MessageBoxButtons.OK, MessageBoxIcon.Error);
                new TraceEntry(string.Format("UpdateLoadStatus error dialog result: {0}", result), System.Diagnostics.TraceLevel.Error, "System");
            }
        }

        /// <summary>
        /// Replaces an asset's marker by removing it and placing it again with the new icon.
        /// </summary>
        private void setMarkerColor(Asset asset, string icon)
        {
            try
            {
                _parentForm.RemoveBoatMarker(asset);
                _parentForm.PlaceBoatMarker(asset, icon);
            }
            catch (Exception ex)
            {
                new TraceEntry("Unexpected exception in setMarkerColor: " + ex.Message, System.Diagnostics.TraceLevel.Error, "System");
            }
        }

        /// <summary>
        /// Sizes the grid to its rows: fixed heights for one to five rows, a computed height above
        /// five, and the header height alone when empty. Every error is only traced.
        /// </summary>
        public void UpdateBoatGridHeight()
        {
            try
            {
                if (_boatGrid.Rows.Count > 5)
                {
                    // Example: a clamp result of 8 with a row height already enlarged to 33 gives
                    // (int)(8 × 33 × 1.5) + 16 = 396 + 16 = 412 pixels. Rows[0] stands in for
                    // every row's height.
                    int rows = MathExtensions.Clamp(_boatGrid.Rows.Count, 1, AppConfigManager.Configuration.AssetListHeight);
                    _boatGrid.Height = (int)(rows * _boatGrid.Rows[0].Height * ROW_HEIGHT_MULTIPLIER) + GRID_COLUMN_HEIGHT;
                }
                else if (_boatGrid.Rows.Count == 5)
                {
                    // Fixed pixel heights for five or fewer rows; these are not derived from the
                    // row height.
                    _boatGrid.Height = 180;
                }
                else if (_boatGrid.Rows.Count == 4)
                {
                    _boatGrid.Height = 155;
                }
                else if (_boatGrid.Rows.Count == 3)
                {
                    _boatGrid.Height = 125;
                }
                else if (_boatGrid.Rows.Count == 2)
                {
                    _boatGrid.Height = 105;
                }
                else if (_boatGrid.Rows.Count == 1)
                {
                    _boatGrid.Height = 55;
                }
                else
                {
                    // With no rows, only the header height remains.
                    _boatGrid.Height = GRID_COLUMN_HEIGHT; // grid has no rows
                }
            }
            catch (Exception ex)
            {
                new TraceEntry("Unexpected exception in UpdateBoatGridHeight: " + ex.Message, System.Diagnostics.TraceLevel.Error, "System");
            }
        }

    }
}
