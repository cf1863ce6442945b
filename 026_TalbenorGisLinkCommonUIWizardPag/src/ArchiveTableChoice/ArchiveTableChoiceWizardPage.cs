/*
 * Wizard page that lists database tables in a grid, with a checkbox per table for whether it
 * should be archived, and passes the user's choices to a controller. When the wizard raises
 * Initialize, the page shows a wait cursor and asks the controller to load the tables. The tables
 * arrive later through OnArchiveTableCollectionRefresh, which rebuilds a DataTable bound to the
 * grid and restores the cursor. Checkbox edits are committed at once, so CellValueChanged can map
 * each tick to an ArchiveState, send it to SetDesiredState and enable Next. AttachController must
 * run before Initialize or Rollback fire, because both handlers dereference m_Controller.
 */
using AeroWizard;
using Talbenor.DataAccess;
using Talbenor.GisLink.Common.Data.Db.Archiving;
using System;
using System.ComponentModel;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;

namespace Talbenor.GisLink.Common.UI.WizardPageControls.ArchiveTableChoice
{
    /// <summary>
    /// ARCHIVE TABLES: Allows the user to choose which tables are to be archived.
    /// </summary>
    [DesignerCategory("Code")]
    public class ArchiveTableChoiceWizardPage : GisLinkWizardPage, IArchiveTableChoiceView
    {
        #region Event handlers

        /// <summary>
        /// Called when the 'cancel' command has been used to exit the wizard, but after the wizard has validated the current page and made a final decision about whether the cancellation is to be honoured. Use this event to roll back the allocation of resources used during the page.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        void ArchiveTableChoiceWizardPage_Rollback(object sender, WizardPageConfirmEventArgs e)
        {
            // The controller owns the collection loaded during Initialize, so clearing it is
            // delegated there.
            m_Controller.ClearArchiveTableCollection();
        }

        #endregion

        #region Construction

        /// <summary>
        /// Construct.
        /// </summary>
        /// <param name="title">The page title.</param>
        public ArchiveTableChoiceWizardPage(string title)
            : base(title, false)
        {
            // Next stays disabled until a cell value changes in the grid.
            AllowNext = false;
            // These four strings serve as both the DataTable column names and the grid columns'
            // DataPropertyName, Name and HeaderText. Binding matches the two by string, so they
            // must be set before InitControls reads them.
            m_UserSelectionColumnName = "Archived";
            m_TableColumnName = "Table";
            m_ArchiveColumnName = "Currently Archived";
            m_MetadataDataTableName = "Metadata";
            Name = "ArchiveTableChoiceWizardPage";
            InitControls();

            // Both handlers are hooked here, so they run for every Rollback and Initialize the
            // wizard raises on this page.
            Rollback += ArchiveTableChoiceWizardPage_Rollback;
            Initialize += ArchiveTableChoiceWizardPage_Initialize;
        }

        #endregion

        #region Public methods

        /// <summary>
        /// The controller is stored and used by later handlers; nothing here checks it for null.
        /// </summary>
        public void AttachController(IArchiveTableChoiceController controller)
        {
            m_Controller = controller;
        }

        #endregion

        /// <summary>
        /// Called when the wizard is about to show the page for the first time. Use this event to initialise a page that requires more resources or is more time-consuming to prepare than is necessary for an interactive wizard. Do not use this event for initialising controls from data held in a persistent store: use a BeforeDisplayContent event for that.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void ArchiveTableChoiceWizardPage_Initialize(object sender, WizardPageInitEventArgs e)
        {
            // This disables Next and shows the wait cursor; only OnArchiveTableCollectionRefresh
            // restores the default cursor.
            SetStateNotReadyForUserInput();

            try
            {
                // No result is returned here; the loaded tables reach the page through the
                // observer callback OnArchiveTableCollectionRefresh.
                m_Controller.GetArchiveTableCollection();
            }
            catch (TalbenorDbException x)
            {
                // Only TalbenorDbException is caught and shown; any other exception propagates to
                // the wizard.
                MessageBox.Show(x.Message, "Error");
            }
        }

        /// <summary>
        /// This resets the cursor only; Next is left disabled until the user changes a cell.
        /// </summary>
        private void SetStateReadyForUserInput()
        {
            this.Cursor = Cursors.Default;
        }

        private void SetStateNotReadyForUserInput()
        {
            AllowNext = false;
            this.Cursor = Cursors.WaitCursor;
        }

        /// <summary>
        /// Observer callback: it rebuilds the grid from the event's tables, then ends the wait
        /// state begun in Initialize.
        /// </summary>
        public void OnArchiveTableCollectionRefresh(object sender, ArchiveTableCollectionChangeEventArgs e)
        {
            UpdateArchiveTables(e.Tables);
            SetStateReadyForUserInput();
        }

        /// <summary>
        /// A new DataTable replaces the previous data source instead of being merged into it, so
        /// the grid rows match the given dictionary exactly; an empty dictionary gives an empty
        /// grid.
        /// </summary>
        private void UpdateArchiveTables(Dictionary<string, ArchiveTable> tables)
        {
            DataTable databoundTable = GetBindableArchiveTablesDataTable();
            foreach (KeyValuePair<string, ArchiveTable> thisTable in tables)
            {
                ArchiveTable at = thisTable.Value;
                string tableName = thisTable.Key;
                bool currentlyArchived = ConvertArchiveStateToBool(at.CurrentState);
                bool markedForArchive =  ConvertArchiveStateToBool(at.DesiredState);
                // The values must follow the column order from GetBindableArchiveTablesDataTable.
                // For example, table "Roads" with CurrentState ArchiveableOrArchived and
                // DesiredState Unknown becomes {true, "Roads", false}.
                databoundTable.Rows.Add(new object[] { currentlyArchived, tableName, markedForArchive });
            }

            m_ArchiveTableGridView.DataSource = databoundTable;
            m_ArchiveTableGridView.ClearSelection(); // Having a known state which is always the same
        }

        /// <summary>
        /// The columns are currently-archived (bool), table name (string, the default type for Add
        /// with a name only) and user selection (bool), in that order.
        /// </summary>
        private DataTable GetBindableArchiveTablesDataTable()
        {
            return new DataTable(m_MetadataDataTableName)
            {
                Columns = { { m_ArchiveColumnName, typeof(bool) }, m_TableColumnName, { m_UserSelectionColumnName, typeof(bool) } }
            };
        }

        /// <summary>
        /// Only two states are produced, so a row loaded as Unknown and then ticked and unticked is
        /// sent back as NotArchiveable, not Unknown.
        /// </summary>
        private ArchiveState ConvertBoolToArchiveState(bool boolean)
        {
            if (boolean)
            {
                return ArchiveState.ArchiveableOrArchived;
            }

            return ArchiveState.NotArchiveable;
        }

        /// <summary>
        /// Unknown, and any value not listed, reads as unticked.
        /// </summary>
        private bool ConvertArchiveStateToBool(ArchiveState state)
        {
            switch (state)
            {
                    case ArchiveState.ArchiveableOrArchived:
                    return true;
                    case ArchiveState.NotArchiveable:
                    return false;
                    case ArchiveState.Unknown:
                    return false;
            }

            return false;
        }
        
        private void m_ArchiveTableGridView_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            // The column is identified by the grid column's Name, not by its position.
            string columnName = m_ArchiveTableGridView.Columns[e.ColumnIndex].Name;
            string tableName = GetTableNameFromDataGridViewChangeEvent(e);
            if (columnName == m_UserSelectionColumnName)
            {
                // The cell value is read after EndEdit in the dirty-state handler has committed
                // the tick, and the cast expects a bool.
                bool userSelection = (bool)m_ArchiveTableGridView[e.ColumnIndex, e.RowIndex].Value;
                ArchiveState newState = ConvertBoolToArchiveState(userSelection);
                m_Controller.SetDesiredState(tableName, newState);
            }

            // Next is enabled after a change in any column, not only the selection column.
            AllowNext = true;
        }

        private string GetTableNameFromDataGridViewChangeEvent(DataGridViewCellEventArgs e)
        {
            // The table name is read from the row's table-name cell, using the Name given in
            // SetupTableNameGridColumn.
            return m_ArchiveTableGridView.Rows[e.RowIndex].Cells[m_TableColumnName].Value.ToString();
        }

        private void m_ArchiveTableGridView_CurrentCellDirtyStateChanged(object sender, EventArgs e)
        {
            // If we don't handle when the dirty cell state changes, the grid view doesn't refresh if the user clicks another cell.
            // We need to handle this so that we can perform any cell update events without further user action.
            if (CurrentCellIsEditableDirtyCheckBox())
                m_ArchiveTableGridView.EndEdit();
        }

        /// <summary>
        /// All three conditions must hold: the current cell is a checkbox, it is being edited, and
        /// it has an uncommitted change. This keeps EndEdit away from other cell types.
        /// </summary>
        private bool CurrentCellIsEditableDirtyCheckBox()
        {
            return m_ArchiveTableGridView.CurrentCell as DataGridViewCheckBoxCell != null && m_ArchiveTableGridView.CurrentCell.IsInEditMode && m_ArchiveTableGridView.IsCurrentCellDirty;
        }

        /// <summary>
        /// All controls are created before any setup runs, because SetupArchiveTableGridView adds
        /// the three columns and AddControlsToWizardPage nests the grid.
        /// </summary>
        protected override void InitControls()
        {
            m_ArchiveTableGridView = new DataGridView();
            m_TableNameGridColumn = new DataGridViewTextBoxColumn();
            m_ArchiveSelectionGridColumn = new DataGridViewCheckBoxColumn();
            m_CurrentlyArchivedGridColumn = new DataGridViewCheckBoxColumn();
            m_TableLayoutPanel = new TableLayoutPanel();

            SetupTableLayoutPanel();
            SetupTableNameGridColumn();
            SetupArchiveSelectionGridColumn();
            SetupCurrentlyArchivedGridColumn();
            SetupArchiveTableGridView();
            AddControlsToWizardPage();
        }

        private void SetupTableLayoutPanel()
        {
            m_TableLayoutPanel.Dock = DockStyle.Fill;
            m_TableLayoutPanel.Padding = new Padding(10);
        }

        private void AddControlsToWizardPage()
        {
            m_TableLayoutPanel.Controls.Add(m_ArchiveTableGridView);
            Controls.Add(m_TableLayoutPanel);
        }

        private void SetupTableNameGridColumn()
        {
            // Fill lets this column take whatever width the fixed-width checkbox columns leave,
            // but never less than 100 pixels.
            m_TableNameGridColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            m_TableNameGridColumn.DataPropertyName = m_TableColumnName;
            m_TableNameGridColumn.HeaderText = m_TableColumnName;
            m_TableNameGridColumn.MinimumWidth = 100;
            m_TableNameGridColumn.Name = m_TableColumnName;
            // The column is read-only, so the selection checkbox is the only cell the user can
            // edit.
            m_TableNameGridColumn.ReadOnly = true;
        }

        private void SetupArchiveSelectionGridColumn()
        {
            // This column binds to the DataTable's user-selection column, so ticks flow into that
            // DataTable.
            m_ArchiveSelectionGridColumn.DataPropertyName = m_UserSelectionColumnName;
            m_ArchiveSelectionGridColumn.HeaderText = m_UserSelectionColumnName;
            m_ArchiveSelectionGridColumn.MinimumWidth = 60;
            m_ArchiveSelectionGridColumn.Name = m_UserSelectionColumnName;
            m_ArchiveSelectionGridColumn.Width = 60;
        }

        private void SetupCurrentlyArchivedGridColumn()
        {
            m_CurrentlyArchivedGridColumn.DataPropertyName = m_ArchiveColumnName;
            m_CurrentlyArchivedGridColumn.HeaderText = m_ArchiveColumnName;
            m_CurrentlyArchivedGridColumn.MinimumWidth = 50;
            m_CurrentlyArchivedGridColumn.Name = m_UserSelectionColumnName;
            m_CurrentlyArchivedGridColumn.ReadOnly = true;
            // The column stays bound but hidden and read-only, so the current archive state is
            // kept in the DataTable without being shown.
            m_CurrentlyArchivedGridColumn.Visible = false;
        }

        private void SetupArchiveTableGridView()
        {
            m_ArchiveTableGridView.AllowUserToResizeRows = false;
            m_ArchiveTableGridView.AllowUserToResizeColumns = true;
            m_ArchiveTableGridView.RowHeadersVisible = false;
            // Adding and deleting rows are disabled, so rows come only from UpdateArchiveTables.
            m_ArchiveTableGridView.AllowUserToAddRows = false;
            m_ArchiveTableGridView.AllowUserToDeleteRows = false;
            m_ArchiveTableGridView.Dock = DockStyle.Fill;
            m_ArchiveTableGridView.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            m_ArchiveTableGridView.Name = "DataGridViewSpatialTables";
            m_ArchiveTableGridView.RowHeadersWidth = 30;
            // This sets the display order: table name, selection, then the hidden
            // currently-archived column.
            m_ArchiveTableGridView.Columns.AddRange(new DataGridViewColumn[] { m_TableNameGridColumn, m_ArchiveSelectionGridColumn, m_CurrentlyArchivedGridColumn});

            // Together, these two handlers turn each checkbox click into an immediate
            // SetDesiredState call.
            m_ArchiveTableGridView.CurrentCellDirtyStateChanged += m_ArchiveTableGridView_CurrentCellDirtyStateChanged;
            m_ArchiveTableGridView.CellValueChanged += new DataGridViewCellEventHandler(m_ArchiveTableGridView_CellValueChanged);
        }

        /// <summary>
        /// The view takes no action when the to-be-synced set changes.
        /// </summary>
        public void OnArchiveTablesToBeSyncedChange(object sender, ArchiveTableCollectionChangeEventArgs e)
        {
        }

        /// <summary>
        /// This field is assigned by AttachController and is used by the Initialize, Rollback and
        /// CellValueChanged handlers.
        /// </summary>
        private IArchiveTableChoiceController m_Controller;
        private string m_UserSelectionColumnName;
        private string m_TableColumnName;
        private string m_ArchiveColumnName;
        private string m_MetadataDataTableName;
        private DataGridView m_ArchiveTableGridView;
        private DataGridViewTextBoxColumn m_TableNameGridColumn;
        private DataGridViewCheckBoxColumn m_ArchiveSelectionGridColumn;
        private DataGridViewCheckBoxColumn m_CurrentlyArchivedGridColumn;
        private TableLayoutPanel m_TableLayoutPanel;
    }
}
