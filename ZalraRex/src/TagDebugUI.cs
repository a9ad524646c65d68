/*
 * A user control that lists a tag manager's tags in a two-column grid and lets the user write a
 * value to one tag by name. Init binds the control to an ITagManager, fills the grid and
 * subscribes to its update event. Updates are moved onto the UI thread, where each tag either
 * refreshes its row or gets a new one. Every row's Tag property holds its Tag object, and rows are
 * matched to tags by reference. Selecting a row copies its name and value into the text boxes, and
 * Write Tag or Enter looks that name up in TagList and passes the data text to WriteTag.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

namespace ZalraRex
{
    #region - Methods -
    public partial class TagDebugUI : MetroFramework.Controls.MetroUserControl
    {
        /// <summary>
        /// These serve as both the column names and the header texts, and cells are later addressed
        /// by these names.
        /// </summary>
        private const string NAME_COLUMN_HEADER = "Name";
        private const string VALUE_COLUMN_HEADER = "Value";
        /// <summary>
        /// Null until Init runs, so the write handler needs Init to have been called first.
        /// </summary>
        private ITagManager _tagManager = null;
        private MetroFramework.Controls.MetroButton btnWrite;
        private MetroFramework.Controls.MetroLabel txtTagNameHeader;
        private MetroFramework.Controls.MetroLabel txtTagDataHeader;
        private MetroFramework.Controls.MetroTextBox txtTagData;
        private MetroFramework.Controls.MetroTextBox txtTagName;
        private MetroFramework.Controls.MetroGrid dgvTags;
        private MetroFramework.Controls.MetroPanel metroPanel1;
        #region - Constructors -
        public TagDebugUI()
        {
            InitializeComponent();

            // Name is added first, so index 0 is the name column that FindTagRowByName and the
            // selection handler read.
            dgvTags.Columns.Add(NAME_COLUMN_HEADER, NAME_COLUMN_HEADER);
            dgvTags.Columns.Add(VALUE_COLUMN_HEADER, VALUE_COLUMN_HEADER);
            dgvTags.Columns[NAME_COLUMN_HEADER].ReadOnly = true;
            dgvTags.Columns[NAME_COLUMN_HEADER].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            dgvTags.Columns[VALUE_COLUMN_HEADER].ReadOnly = true;
            dgvTags.Columns[VALUE_COLUMN_HEADER].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
        }
        #endregion

        #region - Public Methods -
        public void Init(ITagManager tagManager)
        {
            _tagManager = tagManager;
            _tagManager.UpdateTagStatusEvent += tagManager_UpdateTagStatusEvent;

            // Clearing first makes a repeated Init replace the rows instead of appending a second
            // copy of every tag.
            dgvTags.Rows.Clear();

            foreach (Tag tag in _tagManager.TagList)
            {
                AddTagToList(tag);
            }
        }
        #endregion

        #region - Private Methods -
        private void tagManager_UpdateTagStatusEvent(List<Tag> e)
        {
            // TagManagerBase raises this event from a thread-pool thread, so InvokeRequired is
            // normally true. BeginInvoke posts UpdateUI to the UI thread without making the
            // raising thread wait.
            if (InvokeRequired)
            {
                this.BeginInvoke(new UpdateTagStatusEventDelegate(UpdateUI), new object[] { e });
            }
            else
            {
                UpdateUI(e);
            }
        }
        /// <summary>
        /// Automation Direct rows show a display name, so only the text before the first space is
        /// used, and it must match the tag's name before its comma. Other tags need an exact name
        /// match. The first match wins, and a miss is reported through the message box.
        /// </summary>
        private void btnWrite_Click(object sender, EventArgs e)
        {
            try
            {
                bool objectFound = false;
                foreach (Tag tag in _tagManager.TagList)
                {
                    // A non-empty address marks the tag as Automation Direct and selects the
                    // prefix rule below.
                    string automationDirectTagAddress = ZalraRex.Tag.GetAutomationDirectTagAddress(tag);

                    string enteredTagName = txtTagName.Text;
                    if (automationDirectTagAddress != string.Empty) //Automation Direct Specific
                    {
                        //extract tag name from modified 'friendly name'
                        enteredTagName = txtTagName.Text.Split(" ".ToCharArray())[0];
                        
                        // The trailing comma keeps an entry of "Motor" from matching a tag named
                        // "Motor2,...".
                        if (tag.Name.StartsWith(enteredTagName + ","))
                        {
                            _tagManager.WriteTag(tag, txtTagData.Text);
                            objectFound = true;
                            break;
                        }
                    }
                    else //not automation direct - works as normal
                    {
                        // An exact, case-sensitive match against the whole text box contents.
                        if (tag.Name.Equals(enteredTagName))
                        {
                            _tagManager.WriteTag(tag, txtTagData.Text);
                            objectFound = true;
                            break;
                        }
                    }
                }

                // Throwing into this method's own catch sends the not-found case to the same
                // message box as any write error.
                if(!objectFound)
                {
                    throw new Exception("Tag Not Found!");
                }
            }
            catch (Exception ex)
            {
                // With a TagManagerBase manager, WriteTag only queues the value, so a later
                // failure of the device write is not reported here.
                MetroFramework.MetroMessageBox.Show(this, "Error: " + ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }
        private void txtTagData_KeyPress(object sender, KeyPressEventArgs e)
        {
            // Keys.Enter and Keys.Return are both 13. Marking the key handled keeps the newline
            // out of the multiline box, and then the write runs as if the button were clicked.
            if (e.KeyChar == (char)Keys.Enter || e.KeyChar == (char)Keys.Return)
            {
                e.Handled = true;
                btnWrite.PerformClick();
            }
        }
        /// <summary>
        /// Matching is by object identity, so a Tag instance not already attached to a row is
        /// treated as new and gets its own row.
        /// </summary>
        private DataGridViewRow FindTagRow(Tag tag)
        {
            foreach (DataGridViewRow row in dgvTags.Rows)
            {
                // The exact type comparison skips rows whose Tag holds an object of a class
                // derived from Tag.
                if (row.Tag != null && row.Tag.GetType() == typeof(Tag))
                {
                    Tag t = (Tag)row.Tag;
                    if (ReferenceEquals(t, tag))
                    {
                        return row;
                    }
                }
            }
            return null;
        }
        /// <summary>
        /// A prefix match on the first column, and the first row wins. Because Automation Direct
        /// rows show "name (address)", the shortened name put in the name box still finds its row.
        /// </summary>
        private DataGridViewRow FindTagRowByName(string name)
        {
            foreach (DataGridViewRow row in dgvTags.Rows)
            {
                if (row.Cells[0].Value.ToString().StartsWith(name))
                {
                    return row;
                }
            }
            return null;
        }
        /// <summary>
        /// Runs on the UI thread and handles each tag in the update in turn: an unknown tag is
        /// appended and a known one has its value cell refreshed.
        /// </summary>
        private void UpdateUI(List<Tag> Tags)
        {
            try
            {
                foreach (Tag tag in Tags)
                {
                    DataGridViewRow row = FindTagRow(tag);

                    if (row == null)
                    {
                        AddTagToList(tag);
                    }
                    else
                    {
                        // The value is written as a string here, while AddTagToList stores the raw
                        // value object.
                        row.Cells[VALUE_COLUMN_HEADER].Value = tag.Value.ToString();
                    }
                }
            }
            catch
            {
            }
        }
        private void AddTagToList(Tag tag)
        {
            string automationDirectTagAddress = ZalraRex.Tag.GetAutomationDirectTagAddress(tag);

            if (automationDirectTagAddress == string.Empty)
            {
                dgvTags.Rows.Add(new object[] { tag.Name, tag.Value });
            }
            else
            {
                // The display text is the part of the name before the first comma plus the address
                // in brackets, e.g. "Motor,..." with address "A1" shows as "Motor (A1)".
                dgvTags.Rows.Add(new object[] { tag.Name.Split(",".ToCharArray())[0] + " (" + automationDirectTagAddress + ")", tag.Value });
            }
            // Rows.Add appends, so the last row is the new one. Attaching the Tag object is what
            // FindTagRow and the click handlers depend on.
            dgvTags.Rows[dgvTags.Rows.Count - 1].Tag = tag;
        }
        private void txtTagData_DoubleClick(object sender, EventArgs e)
        {
            // The comparison ignores case, so "TRUE" toggles to "False".
            if (txtTagData.Text.Equals("true", StringComparison.InvariantCultureIgnoreCase))
            {
                txtTagData.Text = "False";
            }
            else if (txtTagData.Text.Equals("false", StringComparison.InvariantCultureIgnoreCase))
            {
                txtTagData.Text = "True";
            }
            else
            {
                // When the text is not a boolean, it is seeded with a default for the CIPType of
                // the row the name box points to. Other types, or no matching row, leave the text
                // unchanged.
                DataGridViewRow row = FindTagRowByName(txtTagName.Text);
                if (row != null && row.Tag != null && row.Tag.GetType() == typeof(Tag))
                {
                    Tag t = (Tag)row.Tag;
                    if (t.CIPType == typeof(bool))
                    {
                        txtTagData.Text = "False";
                    }
                    else if (t.CIPType == typeof(int))
                    {
                        txtTagData.Text = "0";
                    }
                    else if (t.CIPType == typeof(float))
                    {
                        txtTagData.Text = "0.00";
                    }
                    else if (t.CIPType == typeof(UInt16))
                    {
                        txtTagData.Text = "0";
                    }
                }
            }
        }
        /// <summary>
        /// FullRowSelect with MultiSelect off means the selected cells are this row's name and
        /// value, in column order. Mono also raises this while only one cell of the row is
        /// selected, so it waits for both.
        /// </summary>
        private void dgvTags_SelectionChanged(object sender, EventArgs e)
        {
            DataGridViewSelectedCellCollection selectedCells = dgvTags.SelectedCells;
            if (selectedCells.Count < 2)
            {
                return;
            }
            string tagName = selectedCells[0].Value.ToString();
            string tagValue = selectedCells[1].Value.ToString();

            //take off naming 'extensions' if they exist
            string[] split = tagName.Split(" ".ToCharArray());
            if (split.Length > 1)
            {
                txtTagName.Text = split[0];
            }
            else
            {
                txtTagName.Text = tagName;
            }
            
            txtTagData.Text = tagValue;
        }
        #endregion

        #region - Styles -
        /// <summary>
        /// Each Metro child control keeps its own Theme, so the setter pushes the value to the
        /// grid, the text boxes, the labels and the button.
        /// </summary>
        public MetroFramework.MetroThemeStyle MetroTheme
        {
            get
            {
                return Theme;
            }
            set
            {
                Theme = value;
                dgvTags.Theme = value;
                txtTagData.Theme = value;
                txtTagDataHeader.Theme = value;
                txtTagName.Theme = value;
                txtTagNameHeader.Theme = value;
                btnWrite.Theme = value;
            }
        }
        /// <summary>
        /// Color style works like MetroTheme: the value is copied to each listed child control.
        /// </summary>
        public MetroFramework.MetroColorStyle MetroStyle
        {
            get
            {
                return Style;
            }
            set
            {
                Style = value;
                dgvTags.Style = value;
                txtTagData.Style = value;
                txtTagDataHeader.Style = value;
                txtTagName.Style = value;
                txtTagNameHeader.Style = value;
                btnWrite.Style = value;
            }
        }

        #endregion

        /// <summary>
        /// Applies the same toggle and type-default logic as txtTagData_DoubleClick, on a single
        /// click.
        /// </summary>
        private void txtTagData_Click(object sender, EventArgs e)
        {
            if (txtTagData.Text.Equals("true", StringComparison.InvariantCultureIgnoreCase))
            {
                txtTagData.Text = "False";
            }
            else if (txtTagData.Text.Equals("false", StringComparison.InvariantCultureIgnoreCase))
            {
                txtTagData.Text = "True";
            }
            else
            {
                DataGridViewRow row = FindTagRowByName(txtTagName.Text);
                if (row != null && row.Tag != null && row.Tag.GetType() == typeof(Tag))
                {
                    Tag t = (Tag)row.Tag;
                    if (t.CIPType == typeof(bool))
                    {
                        txtTagData.Text = "False";
                    }
                    else if (t.CIPType == typeof(int))
                    {
                        txtTagData.Text = "0";
                    }
                    else if (t.CIPType == typeof(float))
                    {
                        txtTagData.Text = "0.00";
                    }
                    else if (t.CIPType == typeof(UInt16))
                    {
                        txtTagData.Text = "0";
                    }
                }
            }
        }

        #endregion
    }
}
