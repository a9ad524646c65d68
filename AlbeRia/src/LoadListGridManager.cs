/*
 * Fills and handles the load-list grid on the operator form. A button click or LoadLoadList asks
 * the database control to fetch the loads for a date asynchronously. The completion event then
 * rebuilds the grid with one row per distinct load number, merging every ship group that shares
 * that number into one cell. Clicking a load-number cell requests the assets for that row's groups
 * and opens a drawing, and clicking the PDF column opens a drawing in the other mode. Both
 * completion handlers move onto the UI thread first, and the last list received is kept in a
 * static field for click lookups. Shutdown detaches each handler the constructor attached.
 */
using ZalraRex;
using static RenroVo.Zalrero.TagStructure.Zalrero128;
using MetroFramework;
using MetroFramework.Controls;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using RenleTro.Zalrero.Core.Shipping;

namespace AlbeRia
{
    internal class LoadListGridManager
    {
        private const int GRID_COLUMN_HEIGHT = 16;
        /// <summary>
        /// Each added row's height is multiplied by this and truncated to int, so a 22-pixel row
        /// becomes 44.
        /// </summary>
        private const double ROW_HEIGHT_MULTIPLIER = 2;

        private OperatorInterfaceForm _parentForm;
        private CoreDatabaseControl _coreDatabaseControl;
        private MetroGrid _loadListGrid;
        private MetroButton _btnLoadList;
        private MetroLabel _lblLoadList;
        private readonly Label _lblErrorLoads;
        private Label _lblSlowInternet;
        /// <summary>
        /// Index of the load-number link column, used only by SetHyperlinkColor; the click handler
        /// uses the fixed indexes 0 and 2 instead.
        /// </summary>
        private int _loadNumberColumnIndex;

        /// <summary>
        /// Static, so it is shared by every instance. It is replaced on each successful load-list
        /// completion, even with null, and the cell-click handler searches it for drawings.
        /// </summary>
        public static List<ShippingMstr> LoadList;

        /// <summary>
        /// Stores the form's controls and subscribes five handlers; Shutdown removes exactly these
        /// five, so a handler added here must also be removed there.
        /// </summary>
        public LoadListGridManager(OperatorInterfaceForm parentForm, MetroGrid loadListGrid,
            CoreDatabaseControl coreDatabaseControl, MetroButton btnLoadList, MetroLabel lblLoadList,
            int loadNumberColumnIndex, Label lblErrorLoads, Label slowInternet)
        {
            _parentForm = parentForm;
            _coreDatabaseControl = coreDatabaseControl;
            _lblErrorLoads = lblErrorLoads;
            _loadListGrid = loadListGrid;
            _btnLoadList = btnLoadList;
            _lblLoadList = lblLoadList;
            _loadNumberColumnIndex = loadNumberColumnIndex;
            _lblSlowInternet = slowInternet;

            _loadListGrid.CellClick += _loadListGrid_CellClick;
            _loadListGrid.SelectionChanged += _loadListGrid_SelectionChanged;
            _coreDatabaseControl.GetAssetListCompleteEvent += _coreDatabaseControl_GetAssetListCompleteEvent;
            _coreDatabaseControl.LoadListLoadCompleteEvent += _coreDatabaseControl_LoadListLoadCompleteEvent;
            _btnLoadList.Click += _btnLoadLoadList_Click;
        }

        public void Clear()
        {
            try
            {
                _loadListGrid.Rows.Clear();
            }
            catch (System.Exception exception)
            {
                // The dialog result is only written to the trace; nothing else acts on it.
                DialogResult dialogResult = MetroMessageBox.Show(_parentForm, $"Failed to clear load list grid: {exception.Message}", "Clear Load List", MessageBoxButtons.OK, MessageBoxIcon.Error);
                _ = new TraceEntry($"Clear error dialog result: {dialogResult}", TraceLevel.Error, "System");
            }
        }

        /// <summary>
        /// Only starts the fetch. The grid is refilled later by the load-list completion handler,
        /// so this catch sees only exceptions thrown while starting the request.
        /// </summary>
        public void LoadLoadList(DateTime dateTime)
        {
            try
            {
                _ = new TraceEntry($"Attempting to Load Load List for: {dateTime}", TraceLevel.Info, "System");
                _coreDatabaseControl.GetLoadListAsync(dateTime);
            }
            catch (Exception ex)
            {
                _ = new TraceEntry($"Failed to load load list for {dateTime}: {ex}", TraceLevel.Error, "System");
            }
        }

        /// <summary>
        /// The string is passed through whole; from a cell click it is the merged group text such
        /// as "G1, G2". Results arrive in the asset completion handler.
        /// </summary>
        public void GetAssetList(string shipGroup)
        {
            try
            {
                _ = new TraceEntry("Attempting to Load Assets for Ship Group: " + shipGroup, TraceLevel.Info, "System");
                _coreDatabaseControl.GetAssetListAsync(shipGroup);
            }
            catch (Exception ex)
            {
                _ = new TraceEntry($"Failed to load asset list for Ship Group {shipGroup}: {ex}", TraceLevel.Error, "System");
            }
        }

        public void Shutdown()
        {
            try
            {
                _loadListGrid.CellClick -= _loadListGrid_CellClick;
                _loadListGrid.SelectionChanged -= _loadListGrid_SelectionChanged;
                _coreDatabaseControl.GetAssetListCompleteEvent -= _coreDatabaseControl_GetAssetListCompleteEvent;
                _coreDatabaseControl.LoadListLoadCompleteEvent -= _coreDatabaseControl_LoadListLoadCompleteEvent;
                _btnLoadList.Click -= _btnLoadLoadList_Click;
            }
            catch (Exception ex)
            {
                _ = new TraceEntry($"Failed to detach Handlers: {ex}", TraceLevel.Error, "System");
            }
        }

        public void SetHyperlinkColor(Color linkColor, Color visitedLinkColor)
        {
            try
            {
                // If the column at the stored index is not a link column, the cast throws and the
                // error is only traced.
                DataGridViewLinkColumn viewLinkColumn = (DataGridViewLinkColumn)_loadListGrid.Columns[_loadNumberColumnIndex];
                viewLinkColumn.LinkColor = linkColor;
                viewLinkColumn.VisitedLinkColor = visitedLinkColor;
            }
            catch (Exception ex)
            {
                _ = new TraceEntry($"Unexpected exception in SetHyperlinkColor({linkColor}, {visitedLinkColor}): {ex.Message}", TraceLevel.Error, "System");
            }
        }

        #region EventHandlers
        private void _btnLoadLoadList_Click(object sender, EventArgs e)
        {
            try
            {
                // Resets the selected-load label and the shared asset-selected flag before
                // refetching for the current date, since the grid is about to be rebuilt.
                _parentForm.lblSelectedLoad.Text = "Load: None";
                BoatGridManager.assetSelected = false;
                LoadLoadList(DateTime.Now);
            }
            catch (Exception ex)
            {
                _ = new TraceEntry("Unexpected exception in _btnLoadLoadList_Click: " + ex.Message, TraceLevel.Error, "System");
            }
        }

        private void _coreDatabaseControl_LoadListLoadCompleteEvent(object sender, CoreDatabaseControl.LoadListLoadCompleteEventArgs args)
        {
            // When raised off the UI thread, BeginInvoke queues this same method on the form's
            // thread without blocking the caller; on that second pass InvokeRequired is false.
            if (_parentForm.InvokeRequired)
            {
                _parentForm.BeginInvoke((MethodInvoker)delegate {
                    _coreDatabaseControl_LoadListLoadCompleteEvent(sender, args);
                });
            }
            else
            {
                if (args.error)
                {
                    // Two connection messages are matched by substring. These empty the grid and
                    // show an inline label instead of a dialog, while any other error keeps the
                    // current rows.
                    if (args.errorString.Contains("Not Connected or Authorized to Core") ||
                        args.errorString.Contains("Core control has not been started"))
                    {
                        _loadListGrid.Rows.Clear();
                        _lblErrorLoads.Visible = true;
                        _lblErrorLoads.Text = "No Connection To Core";
                    }
                    else
                    {
                        DialogResult dialogResult = MetroMessageBox.Show(_parentForm, $"Failed to download load list! {args.errorString}", "Load List Download", MessageBoxButtons.OK, MessageBoxIcon.Error);
                        _ = new TraceEntry($"LoadLoadList error dialog result: {dialogResult}", TraceLevel.Error, "System");
                    }
                }
                else
                {
                    _ = new TraceEntry("Successfully loaded the load list", TraceLevel.Info, "System");
                    try
                    {
                        _lblErrorLoads.Visible = false;
                        // Stored before the rows are rebuilt, so cell clicks search the same list
                        // the rows came from.
                        LoadList = args.loadList;
                        _loadListGrid.Rows.Clear();

                        // Load numbers that already have a row; a later record with the same
                        // number is skipped by the check below.
                        List<string> addedLoadNumbers = new List<string>();

                        if (args.loadList != null)
                        {
                            foreach (ShippingMstr shippingRow in args.loadList)
                            {
                                string loadNumber = shippingRow.GroupNumber;
                                string shipGroup = shippingRow.ShipGroup;
                                string loadState = shippingRow.LoadShipStatus;
                                DateTime date = shippingRow.LoadShipStatusDate;
                                string loadDrawing = shippingRow.LoadDrawing;

                                if (addedLoadNumbers.Contains(loadNumber))
                                {
                                    continue;
                                }

                                // Compares against each group already listed, so every distinct
                                // group is added once.
                                foreach (ShippingMstr otherRow in args.loadList)
                                {
                                    // Builds the merged group text. For records (7,G1), (7,G2),
                                    // (7,G1), shipGroup starts as G1. The second record appends G2
                                    // to give "G1, G2", and the third is skipped because G1 is
                                    // already among the parts split on ", ".
                                    if (otherRow.GroupNumber == loadNumber && !shipGroup.Split(new[] { ", " }, StringSplitOptions.None).Contains(otherRow.ShipGroup))
                                    {
                                        shipGroup = shipGroup + ", " + otherRow.ShipGroup;
                                    }
                                }

                                addedLoadNumbers.Add(loadNumber);

                                int rowIndex;
                                // Column order is load number, groups, PDF text, state and date;
                                // only completed loads show their status date, in month/day/year
                                // 12-hour form.
                                if (loadState != "Completed")
                                {
                                    if (string.IsNullOrEmpty(loadDrawing))
                                    {
                                        rowIndex = _loadListGrid.Rows.Add(loadNumber, shipGroup, "", loadState, "");
                                    }
                                    else
                                    {
                                        // The PDF column is found here by the name "PDF" but by
                                        // index 2 in the click handler, so both must refer to the
                                        // same column.
                                        rowIndex = _loadListGrid.Rows.Add(loadNumber, shipGroup, "View PDF", loadState, "");
                                        var cell = _loadListGrid.Rows[rowIndex].Cells["PDF"];
                                        cell.Style.BackColor = Color.DimGray;
                                    }
                                }
                                else
                                {
                                    if (string.IsNullOrEmpty(loadDrawing))
                                    {
                                        rowIndex = _loadListGrid.Rows.Add(loadNumber, shipGroup, "", loadState, date.ToString("MM/dd/yyyy hh:mm tt"));
                                    }
                                    else
                                    {
                                        rowIndex = _loadListGrid.Rows.Add(loadNumber, shipGroup, "View PDF", loadState, date.ToString("MM/dd/yyyy hh:mm tt"));
                                        var cell = _loadListGrid.Rows[rowIndex].Cells["PDF"];
                                        cell.Style.BackColor = Color.DimGray;
                                    }
                                }

                                DataGridViewRow newRow = _loadListGrid.Rows[rowIndex];
                                // The tag keeps the first record seen for this load number; the
                                // click handler only checks that it is non-null.
                                newRow.Tag = shippingRow;
                                newRow.Height = (int)(newRow.Height * ROW_HEIGHT_MULTIPLIER);
                            }
                        }
                        else
                        {
                            // Reached when the fetch reported success but returned no list; the
                            // grid stays empty.
                            MetroMessageBox.Show(_parentForm, "There was an error retrieving the load list", "Load List Display", MessageBoxButtons.OK, MessageBoxIcon.Error);
                            _ = new TraceEntry("_coreDatabaseControl_LoadListLoadCompleteEvent error dialog result: args.Loadlist returned null", TraceLevel.Error, "System");
                        }
                    }
                    catch (Exception ex)
                    {
                        DialogResult dialogResult = MetroMessageBox.Show(_parentForm, $"Failed to display load list! {ex.Message}", "Load List Display", MessageBoxButtons.OK, MessageBoxIcon.Error);
                        _ = new TraceEntry($"_coreDatabaseControl_LoadListLoadCompleteEvent error dialog result: {dialogResult}", TraceLevel.Error, "System");
                    }
                }
            }
        }

        /// <summary>
        /// Moves onto the UI thread like the load-list handler. It then rejects the result on an
        /// error flag, an empty list or a duplicate asset id, each time resetting the selected-load
        /// label and showing a dialog. Only a list passing all three checks reaches the form's
        /// asset display.
        /// </summary>
        private void _coreDatabaseControl_GetAssetListCompleteEvent(object sender, CoreDatabaseControl.GetAssetsForLoadCompleteEventArgs args)
        {
            if (_parentForm.InvokeRequired)
            {
                _parentForm.BeginInvoke((MethodInvoker)delegate {
                    _coreDatabaseControl_GetAssetListCompleteEvent(sender, args);
                });
            }
            else
            {
                if (args.error)
                {
                    _parentForm.lblSelectedLoad.Text = "Load: None";
                    DialogResult dialogResult = MetroMessageBox.Show(_parentForm, $"Failed to retrieve assets for load! (Is there an asset in the ShippingDtl table, but not the AssetMaster?) Error: {args.errorString}", "Asset Retrieval Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    _ = new TraceEntry($"Error in _coreDatabaseControl_GetAssetListCompleteEvent , Failed to retrieve assets for load. Dialog Result: {dialogResult}", TraceLevel.Error, "System");
                }
                else
                {
                    if (args.AssetList.Count == 0)
                    {
                        _parentForm.lblSelectedLoad.Text = "Load: None";
                        DialogResult dialogResult = MetroMessageBox.Show(_parentForm, $"No Assets On load! Please correct this database error, then try again. {args.errorString}", "Asset Retrieval Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                        _ = new TraceEntry($"Error in _coreDatabaseControl_GetAssetListCompleteEvent , No Assets On Load. Dialog Result: {dialogResult}", TraceLevel.Error, "System");
                    }
                    else
                    {
                        try
                        {
                            // Assets whose TagType is Unknown are left out before grouping. Ids 5
                            // and 5 where one is Unknown form a group of one and pass, while two
                            // tagged assets with id 5 are rejected.
                            if (args.AssetList.Where(item => item.TagType != TagType.Unknown).GroupBy(item => item.AssetId)
                                .Any(group => group.Count() > 1))
                            {
                                _parentForm.lblSelectedLoad.Text = "Load: None";
                                DialogResult dialogResult = MetroMessageBox.Show(_parentForm, $"Duplicate Hin/Vin detected on load! Please correct this database error, then try again. {args.errorString}", "Asset Retrieval", MessageBoxButtons.OK, MessageBoxIcon.Error);
                                _ = new TraceEntry($"Error in _coreDatabaseControl_GetAssetListCompleteEvent , Duplicate HIN/VIN Found On Load. Dialog Result: {dialogResult}", TraceLevel.Error, "System");
                            }
                            else
                            {
                                if (!string.IsNullOrEmpty(args.ShipDtl.ShipGroup))
                                {
                                    _ = new TraceEntry("Assets retrieved for Ship Group: " + args.ShipDtl.ShipGroup, TraceLevel.Info, "System");
                                }

                                _parentForm.DisplayAssetsForLoad(args.AssetList);
                            }
                        }
                        catch (Exception ex)
                        {
                            _parentForm.lblSelectedLoad.Text = "Load: None";
                            DialogResult dialogResult = MetroMessageBox.Show(_parentForm, $"Failed to display assets for load! {ex.Message}", "Asset Retrieval", MessageBoxButtons.OK, MessageBoxIcon.Error);
                            _ = new TraceEntry($"_coreDatabaseControl_GetAssetListCompleteEvent error dialog result: {dialogResult}", TraceLevel.Info, "System");
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Clears any selection as soon as one appears, so rows are never left highlighted; clicks
        /// are acted on through CellClick instead.
        /// </summary>
        private void _loadListGrid_SelectionChanged(object sender, EventArgs e)
        {
            try
            {
                _loadListGrid.ClearSelection();
            }
            catch (Exception ex)
            {
                _ = new TraceEntry("Unexpected exception in _loadListGrid_SelectionChanged: " + ex.Message, TraceLevel.Error, "System");
            }
        }

        private void _loadListGrid_CellClick(object sender, DataGridViewCellEventArgs e)
        {
            try
            {
                int columnIndex = e.ColumnIndex;
                int rowIndex = e.RowIndex;

                if (rowIndex < 0)
                {
                    // column header click
                    return;
                }

                if (columnIndex == 2)
                {
                    // The groups are read back from the displayed text in column 1 and split on
                    // commas and spaces, so "G1, G2" yields G1 and G2.
                    string groups = _loadListGrid.Rows[rowIndex].Cells[1].Value.ToString();
                    List<string> groupList = new List<string>();
                    string[] delimiters = { ",", " " };
                    string[] array = groups.Split(delimiters, StringSplitOptions.RemoveEmptyEntries);
                    foreach (string groupText in array)
                    {
                        groupList.Add(groupText.Trim());
                    }

                    bool foundGroup = false;
                    // Once a group with a drawing is found, later groups are skipped. The inner
                    // loop still finishes, though, so each record of that group that has a drawing
                    // is passed to loadPDF with true.
                    foreach (string group in groupList)
                    {
                        if (foundGroup)
                        {
                            continue;
                        }

                        foreach (ShippingMstr shippingRow in LoadList)
                        {
                            if (group == shippingRow.ShipGroup && shippingRow.LoadDrawing != "" &&
                                shippingRow.LoadDrawing != null)
                            {
                                UpdateSlowInternetLabel();
                                foundGroup = true;
                                _parentForm.loadPDF(shippingRow.LoadDrawing, true);
                            }
                        }
                    }
                }
                else if (columnIndex == 0)
                {
                    // Column 0 requests assets for all of the row's groups but opens the drawing
                    // of the first group only, passing false to loadPDF.
                    DataGridViewRow row = _loadListGrid.Rows[rowIndex];
                    // Rows built by the load-list handler always carry a tag, so an untagged row
                    // is ignored.
                    if (row.Tag == null)
                    {
                        return;
                    }

                    string shipGroups = row.Cells[1].Value?.ToString() ?? string.Empty;
                    if (string.IsNullOrEmpty(shipGroups))
                    {
                        return;
                    }

                    string[] groupArray = shipGroups.Split(new[] { ',', ' ' }, StringSplitOptions.RemoveEmptyEntries);

                    // The unsplit text goes to the asset fetch and the label, while only
                    // groupArray[0] is used to find the drawing.
                    GetAssetList(shipGroups);
                    _parentForm.lblSelectedLoad.Text = "Load : " + shipGroups;

                    bool foundDrawing = false;
                    foreach (ShippingMstr shippingRow in LoadList)
                    {
                        if (foundDrawing)
                        {
                            continue;
                        }

                        // This check is inside the loop, so text made only of commas and spaces
                        // returns before the fallback below. If LoadList is empty, the loop never
                        // runs and the fallback still clears the drawing.
                        if (groupArray.Length == 0)
                        {
                            return;
                        }

                        // foundDrawing stops the search at the first record with a drawing, so
                        // this path makes at most one loadPDF call.
                        if (groupArray[0] == shippingRow.ShipGroup && shippingRow.LoadDrawing != "" &&
                            shippingRow.LoadDrawing != null)
                        {
                            foundDrawing = true;
                            UpdateSlowInternetLabel();
                            _parentForm.loadPDF(shippingRow.LoadDrawing, false);
                        }
                    }

                    if (!foundDrawing)
                    {
                        // An empty path is passed when no record of the first group has a drawing.
                        _parentForm.loadPDF("", false);
                    }
                }
            }
            catch (Exception ex)
            {
                _ = new TraceEntry("Unexpected exception in _loadListGrid_CellClick: " + ex.Message, TraceLevel.Error, "System");
            }
        }
        #endregion

        #region Internet Connection Strength
        /// <summary>
        /// Pings synchronously on the calling thread before each drawing load. A successful reply
        /// of 100 ms or more shows the warning and a faster one hides it, so 150 ms shows it and 40
        /// ms hides it.
        /// </summary>
        private void UpdateSlowInternetLabel()
        {
            // The host of the external-address server (ExternalIPAddressServer) is pinged.
            string url = new Uri(AppConfigManager.Configuration.ExternalIPAddressServer).Host;

            try
            {
                using (System.Net.NetworkInformation.Ping pinger = new System.Net.NetworkInformation.Ping())
                {
                    System.Net.NetworkInformation.PingReply reply = pinger.Send(url);

                    // A timed-out or unreachable reply leaves the label unchanged; only a
                    // PingException from Send shows it.
                    if (reply != null && reply.Status == System.Net.NetworkInformation.IPStatus.Success)
                    {
                        if(reply.RoundtripTime >= 100)
                        {
                            _lblSlowInternet.Visible = true;
                        }
                        else
                        {
                            _lblSlowInternet.Visible = false;
                        }
                    }
                }
            }
            catch (System.Net.NetworkInformation.PingException)
            {
                _lblSlowInternet.Visible = true;
            }
        }
        #endregion
    }
}
