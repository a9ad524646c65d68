/*
 * Shows a checkable list of debug item names beside a DebugLoggerControl log pane and keeps the
 * logger's device set in step with the checks. ItemCheck is the only handler here that adds or
 * removes devices, so manual clicks, Select All, Clear All and loaded lists all act through it.
 * Lists are stored as XML through the nested SystemDebugList, whose Items array XmlSerializer
 * reads and writes; for example <systemDebugList><debugItem name="Pump"
 * selected="true"/></systemDebugList> loads one checked row named Pump. Until an Init overload
 * runs, the log keeps the designer's 1000-line limit.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.Xml.Serialization;

namespace ZalraRex
{
    using System.Windows.Forms;
    using MetroFramework;
    using MetroFramework.Controls;

    public class SystemDebug : MetroUserControl
    {
        
        #region SystemDebugList Class

        /// <summary>
        /// System Debug List
        /// </summary>
        [XmlRoot("systemDebugList")]
        public class SystemDebugList
        {
            /// <summary>
            /// Backing store for Items. ArrayList keeps insertion order, so a saved list reloads in
            /// the same row order.
            /// </summary>
            private ArrayList listDebug;

            // constructor
            public SystemDebugList()
            {
                listDebug = new ArrayList();
            }


            /// <summary>
            /// Items in the list
            /// </summary>
            [XmlElement("debugItem")]
            public DebugItem[] Items
            {
                // Builds a new array on each read, so edits to the returned array don't reach the
                // list. An empty list yields a zero-length array, not null.
                get
                {
                    DebugItem[] items = new DebugItem[listDebug.Count];
                    listDebug.CopyTo(items);
                    return items;
                }
                // XmlSerializer assigns the array it has read through this setter. Null is
                // ignored; anything else replaces the whole list rather than appending to it.
                set
                {
                    if (value == null) return;
                    listDebug.Clear();
                    foreach (DebugItem item in value)
                        listDebug.Add(item);
                }
            }

            /// <summary>
            /// Just Adds an item
            /// </summary>
            public int AddItem(DebugItem item)
            {
                // Returns the zero-based index that ArrayList.Add gave the item.
                return listDebug.Add(item);
            }
        }

        #endregion

        /// <summary>
        /// Holds the last deserialized list. LoadCheckBoxes reads it, so DeserializeFile must
        /// succeed first or LoadCheckBoxes hits a null field.
        /// </summary>
        SystemDebugList _newList;
        private MetroPanel pnlDeviceSelection;
        private DebugLoggerControl debugLoggerControlSystem;
        private MetroLabel label1;
        private ContextMenuStrip contextMenuSystemDebug;
        private ToolStripMenuItem clearToolStripMenuItem;
        private ToolStripMenuItem selectAlltoolStripMenuItem;
        private ToolStripMenuItem loadToolStripMenuItem;
        private ToolStripMenuItem saveToolStripMenuItem;
        private OpenFileDialog openFileDialog1;
        private SaveFileDialog saveFileDialog1;
        private MetroListView chkLstBoxDebugItems;
        /// <summary>
        /// Owns the context menu, which is created with it, and is disposed in Dispose.
        /// </summary>
        private IContainer components = null;

        /// <summary>
        /// Default Class Constructor.
        /// </summary>
        public SystemDebug()
        {
            // This call is required by the Windows.Forms Designer.
            InitializeComponent();
        }

        /// <summary>
        /// Default Initializer
        /// </summary>
        public void Init()
        {
            // set up the default trace listener
            // only the latest 10000 lines
            debugLoggerControlSystem.SetupTraceListener("System", TraceLevel.Verbose, true);    
            // Raises the log limit from the designer's 1000 lines; every Init overload ends up
            // setting 10000.
            debugLoggerControlSystem.NumberOfLinesInLog = 10000;
        }

        /// <summary>
        /// Inits the Debugger to a specified TraceLevel
        /// </summary>
        /// <param name="TraceLevel">TraceLevel, normally TraceLevel.Info</param>
        public void Init(TraceLevel TraceLevel)
        {
            // The third argument, true, turns on file writing as in Init(); only the level
            // differs.
            debugLoggerControlSystem.SetupTraceListener("System", TraceLevel, true);
            debugLoggerControlSystem.NumberOfLinesInLog = 10000;
        }

        /// <summary>
        /// Initializes the debuggger with a specific TraceLevel and also tells the debugger
        /// weather or not to write to the debug file.
        /// </summary>
        /// <param name="TraceLevel">The Trace Level for debugging</param>
        /// <param name="WriteToFile">Weather or not to write to the debug file</param>
        public void Init(TraceLevel TraceLevel, bool WriteToFile)
        {
            // This is the only Init overload with a caller-chosen file flag.
            debugLoggerControlSystem.SetupTraceListener("System", TraceLevel, WriteToFile);
            debugLoggerControlSystem.NumberOfLinesInLog = 10000;
        }


        /// <summary>
        /// Initializer that loads the debugger with a file of debug items to 
        /// display in the debugger
        /// </summary>
        /// <param name="DefaultDebugFileName">Name of the debug file, must be in the same
        /// directory as the executing assembly</param>
        public void Init(string DefaultDebugFileName)
        {
            // error checking for blank DefaultDebugFilename
            if (DefaultDebugFileName == string.Empty || DefaultDebugFileName == null)
            {
                // A null or empty name falls back to Init(), which uses Verbose level with file
                // writing and loads no items.
                Init();
                return;
            }

            // get and store the execution directory of this assembly for later use
            string executionPath = System.IO.Path.GetDirectoryName
                                ( System.Reflection.Assembly.GetExecutingAssembly().Location );

            // open and deserialize the debug file, load the controls,  always error trapping
            try
            {
                // open, deserialize, and add the new controls
                this.DeserializeFile(Path.Combine(executionPath, DefaultDebugFileName));
                // Reached only after the file has deserialized. A missing file, or XML that
                // doesn't match SystemDebugList, throws out of DeserializeFile into the catch,
                // which sets up the listener at Error level and adds no rows. A rooted
                // DefaultDebugFileName replaces executionPath, because Path.Combine keeps the
                // second path when it is rooted.
                debugLoggerControlSystem.SetupTraceListener("System", TraceLevel.Verbose, true);                   

                // aut load checkboxes: each checked item is added as a trace source by its check event
                this.LoadCheckBoxes();

            }
            catch
            {
                // if you encounter an error just init the debug stuff
                debugLoggerControlSystem.SetupTraceListener("System", TraceLevel.Error);
            }

            // setup the text box
            debugLoggerControlSystem.NumberOfLinesInLog = 10000;
        }


        /// <summary>
        /// The view accepts repeats, so adding a name twice gives two rows with the same text.
        /// Because ItemCheck works from the row text, unchecking either row removes that device
        /// name.
        /// </summary>
        public void AddDebugItem(string name)
        {
            System.Windows.Forms.ListViewItem newItem = chkLstBoxDebugItems.Items.Add(name);
            newItem.Checked = false;
        }

        public void AddDebugItem(string name,bool InsertItemChecked)
        {
            System.Windows.Forms.ListViewItem newItem = chkLstBoxDebugItems.Items.Add(name);
            newItem.Checked = InsertItemChecked;
        }

        public void AddDebugItem(string name,bool InsertItemChecked,TraceLevel Level)
        {
            System.Windows.Forms.ListViewItem newItem = chkLstBoxDebugItems.Items.Add(name);
            newItem.Checked = InsertItemChecked;
            // Sets up a trace listener named after the item at Level, whatever InsertItemChecked
            // is.
            debugLoggerControlSystem.SetupTraceListener(name, Level);
        }

        /// <summary>
        /// Exceptions propagate to the caller; both callers, Init(string) and the Load menu
        /// handler, catch them.
        /// </summary>
        private void DeserializeFile(string FileName)
        {
            XmlSerializer xmlSerializer = new XmlSerializer(typeof(SystemDebugList));
            TextReader txtRdr = new StreamReader(FileName);
            // _newList is assigned only when Deserialize returns, so a failed read leaves the
            // previous list in place.
            _newList = (SystemDebugList)xmlSerializer.Deserialize(txtRdr);
            txtRdr.Close();
        }

        /// <summary>
        /// Appends without clearing: the Load handler empties the view first, while Init(string)
        /// adds to any rows already present. A file with no debugItem elements adds nothing.
        /// </summary>
        private void LoadCheckBoxes()
        {
            // add _items
            foreach (DebugItem item in _newList.Items)
            {
                System.Windows.Forms.ListViewItem newItem = chkLstBoxDebugItems.Items.Add(item.name);
                newItem.Checked = item.selected;
            }
        }

        /// <summary>
        /// ItemCheck fires before the change is applied, so the item's Checked still shows the old
        /// state. e.NewValue is the state being set, and anything other than Checked removes the
        /// device named by the row text.
        /// </summary>
        private void chkLstBoxDebugItems_ItemCheck(object sender, System.Windows.Forms.ItemCheckEventArgs e)
        {
            if (e.NewValue == CheckState.Checked)
            {
                // add debug settings
                debugLoggerControlSystem.AddExtraDevices(chkLstBoxDebugItems.Items[e.Index].Text);
                
            }
            else
            {
                // remove extra debug settings
                debugLoggerControlSystem.RemoveDevice(chkLstBoxDebugItems.Items[e.Index].Text);
            }
        }

        /// <summary>
        /// Adds support for a right click menu to the items to debug list which allows you to
        /// quickly Unchecked all _items.
        /// </summary>
        private void clearToolStripMenuItem_Click(object sender, System.EventArgs e)
        {
            // uncecked all items to debug 
            try
            {
                this.CheckUncheckAll(false);
            }
            catch (Exception ex)
            {
                // Errors are shown in a message box and not rethrown, so a failure just ends the
                // menu action.
                MetroMessageBox.Show(this, "Error: " + ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }

        }

        private void selectAlltoolStripMenuItem_Click(object sender, System.EventArgs e)
        {
            // check all _items to debug
            try
            {
                this.CheckUncheckAll(true);
            }
            catch (Exception ex)
            {
                MetroMessageBox.Show(this, "Error: " + ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }

        }

        /// <summary>
        /// Devices change only through ItemCheck, which these Checked assignments can raise;
        /// nothing here calls the logger directly. With no rows, the loop body never runs.
        /// </summary>
        private void CheckUncheckAll(bool Check)
        {
            // loop through and unchecked all items to debug
            for (int j = 0; j <= chkLstBoxDebugItems.Items.Count - 1; j++)
            {
                chkLstBoxDebugItems.Items[j].Checked = Check;
            }

        }

        private void loadToolStripMenuItem_Click(object sender, System.EventArgs e)
        {
            // Adds Support for a right click menu to _items to debug list which allows you to
            // load a debug file
            try
            {
                // The list is cleared before the dialog opens, so cancelling the dialog leaves it
                // empty.
                chkLstBoxDebugItems.Items.Clear();
                if (openFileDialog1.ShowDialog(this) == DialogResult.OK)
                {
                    // open, deserialize, and add the new controls
                    this.DeserializeFile(openFileDialog1.FileName);
                    // Follows the same load path as Init(string), but from any chosen file; a
                    // failed read leaves the view empty and shows the error.
                    this.LoadCheckBoxes();

                }

            }
            catch (Exception ex)
            {
                MetroMessageBox.Show(this, "Error: " + ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }

        }

        private void saveToolStripMenuItem_Click(object sender, System.EventArgs e)
        {
            // Adds support for a right click menu to the _items to debug list which,
            // allows you to save the selected debug _items to a file
            try
            {
                SystemDebugList _newDebugList = new SystemDebugList();
                // Takes a snapshot of every row's text and check state in view order before the
                // dialog opens; cancelling the dialog discards it.
                for (int counter = 0; counter <= chkLstBoxDebugItems.Items.Count - 1; counter++)
                {
                    _newDebugList.AddItem(new DebugItem(chkLstBoxDebugItems.Items[counter].Text,
                                                        chkLstBoxDebugItems.Items[counter].Checked));
                }

                if (saveFileDialog1.ShowDialog(this) == DialogResult.OK)
                {
                    XmlSerializer serializer = new XmlSerializer(typeof(SystemDebugList));
                    // StreamWriter creates the file or overwrites an existing one. The XML written
                    // here has the shape that Init(string) and Load read back.
                    TextWriter textWriter = new StreamWriter(saveFileDialog1.FileName);
                    serializer.Serialize(textWriter, _newDebugList);
                    textWriter.Close();
                }

            }
            catch (Exception ex)
            {
                MetroMessageBox.Show(this, "Error: " + ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }

        }


        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // Only a managed dispose releases the container and its context menu; base.Dispose
            // runs in both cases.
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.pnlDeviceSelection = new MetroFramework.Controls.MetroPanel();
            this.chkLstBoxDebugItems = new MetroFramework.Controls.MetroListView();
            this.label1 = new MetroFramework.Controls.MetroLabel();
            this.contextMenuSystemDebug = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.clearToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.selectAlltoolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.loadToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.saveToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.openFileDialog1 = new System.Windows.Forms.OpenFileDialog();
            this.saveFileDialog1 = new System.Windows.Forms.SaveFileDialog();
            this.debugLoggerControlSystem = new DebugLoggerControl();
            this.pnlDeviceSelection.SuspendLayout();
            this.contextMenuSystemDebug.SuspendLayout();
            this.SuspendLayout();
            // 
            // pnlDeviceSelection
            // 
            this.pnlDeviceSelection.Controls.Add(this.chkLstBoxDebugItems);
            this.pnlDeviceSelection.Controls.Add(this.label1);
            this.pnlDeviceSelection.Dock = System.Windows.Forms.DockStyle.Left;
            this.pnlDeviceSelection.HorizontalScrollbarBarColor = true;
            this.pnlDeviceSelection.HorizontalScrollbarHighlightOnWheel = false;
            this.pnlDeviceSelection.HorizontalScrollbarSize = 10;
            this.pnlDeviceSelection.Location = new System.Drawing.Point(0, 0);
            this.pnlDeviceSelection.Name = "pnlDeviceSelection";
            this.pnlDeviceSelection.Size = new System.Drawing.Size(234, 555);
            this.pnlDeviceSelection.TabIndex = 0;
            this.pnlDeviceSelection.VerticalScrollbarBarColor = true;
            this.pnlDeviceSelection.VerticalScrollbarHighlightOnWheel = false;
            this.pnlDeviceSelection.VerticalScrollbarSize = 10;
            // 
            // chkLstBoxDebugItems
            // 
            this.chkLstBoxDebugItems.Alignment = System.Windows.Forms.ListViewAlignment.Left;
            this.chkLstBoxDebugItems.AutoArrange = false;
            this.chkLstBoxDebugItems.CheckBoxes = true;
            this.chkLstBoxDebugItems.Dock = System.Windows.Forms.DockStyle.Top;
            this.chkLstBoxDebugItems.Font = new System.Drawing.Font("Segoe UI", 12F);
            this.chkLstBoxDebugItems.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
            this.chkLstBoxDebugItems.LabelWrap = false;
            this.chkLstBoxDebugItems.Location = new System.Drawing.Point(0, 19);
            this.chkLstBoxDebugItems.Name = "chkLstBoxDebugItems";
            this.chkLstBoxDebugItems.OwnerDraw = true;
            this.chkLstBoxDebugItems.Scrollable = false;
            this.chkLstBoxDebugItems.Size = new System.Drawing.Size(234, 536);
            this.chkLstBoxDebugItems.TabIndex = 2;
            this.chkLstBoxDebugItems.UseCompatibleStateImageBehavior = false;
            this.chkLstBoxDebugItems.UseSelectable = true;
            this.chkLstBoxDebugItems.View = System.Windows.Forms.View.List;
            this.chkLstBoxDebugItems.ContextMenuStrip = this.contextMenuSystemDebug;
            this.chkLstBoxDebugItems.ItemCheck += new System.Windows.Forms.ItemCheckEventHandler(this.chkLstBoxDebugItems_ItemCheck);
            // 
            // label1
            // 
            this.label1.Dock = System.Windows.Forms.DockStyle.Top;
            this.label1.Location = new System.Drawing.Point(0, 0);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(234, 19);
            this.label1.TabIndex = 1;
            this.label1.Text = "Items to Debug";
            // 
            // contextMenuSystemDebug
            // 
            this.contextMenuSystemDebug.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.clearToolStripMenuItem,
            this.selectAlltoolStripMenuItem,
            this.loadToolStripMenuItem,
            this.saveToolStripMenuItem});
            this.contextMenuSystemDebug.Name = "contextMenuStatusLog";
            this.contextMenuSystemDebug.Size = new System.Drawing.Size(160, 92);
            // 
            // clearToolStripMenuItem
            // 
            this.clearToolStripMenuItem.Name = "clearToolStripMenuItem";
            this.clearToolStripMenuItem.Size = new System.Drawing.Size(159, 22);
            this.clearToolStripMenuItem.Text = "Clear All";
            this.clearToolStripMenuItem.Click += new System.EventHandler(this.clearToolStripMenuItem_Click);
            // 
            // selectAlltoolStripMenuItem
            // 
            this.selectAlltoolStripMenuItem.Name = "selectAlltoolStripMenuItem";
            this.selectAlltoolStripMenuItem.Size = new System.Drawing.Size(159, 22);
            this.selectAlltoolStripMenuItem.Text = "Select All";
            this.selectAlltoolStripMenuItem.Click += new System.EventHandler(this.selectAlltoolStripMenuItem_Click);
            // 
            // loadToolStripMenuItem
            // 
            this.loadToolStripMenuItem.Name = "loadToolStripMenuItem";
            this.loadToolStripMenuItem.Size = new System.Drawing.Size(159, 22);
            this.loadToolStripMenuItem.Text = "Load Debug List";
            this.loadToolStripMenuItem.Click += new System.EventHandler(this.loadToolStripMenuItem_Click);
            // 
            // saveToolStripMenuItem
            // 
            this.saveToolStripMenuItem.Name = "saveToolStripMenuItem";
            this.saveToolStripMenuItem.Size = new System.Drawing.Size(159, 22);
            this.saveToolStripMenuItem.Text = "Save Debug List";
            this.saveToolStripMenuItem.Click += new System.EventHandler(this.saveToolStripMenuItem_Click);
            // 
            // openFileDialog1
            // 
            this.openFileDialog1.Filter = "(*.xml) | *.xml";
            this.openFileDialog1.Title = "Open Debug Settings File";
            // 
            // saveFileDialog1
            // 
            this.saveFileDialog1.Filter = "(*.xml) | *.xml";
            this.saveFileDialog1.Title = "Safe Debug Settings File";
            // 
            // debugLoggerControlSystem
            // 
            this.debugLoggerControlSystem.Dock = System.Windows.Forms.DockStyle.Fill;
            this.debugLoggerControlSystem.LogToFileAndScreen = false;
            this.debugLoggerControlSystem.Location = new System.Drawing.Point(234, 0);
            this.debugLoggerControlSystem.Name = "debugLoggerControlSystem";
            this.debugLoggerControlSystem.NumberOfLinesInLog = 1000;
            this.debugLoggerControlSystem.Padding = new System.Windows.Forms.Padding(10, 0, 0, 0);
            this.debugLoggerControlSystem.ShowAllTraceInfo = true;
            this.debugLoggerControlSystem.ShowLoggingLevelSelection = true;
            this.debugLoggerControlSystem.Size = new System.Drawing.Size(719, 555);
            this.debugLoggerControlSystem.TabIndex = 1;
            this.debugLoggerControlSystem.UseSelectable = true;
            // 
            // SystemDebug
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.debugLoggerControlSystem);
            this.Controls.Add(this.pnlDeviceSelection);
            this.Name = "SystemDebug";
            this.Size = new System.Drawing.Size(953, 555);
            this.pnlDeviceSelection.ResumeLayout(false);
            this.contextMenuSystemDebug.ResumeLayout(false);
            this.ResumeLayout(false);

        }
        #endregion
    }
}
