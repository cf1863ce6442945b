/*
 * A dialog for choosing a base workbook and a list of scenario workbooks, which then either runs
 * the comparison itself or closes with OK for its caller. Workbooks come from a file dialog
 * through openWorkbook, or from a FormBatchWorkbook picker whose choice arrives through
 * BatchWorkbook. workbookBase and workbookCompare hold the pending choices. setEnabled allows
 * adding only when both have the same real workbook type, and comparing needs a base plus at least
 * one listed scenario. In standalone export mode btnCompare_Click calls Compare on the base with
 * the listed scenarios and a chosen output path; other modes just return DialogResult.OK.
 */
using System;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using System.Collections.Generic;
using System.Net;
using System.Text;

namespace WorkloadModeller
{
    /// <summary>
    /// Holds no workbook data of its own beyond the two pending slots, the batch choice and the
    /// list box items, which are wmWorkbook objects.
    /// </summary>
    public class FormCompareWorkbooks : Form
    {
        /// <summary>
        /// Host desktop object: its profile store remembers the last browse folder, and it is
        /// passed on for profile string lookup and for choosing the save file.
        /// </summary>
        Talbenor.SIS.GisLink.Library.Desktop sis;

        // The reference workbook to compare against.
        wmWorkbook workbookBase;

        // The workbook waiting to be added to the comparison list.
        wmWorkbook workbookCompare; 

        //Form used for batch comparison
        FormBatch formBatch;

        //Comparable workbook - batch compare mode
        wmWorkbook comparableWorkbook;

        /// <summary>
        /// Designer-created container and controls; InitializeComponent builds every control below,
        /// and Dispose releases the container.
        /// </summary>
        private System.ComponentModel.IContainer components;
        private Button btnCompare;
        private Button btnCancel;
        internal TextBox baseFileBox;
        internal Label baseLabel;
        private Button btnBrowseBase;
        private Button btnBrowseCompare;
        internal Label compareLabel;
        internal TextBox compareFileBox;
        private ListBox lstCompare;
        internal Label scenariosLabel;
        private Button btnAdd;
        private Button btnRemove;
        internal Label baseCaptionLabel;
        internal Label compareCaptionLabel;
        internal Label statusLabel;
        internal CheckBox retainDatabaseCheck;
        private LinkLabel link_batchcompare_base;
        private LinkLabel link_batchcompare_compare;
        internal Label outputLabel;

        /// <summary>
        /// formBatch is optional and stays null when omitted, but Load reads it in both comparer
        /// export modes, so those modes need a batch form passed in.
        /// </summary>
        public FormCompareWorkbooks(Talbenor.SIS.GisLink.Library.Desktop sis, FormBatch formBatch = null)
        {
            InitializeComponent();

            this.sis = sis;
            if (formBatch != null)
            {
                this.formBatch = formBatch;
            }

            // These assignments run after InitializeComponent, so they replace the Name values the
            // designer code set from EmbeddedStringLoader.
            this.btnCompare.Name = IWMCommon.sWMBaseWorkbook;
            this.btnCancel.Name = IWMCommon.sWMCompareWorkbook;
            this.btnBrowseBase.Name = IWMCommon.sWMAddWorkbookToList;
            this.btnBrowseCompare.Name = IWMCommon.sWMRemoteWorkbookFromList;
            this.lstCompare.Name = IWMCommon.sWMWorkbookList;
            this.btnAdd.Name = IWMCommon.sWMBatchBaseBtn;
            this.btnRemove.Name = IWMCommon.sWMBatchCompareBtn;
            this.link_batchcompare_base.Name = IWMCommon.sWMBatchCompareLinks;
            this.link_batchcompare_compare.Name = IWMCommon.sWMBatchCompareLinksScenario;
        }

        private void FormCompareWorkbooks_Load(object sender, EventArgs e)
        {
            // The host name is compared under the current culture, ignoring case, kana type and
            // width; only on a match does the retain-database checkbox become visible, and
            // retainDatabase reports its state only then.
            string stName = System.Net.Dns.GetHostName();
            if (string.Compare(stName, "DEVHOST01", System.Globalization.CultureInfo.CurrentCulture, System.Globalization.CompareOptions.IgnoreCase | System.Globalization.CompareOptions.IgnoreKanaType | System.Globalization.CompareOptions.IgnoreWidth) == 0)
                retainDatabaseCheck.Visible = true;

            // Both comparer modes relabel the compare button and the title. The batch links appear
            // only when the batch form reports at least one comparable workbook.
            if (ModellerUtilities.ExportMode == ModellerUtilities.ExportKind.lmComparer || 
                ModellerUtilities.ExportMode == ModellerUtilities.ExportKind.lmComparerT2)
            {
                btnCompare.Text = IWMCommon.sWMLoadWorkbooks;
                Text = IWMCommon.sWMWorkbookReader;
                if (formBatch.NumComparableWorkbooks() > 0)
                {
                    link_batchcompare_base.Visible = true;
                    link_batchcompare_compare.Visible = true;
                }
            }

            // T2 mode preloads the base case and scenarios from the batch form, so the user may be
            // able to compare without browsing at all.
            if (ModellerUtilities.ExportMode == ModellerUtilities.ExportKind.lmComparerT2)
            {
                outputLabel.Text = DesktopBridge.GetProfileString(sis, "IDS_STATUS_WKBK_COMPARE_LEGACY_DB", string.Empty);
                //If we are in batch comparison mode
                if (formBatch.workbookBaseCase != null)
                {
                    workbookBase = formBatch.workbookBaseCase;
                    baseFileBox.Text = workbookBase.fileLocation;
                    baseCaptionLabel.Text = string.Format(IWMCommon.sWMFormatted_Workbook_Type, workbookBase.workbookTypeCaption);
                    baseCaptionLabel.Visible = true;
                }
                //Populate the list of scenarios
                if (formBatch.workbookScenarios != null)
                {
                    foreach (wmWorkbook workbook in formBatch.workbookScenarios)
                    {
                        lstCompare.Items.Add(workbook);
                    }
                    // Compare is enabled only when a base with a real type exists and at least one
                    // scenario was listed; scenarios without a batch base case leave it disabled.
                    btnCompare.Enabled = (workbookBase != null) && (workbookBase.workbookType != (int)eExcelFileType.mwbNone) && (lstCompare.Items.Count > 0);
                }
            }
        }

        /// <summary>
        /// Holds the workbook picked in batch mode; the link handlers copy it into the base or
        /// compare slot after the picker, which receives this form, returns OK.
        /// </summary>
        public wmWorkbook BatchWorkbook
        {
            get
            {
                return comparableWorkbook;
            }
            set
            {
                comparableWorkbook = value;
            }
        }

        /// <summary>
        /// Null until a base is chosen by browsing, by the batch link or by T2 preloading.
        /// </summary>
        public wmWorkbook BaseCase
        {
            get
            {
                return workbookBase;
            }
        }

        /// <summary>
        /// The list of scenario workbooks chosen to compare with the base.
        /// </summary>
        public ListBox GetScenarioList()
        {
            // Returns the live list box, so a caller sees later additions and removals; its items
            // are wmWorkbook objects.
            return lstCompare;
        }

        /// <summary>
        /// Always returns a new workbook; when the dialog is cancelled nothing is opened, and the
        /// callers treat a null fileLocation as no file chosen.
        /// </summary>
        private wmWorkbook openWorkbook()
        {
            wmWorkbook workbook = new wmWorkbook();

            // An empty stored folder leaves the dialog on its default start folder.
            string sWMLastWorkbookDir = sis.GetProfileStr(HKCU.sWMLastCaptionDir, string.Empty);

            OpenFileDialog openFileDialog = new OpenFileDialog();
            openFileDialog.CheckFileExists = true;
            openFileDialog.CheckPathExists = true;
            openFileDialog.Title = IWMCommon.sWMBrowse_For_File;
            openFileDialog.Filter = IWMCommon.sWMExcel_workbook_filter;
            openFileDialog.Multiselect = false;
            if (!string.IsNullOrEmpty(sWMLastWorkbookDir))
                openFileDialog.InitialDirectory = sWMLastWorkbookDir;

            if (openFileDialog.ShowDialog() == DialogResult.OK)
            {
                string filename = openFileDialog.FileName;
                // The folder is stored before the workbook is opened, so the next browse starts
                // there even if opening fails.
                sis.SetProfileStr(HKCU.sWMLastCaptionDir, System.IO.Path.GetDirectoryName(filename));
                workbook.openWorkbook(filename);
            }

            return workbook;
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            Close();
        }

        private void btnBrowseBase_Click(object sender, EventArgs e)
        {
            workbookBase = openWorkbook();

            baseFileBox.Text = workbookBase.fileLocation;

            // Cancelled browse: workbookBase keeps the unopened object rather than null, and
            // adding is blocked.
            if (workbookBase.fileLocation == null)
            {
                baseCaptionLabel.Visible = false;

                btnAdd.Enabled = false;

                return;
            }

            baseCaptionLabel.Text = string.Format(IWMCommon.sWMFormatted_Workbook_Type, workbookBase.workbookTypeCaption);
            baseCaptionLabel.Visible = true;
            // Adding also depends on the pending compare workbook, so choosing a new base can
            // disable or enable it.
            setEnabled(btnAdd);

            //Make sure the base workbook is not also listed in the compare listbox!
            foreach (wmWorkbook wbk in lstCompare.Items)
            {
                // Duplicates are found by their ToString text, not by reference; a match only
                // warns and leaves the list and buttons unchanged.
                if (string.Compare(wbk.ToString() ?? string.Empty, workbookBase.ToString() ?? string.Empty, System.Globalization.CultureInfo.CurrentCulture, System.Globalization.CompareOptions.IgnoreCase | System.Globalization.CompareOptions.IgnoreKanaType | System.Globalization.CompareOptions.IgnoreWidth) == 0)
                {
                    ModellerUtilities.ShowMessage(IWMCommon.sWMcompareBase, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                }
            }
        }

        private void btnBrowseCompare_Click(object sender, EventArgs e)
        {
            workbookCompare = openWorkbook();

            compareFileBox.Text = workbookCompare.fileLocation;

            if (workbookCompare.fileLocation == null)
            {
                compareCaptionLabel.Visible = false;

                btnAdd.Enabled = false;

                return;
            }
            // Same pattern as the base browse, but here the checks below can also disable adding.
            compareCaptionLabel.Text = string.Format(IWMCommon.sWMFormatted_Workbook_Type, workbookCompare.workbookTypeCaption);
            compareCaptionLabel.Visible = true;
            // setEnabled runs before the duplicate checks so those checks can only turn adding
            // off, never back on.
            setEnabled(btnAdd);

            //Make sure the compare workbook is not already listed in the compare listbox!
            foreach (wmWorkbook wbk in lstCompare.Items)
            {
                if (string.Compare(wbk.ToString() ?? string.Empty, workbookCompare.ToString() ?? string.Empty, System.Globalization.CultureInfo.CurrentCulture, System.Globalization.CompareOptions.IgnoreCase | System.Globalization.CompareOptions.IgnoreKanaType | System.Globalization.CompareOptions.IgnoreWidth) == 0)
                {
                    ModellerUtilities.ShowMessage(IWMCommon.sWMcompareCompare, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    btnAdd.Enabled = false;
                }
            }
            //Make sure we are not trying to compare base case to a copy of itself!
            if (workbookBase != null && string.Compare(workbookBase.ToString() ?? string.Empty, workbookCompare.ToString() ?? string.Empty, System.Globalization.CultureInfo.CurrentCulture, System.Globalization.CompareOptions.IgnoreCase | System.Globalization.CompareOptions.IgnoreKanaType | System.Globalization.CompareOptions.IgnoreWidth) == 0)
            {
                ModellerUtilities.ShowMessage(IWMCommon.sWMcompareTheSame, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                // For example, with a base of the same name, setEnabled first enables adding on
                // matching types and this line then disables it again.
                btnAdd.Enabled = false;
            }
        }

        /// <summary>
        /// Enables the control only if both slots are set, neither type is mwbNone and the types
        /// are equal: types 2 and 2 enable it, 2 and 3 or any mwbNone disable it.
        /// </summary>
        private void setEnabled(Control control)
        {
            bool bValue = false;

            if( (workbookBase != null) && (workbookCompare != null) && 
                (workbookBase.workbookType != (int)eExcelFileType.mwbNone) && (workbookCompare.workbookType != (int)eExcelFileType.mwbNone) )
                bValue = (workbookBase.workbookType == workbookCompare.workbookType);

            control.Enabled = bValue;
        }

        private void btnAdd_Click(object sender, EventArgs e)
        {
            // The pending workbook moves into the list and its slot is cleared, so the same object
            // cannot be added twice by repeated clicks.
            lstCompare.Items.Add(workbookCompare);
            workbookCompare = null;
            compareFileBox.Text = null;
            compareCaptionLabel.Visible = false;
            btnAdd.Enabled = false;
            // Adding can only be enabled with a base set, so workbookBase is not null here.
            btnCompare.Enabled = (workbookBase.workbookType != (int)eExcelFileType.mwbNone) && (lstCompare.Items.Count > 0);
        }

        private void btnRemove_Click(object sender, EventArgs e)
        {
            // SelectedIndex of -1 means nothing is selected, so the warning is shown instead of
            // removing.
            if (lstCompare.SelectedIndex != -1)
            {
                lstCompare.Items.Remove(lstCompare.SelectedItem);
            }
            else
            {
                ModellerUtilities.ShowMessage(IWMCommon.sWMListItemNotSelected, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }

            // Rechecked after every removal; removing the last scenario disables compare.
            btnCompare.Enabled = (workbookBase != null) && (workbookBase.workbookType != (int)eExcelFileType.mwbNone) && (lstCompare.Items.Count > 0);
        }

        private void btnCompare_Click(object sender, EventArgs e)
        {
            // Copies the items so Compare receives a plain list rather than the list box
            // collection.
            List<wmWorkbook> list = new List<wmWorkbook>();
            foreach (wmWorkbook workbook in lstCompare.Items)
            {
                list.Add(workbook);
            }

            // If no save file is chosen the click does nothing further; the output path passed to
            // Compare is read from outputLabel.Text after this call.
            if (!ModellerUtilities.ChooseSaveFile(sis, string.Empty, outputLabel))
                return;

            if (ModellerUtilities.ExportMode == ModellerUtilities.ExportKind.lmStandAlone)
            {
                // The comparison runs synchronously on this thread, so both buttons are disabled
                // and the wait cursor shown until it returns.
                btnCompare.Enabled = false;
                btnCancel.Enabled = false;
                Cursor.Current = Cursors.WaitCursor;
                bool compareOK = false;
                try
                {
                    // Gives the base workbook a reference to this form before the comparison
                    // starts.
                    workbookBase.UpdateForm = this;
                    compareOK = workbookBase.Compare(list, outputLabel.Text);
                }
                catch (Exception exception)
                {
                    // After an exception compareOK is still false, so the failure message with
                    // ErrorMessage below is shown as well: two messages in all.
                    ModellerUtilities.ShowMessage(IWMCommon.sWMCaption_Compare_Fail + ": " + exception.Message, MessageBoxButtons.OK, MessageBoxIcon.Error);
                }

                // Cursor and buttons are restored whether Compare succeeded, failed or threw.
                Cursor.Current = Cursors.Default;
                btnCompare.Enabled = true;
                btnCancel.Enabled = true;
                if (compareOK)
                {
                    ModellerUtilities.ShowMessage(IWMCommon.sWMCaption_Compare_Success, MessageBoxButtons.OK, MessageBoxIcon.Information);
                }
                else
                {
                    ModellerUtilities.ShowMessage(IWMCommon.sWMCaption_Compare_Fail + workbookBase.ErrorMessage, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                }
            }
            else
            {
                // Any mode other than standalone closes with OK after a save file is chosen,
                // without comparing here.
                DialogResult = DialogResult.OK;
                return;
            }
        }

        /// <summary>
        /// Null, empty or whitespace-only text hides the label instead of showing a blank status.
        /// </summary>
        public void setStatus(string status)
        {
            if (string.IsNullOrWhiteSpace(status))
            {
                statusLabel.Visible = false;
                return;
            }

            statusLabel.Text = status;
            statusLabel.Visible = true;
        }

        /// <summary>
        /// False whenever the checkbox is hidden, even if it were checked.
        /// </summary>
        public bool retainDatabase
        {
            get
            {
                if (retainDatabaseCheck.Visible)
                    return retainDatabaseCheck.Checked;
                else
                    return false;
            }
        }

        /// <summary>
        /// Batch-mode base choice: the user picks from the batch's comparable workbooks instead of
        /// browsing.
        /// </summary>
        private void btnBatchBase_Click(object sender, LinkLabelLinkClickedEventArgs e)
        {
            //Get all comparable workbooks from the batch
            List<wmWorkbook> comparable_workbooks = formBatch.getComparableWorkbooks();

            //We have the list - now get the user to pick one
            FormBatchWorkbook formBatchWorkbook = new FormBatchWorkbook(this, comparable_workbooks);
            formBatchWorkbook.StartPosition = FormStartPosition.CenterParent;

            if (formBatchWorkbook.ShowDialog() == DialogResult.OK)
            {
                // Unlike browsing, the picked workbook's fileLocation is not checked for null
                // before use.
                workbookBase = comparableWorkbook;
                baseFileBox.Text = workbookBase.fileLocation;

                baseCaptionLabel.Text = string.Format(IWMCommon.sWMFormatted_Workbook_Type, workbookBase.workbookTypeCaption);
                baseCaptionLabel.Visible = true;
                setEnabled(btnAdd);

                //Make sure the base workbook is not also listed in the compare listbox!
                foreach (wmWorkbook wbk in lstCompare.Items)
                {
                    if (string.Compare(wbk.ToString() ?? string.Empty, workbookBase.ToString() ?? string.Empty, System.Globalization.CultureInfo.CurrentCulture, System.Globalization.CompareOptions.IgnoreCase | System.Globalization.CompareOptions.IgnoreKanaType | System.Globalization.CompareOptions.IgnoreWidth) == 0)
                    {
                        ModellerUtilities.ShowMessage(IWMCommon.sWMcompareBase, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    }
                }
            }
        }

        /// <summary>
        /// Batch-mode compare choice, with the same duplicate and same-as-base checks as browsing
        /// for a compare workbook.
        /// </summary>
        private void btnBatchCompare_Click(object sender, LinkLabelLinkClickedEventArgs e)
        {
            //Get all comparable workbooks from the batch
            List<wmWorkbook> comparable_workbooks = formBatch.getComparableWorkbooks();

            //We have the list - now get the user to pick one
            FormBatchWorkbook formBatchWorkbook = new FormBatchWorkbook(this, comparable_workbooks);
            formBatchWorkbook.StartPosition = FormStartPosition.CenterParent;

            if (formBatchWorkbook.ShowDialog() == DialogResult.OK)
            {
                workbookCompare = comparableWorkbook;
                compareFileBox.Text = workbookCompare.fileLocation;

                compareCaptionLabel.Text = string.Format(IWMCommon.sWMFormatted_Workbook_Type, workbookCompare.workbookTypeCaption);
                compareCaptionLabel.Visible = true;
                // As in the browse handler, adding is enabled first and the checks below may
                // disable it again.
                setEnabled(btnAdd);

                //Make sure the compare workbook is not already listed in the compare listbox!
                foreach (wmWorkbook wbk in lstCompare.Items)
                {
                    if (string.Compare(wbk.ToString() ?? string.Empty, workbookCompare.ToString() ?? string.Empty, System.Globalization.CultureInfo.CurrentCulture, System.Globalization.CompareOptions.IgnoreCase | System.Globalization.CompareOptions.IgnoreKanaType | System.Globalization.CompareOptions.IgnoreWidth) == 0)
                    {
                        ModellerUtilities.ShowMessage(IWMCommon.sWMcompareCompare, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                        btnAdd.Enabled = false;
                    }
                }
                //Make sure we are not trying to compare base case to itself!
                if (workbookBase != null && string.Compare(workbookBase.ToString() ?? string.Empty, workbookCompare.ToString() ?? string.Empty, System.Globalization.CultureInfo.CurrentCulture, System.Globalization.CompareOptions.IgnoreCase | System.Globalization.CompareOptions.IgnoreKanaType | System.Globalization.CompareOptions.IgnoreWidth) == 0)
                {
                    ModellerUtilities.ShowMessage(IWMCommon.sWMcompareTheSame, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    btnAdd.Enabled = false;
                }
            }
        }

        private void lstCompare_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Remove is usable only while an item is selected.
            btnRemove.Enabled = !(lstCompare.SelectedIndex == -1);
        }

        /// <summary>
        /// Releases the designer container, then always calls the base Dispose even if that release
        /// throws.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            try
            {
                if (disposing && components != null)
                {
                    components.Dispose();
                }
            }
            finally
            {
                base.Dispose(disposing);
            }
        }

        /// <summary>
        /// Builds and places every control. Compare, add and remove start disabled; the caption,
        /// status, output labels, retain checkbox and batch links start hidden. Names and texts
        /// come from EmbeddedStringLoader by numeric id, and the handlers are wired here.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormCompareWorkbooks));
            this.btnCompare = new Button();
            this.btnCancel = new Button();
            this.baseFileBox = new TextBox();
            this.baseLabel = new Label();
            this.btnBrowseBase = new Button();
            this.btnBrowseCompare = new Button();
            this.compareLabel = new Label();
            this.compareFileBox = new TextBox();
            this.lstCompare = new ListBox();
            this.scenariosLabel = new Label();
            this.btnAdd = new Button();
            this.btnRemove = new Button();
            this.baseCaptionLabel = new Label();
            this.compareCaptionLabel = new Label();
            this.statusLabel = new Label();
            this.retainDatabaseCheck = new CheckBox();
            this.link_batchcompare_base = new LinkLabel();
            this.link_batchcompare_compare = new LinkLabel();
            this.outputLabel = new Label();
            this.SuspendLayout();
            // 
            // btnCompare
            // 
            this.btnCompare.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this.btnCompare.Enabled = false;
            this.btnCompare.Location = new Point(239, 199);
            this.btnCompare.Name = EmbeddedStringLoader.GetString(942373289);
            this.btnCompare.Size = new Size(95, 26);
            this.btnCompare.TabIndex = 16;
            this.btnCompare.Text = EmbeddedStringLoader.GetString(942373190);
            this.btnCompare.UseVisualStyleBackColor = true;
            this.btnCompare.Click += new EventHandler(this.btnCompare_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this.btnCancel.Location = new Point(340, 199);
            this.btnCancel.Name = EmbeddedStringLoader.GetString(942364360);
            this.btnCancel.Size = new Size(72, 26);
            this.btnCancel.TabIndex = 15;
            this.btnCancel.Text = EmbeddedStringLoader.GetString(942364379);
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += new EventHandler(this.btnCancel_Click);
            // 
            // baseFileBox
            // 
            this.baseFileBox.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.baseFileBox.Location = new Point(75, 14);
            this.baseFileBox.Name = EmbeddedStringLoader.GetString(942373204);
            this.baseFileBox.ReadOnly = true;
            this.baseFileBox.Size = new Size(259, 20);
            this.baseFileBox.TabIndex = 17;
            // 
            // baseLabel
            // 
            this.baseLabel.AutoSize = true;
            this.baseLabel.Location = new Point(12, 17);
            this.baseLabel.Name = EmbeddedStringLoader.GetString(942367356);
            this.baseLabel.Size = new Size(57, 13);
            this.baseLabel.TabIndex = 18;
            this.baseLabel.Text = EmbeddedStringLoader.GetString(942373218);
            // 
            // btnBrowseBase
            // 
            this.btnBrowseBase.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            this.btnBrowseBase.Location = new Point(340, 12);
            this.btnBrowseBase.Name = EmbeddedStringLoader.GetString(942373234);
            this.btnBrowseBase.Size = new Size(25, 26);
            this.btnBrowseBase.TabIndex = 19;
            this.btnBrowseBase.Text = EmbeddedStringLoader.GetString(942373142);
            this.btnBrowseBase.UseVisualStyleBackColor = true;
            this.btnBrowseBase.Click += new EventHandler(this.btnBrowseBase_Click);
            // 
            // btnBrowseCompare
            // 
            this.btnBrowseCompare.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            this.btnBrowseCompare.Location = new Point(340, 55);
            this.btnBrowseCompare.Name = EmbeddedStringLoader.GetString(942373144);
            this.btnBrowseCompare.Size = new Size(25, 26);
            this.btnBrowseCompare.TabIndex = 22;
            this.btnBrowseCompare.Text = EmbeddedStringLoader.GetString(942373142);
            this.btnBrowseCompare.UseVisualStyleBackColor = true;
            this.btnBrowseCompare.Click += new EventHandler(this.btnBrowseCompare_Click);
            // 
            // compareLabel
            // 
            this.compareLabel.AutoSize = true;
            this.compareLabel.Location = new Point(12, 60);
            this.compareLabel.Name = EmbeddedStringLoader.GetString(942373180);
            this.compareLabel.Size = new Size(49, 13);
            this.compareLabel.TabIndex = 21;
            this.compareLabel.Text = EmbeddedStringLoader.GetString(942373569);
            // 
            // compareFileBox
            // 
            this.compareFileBox.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.compareFileBox.Location = new Point(75, 57);
            this.compareFileBox.Name = EmbeddedStringLoader.GetString(942373584);
            this.compareFileBox.ReadOnly = true;
            this.compareFileBox.Size = new Size(259, 20);
            this.compareFileBox.TabIndex = 20;
            // 
            // lstCompare
            // 
            this.lstCompare.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            this.lstCompare.FormattingEnabled = true;
            this.lstCompare.Location = new Point(75, 106);
            this.lstCompare.Name = EmbeddedStringLoader.GetString(942373614);
            this.lstCompare.Size = new Size(259, 82);
            this.lstCompare.TabIndex = 23;
            this.lstCompare.SelectedIndexChanged += new EventHandler(this.lstCompare_SelectedIndexChanged);
            // 
            // scenariosLabel
            // 
            this.scenariosLabel.Location = new Point(12, 106);
            this.scenariosLabel.Name = EmbeddedStringLoader.GetString(942373510);
            this.scenariosLabel.Size = new Size(57, 82);
            this.scenariosLabel.TabIndex = 24;
            this.scenariosLabel.Text = EmbeddedStringLoader.GetString(942373515);
            // 
            // btnAdd
            // 
            this.btnAdd.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            this.btnAdd.Enabled = false;
            this.btnAdd.Location = new Point(371, 55);
            this.btnAdd.Name = EmbeddedStringLoader.GetString(942373566);
            this.btnAdd.Size = new Size(40, 26);
            this.btnAdd.TabIndex = 25;
            this.btnAdd.Text = EmbeddedStringLoader.GetString(942364317);
            this.btnAdd.UseVisualStyleBackColor = true;
            this.btnAdd.Click += new EventHandler(this.btnAdd_Click);
            // 
            // btnRemove
            // 
            this.btnRemove.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            this.btnRemove.Enabled = false;
            this.btnRemove.Location = new Point(340, 106);
            this.btnRemove.Name = EmbeddedStringLoader.GetString(942373463);
            this.btnRemove.Size = new Size(72, 26);
            this.btnRemove.TabIndex = 26;
            this.btnRemove.Text = EmbeddedStringLoader.GetString(942373483);
            this.btnRemove.UseVisualStyleBackColor = true;
            this.btnRemove.Click += new EventHandler(this.btnRemove_Click);
            // 
            // baseCaptionLabel
            // 
            this.baseCaptionLabel.AutoSize = true;
            this.baseCaptionLabel.Location = new Point(85, 37);
            this.baseCaptionLabel.Name = EmbeddedStringLoader.GetString(942373496);
            this.baseCaptionLabel.Size = new Size(80, 13);
            this.baseCaptionLabel.TabIndex = 27;
            this.baseCaptionLabel.Text = EmbeddedStringLoader.GetString(942373396);
            this.baseCaptionLabel.Visible = false;
            // 
            // compareCaptionLabel
            // 
            this.compareCaptionLabel.AutoSize = true;
            this.compareCaptionLabel.Location = new Point(85, 80);
            this.compareCaptionLabel.Name = EmbeddedStringLoader.GetString(942373409);
            this.compareCaptionLabel.Size = new Size(72, 13);
            this.compareCaptionLabel.TabIndex = 28;
            this.compareCaptionLabel.Text = EmbeddedStringLoader.GetString(942373437);
            this.compareCaptionLabel.Visible = false;
            // 
            // statusLabel
            // 
            this.statusLabel.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            this.statusLabel.AutoSize = true;
            this.statusLabel.Location = new Point(12, 215);
            this.statusLabel.Name = EmbeddedStringLoader.GetString(942373833);
            this.statusLabel.Size = new Size(41, 13);
            this.statusLabel.TabIndex = 29;
            this.statusLabel.Text = EmbeddedStringLoader.GetString(942373861);
            this.statusLabel.Visible = false;
            // 
            // retainDatabaseCheck
            // 
            this.retainDatabaseCheck.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            this.retainDatabaseCheck.AutoSize = true;
            this.retainDatabaseCheck.Location = new Point(15, 194);
            this.retainDatabaseCheck.Name = EmbeddedStringLoader.GetString(942373876);
            this.retainDatabaseCheck.Size = new Size(104, 17);
            this.retainDatabaseCheck.TabIndex = 30;
            this.retainDatabaseCheck.Text = EmbeddedStringLoader.GetString(942373769);
            this.retainDatabaseCheck.UseVisualStyleBackColor = true;
            this.retainDatabaseCheck.Visible = false;
            // 
            // link_batchcompare_base
            // 
            this.link_batchcompare_base.AutoSize = true;
            this.link_batchcompare_base.Location = new Point(339, 39);
            this.link_batchcompare_base.Name = EmbeddedStringLoader.GetString(942373799);
            this.link_batchcompare_base.Size = new Size(46, 13);
            this.link_batchcompare_base.TabIndex = 31;
            this.link_batchcompare_base.TabStop = true;
            this.link_batchcompare_base.Text = EmbeddedStringLoader.GetString(942373701);
            this.link_batchcompare_base.Visible = false;
            this.link_batchcompare_base.LinkClicked += new LinkLabelLinkClickedEventHandler(this.btnBatchBase_Click);
            // 
            // link_batchcompare_compare
            // 
            this.link_batchcompare_compare.AutoSize = true;
            this.link_batchcompare_compare.Location = new Point(339, 84);
            this.link_batchcompare_compare.Name = EmbeddedStringLoader.GetString(942373717);
            this.link_batchcompare_compare.Size = new Size(46, 13);
            this.link_batchcompare_compare.TabIndex = 32;
            this.link_batchcompare_compare.TabStop = true;
            this.link_batchcompare_compare.Text = EmbeddedStringLoader.GetString(942373701);
            this.link_batchcompare_compare.Visible = false;
            this.link_batchcompare_compare.LinkClicked += new LinkLabelLinkClickedEventHandler(this.btnBatchCompare_Click);
            // 
            // outputLabel
            // 
            this.outputLabel.AutoSize = true;
            this.outputLabel.ForeColor = Color.Blue;
            this.outputLabel.Location = new Point(125, 195);
            this.outputLabel.Name = EmbeddedStringLoader.GetString(942373751);
            this.outputLabel.Size = new Size(83, 13);
            this.outputLabel.TabIndex = 40;
            this.outputLabel.Text = EmbeddedStringLoader.GetString(942373640);
            this.outputLabel.Visible = false;
            // 
            // FormCompareWorkbooks
            // 
            this.AutoScaleDimensions = new SizeF(6f, 13f);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new Size(424, 237);
            this.Controls.Add(this.outputLabel);
            this.Controls.Add(this.link_batchcompare_compare);
            this.Controls.Add(this.link_batchcompare_base);
            this.Controls.Add(this.retainDatabaseCheck);
            this.Controls.Add(this.statusLabel);
            this.Controls.Add(this.compareCaptionLabel);
            this.Controls.Add(this.baseCaptionLabel);
            this.Controls.Add(this.btnRemove);
            this.Controls.Add(this.btnAdd);
            this.Controls.Add(this.scenariosLabel);
            this.Controls.Add(this.lstCompare);
            this.Controls.Add(this.btnBrowseCompare);
            this.Controls.Add(this.compareLabel);
            this.Controls.Add(this.compareFileBox);
            this.Controls.Add(this.btnBrowseBase);
            this.Controls.Add(this.baseLabel);
            this.Controls.Add(this.baseFileBox);
            this.Controls.Add(this.btnCompare);
            this.Controls.Add(this.btnCancel);
            this.Icon = (Icon)resources.GetObject(EmbeddedStringLoader.GetString(942368919));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = EmbeddedStringLoader.GetString(942373670);
            this.Text = EmbeddedStringLoader.GetString(942373689);
            this.Load += new EventHandler(this.FormCompareWorkbooks_Load);
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
