/*
 * A wizard page that lists spatial tables and shows the selected table's geometry column, SRID,
 * tolerance and extent. It lets the user run an extent calculation in the background, then save
 * calculated or hand-edited bounds. User actions go to one controller object that fills both
 * controller roles. Results come back through the observer callbacks, which use Invoke because the
 * calculation runs on a Task. Initialize loads the table list and attaches the selection handler,
 * and Rollback detaches it and clears the list. Next opens only once a save has validated, and the
 * wizard's Cancel stops a running calculation.
 */
namespace Talbenor.GisLink.Common.UI.WizardPageControls.DbSetExtents
{
    using System;
    using System.ComponentModel;
    using System.Drawing;
    using System.Threading;
    using System.Threading.Tasks;
    using System.Windows.Forms;
    using Talbenor.GisLink.Common.Data.Db;
    using Talbenor.GisLink.Common.UI.WizardPageControls.DbTable;

    /// <summary>
    /// Wizard page control used to calculate and save the extents of spatial tables in a database.
    /// </summary>
    public class DbSetExtentWizardPage : GisLinkWizardPage, IDbSetExtentsView, IDbSetExtentsModelObserver, IDbSpatialTableModelObserver, IWizardControlRegisterable
    {
        /// <summary>
        /// Used to access methods in DbSetExtentsController
        /// </summary>
        private IDbSetExtentsController SetExtentsController;
        
        /// <summary>
        /// Used when the view needs to communicate with table methods shared between views
        /// </summary>
        private IDbSpatialTableController TableController;
        
        /// <summary>
        /// Set to true by the first successful save and not reset anywhere here. It lets a later
        /// successful calculation reopen Next after OnCalculateExtentsBegin has closed it.
        /// </summary>
        private bool m_anyExtentsValidated;

        /// <summary>
        /// Marquee speed passed to the constructor. It is reapplied each time a calculation starts,
        /// because CalculateStateToggle sets the speed to 0 when a calculation ends.
        /// </summary>
        private int m_animSpeed;

        /// <summary>
        /// Replaced for each confirmed calculation and null until the first one, so the Cancelling
        /// handler does nothing before then. OnCalculateExtentsFailure also reads it so that a
        /// cancelled calculation is not reported.
        /// </summary>
        CancellationTokenSource tokenSource;

        #region Window Components

        private TableLayoutPanel TableLayoutPanelSetExtent;
        
        private ListBox ListBoxTables;

        private GroupBox GroupBoxSpatialExtent;

        /// <summary>
        /// Lower Y, Lower X, Upper Y and Upper X are the only editable boxes. Their text feeds both
        /// the Save enable check and the number parsing in ButtonSave_Click.
        /// </summary>
        private TextBox TextBoxLowerY;

        private TextBox TextBoxLowerX;

        private TextBox TextBoxUpperY;

        private TextBox TextBoxUpperX;

        /// <summary>
        /// Tolerance, SRID and geometry column are read-only displays of the selected table's
        /// metadata, and CalculateStateToggle does not touch them.
        /// </summary>
        private TextBox TextBoxTolerance;

        private TextBox TextBoxSrid;

        private TextBox TextBoxGeomColumn;

        private Button ButtonSave;

        private Button ButtonCalculate;

        private TableLayoutPanel TableLayoutPanelExtentComponents;

        private Label LabelGeomColTextBox;

        private Label LabelSridTextBox;

        private Label LabelToleranceTextBox;

        private Label LabelUpperXTextBox;

        private Label LabelUpperYTextBox;

        private Label LabelLowerXTextBox;

        private Label LabelLowerYTextBox;

        /// <summary>
        /// Marquee while a calculation runs and Continuous once it ends, as switched by
        /// CalculateStateToggle.
        /// </summary>
        private ProgressBar CalculationProgressBar;

        private TableLayoutPanel TableLayoutPanelCalculate;

        #endregion
        
         /// <summary>
        /// Initializes a new instance of the <see cref="DbSetExtentWizardPage"/> class.
        /// </summary>
        /// <param name="title">Title of page displayed to user</param>
        /// <param name="animationSpeed">Speed of calculation animation</param>
        public DbSetExtentWizardPage(string title, int animationSpeed) : base(title)
        {
            m_animSpeed = animationSpeed;
            m_anyExtentsValidated = false;
            // Next stays closed until a save validates, and the page is flagged as the wizard's
            // finish page.
            this.AllowNext = false;
            // Save starts disabled. UserInputsSaveEnableCheck and a successful calculation can
            // enable it later; a table selection or a failed validation disables it again.
            this.ButtonSave.Enabled = false;
            this.IsFinishPage = true;

            // Initialize handles each entry to the page and Rollback handles a Back press from it.
            // Together they attach and detach the list selection handler.
            base.Initialize += DbSetExtentWizardPage_Initialize;

            base.Rollback += DbSetExtentWizardPage_Rollback;
        }

        /// <summary>
        /// Handles the wizard's Cancel. It cancels the token of the latest calculation and asks the
        /// controller to stop. The token is checked only before CalculateSpatialExtents is called,
        /// so only the controller's Cancel can affect a calculation already running.
        /// </summary>
        private void ParentWizardControl_Cancelling(object sender, CancelEventArgs e)
        {
            if (tokenSource != null)
            {
                tokenSource.Cancel();
                this.SetExtentsController.Cancel();
            }
        }

        private void DbSetExtentWizardPage_Rollback(object sender, AeroWizard.WizardPageConfirmEventArgs e)
        {
            // Removing the handler here pairs with adding it in Initialize, so re-entering the
            // page does not stack a second handler.
            this.ListBoxTables.SelectedValueChanged -= this.ListBoxTables_SelectedValueChanged;
            this.TableController.ClearTableList();
        }

        private void DbSetExtentWizardPage_Initialize(object sender, AeroWizard.WizardPageInitEventArgs e)
        {
            this.ParentWizardControl.Cancelling += this.ParentWizardControl_Cancelling;
            // Resets the extent controller and requests the table list; OnTableListChanged fills
            // the list box.
            this.SetExtentsController.SetInitialState();
            this.TableController.GetTableList();
            // Empties all seven boxes so that values from an earlier visit do not show before a
            // table is chosen.
            ClearMetaDataControls();
            // Calculate remains disabled until a table is selected in
            // ListBoxTables_SelectedValueChanged.
            this.ButtonCalculate.Enabled = false;
            this.ListBoxTables.SelectedValueChanged += this.ListBoxTables_SelectedValueChanged;
            this.ListBoxTables.Refresh();
        }

        /// <summary>
        /// Builds a two-column grid. The table list spans both rows on the left. On the right, the
        /// metadata group takes the top 75% and the Calculate, Save and progress row takes the
        /// bottom 25%. Finally it wires the four extent boxes and both buttons to their handlers.
        /// </summary>
        protected override void InitControls()
        {
            this.TableLayoutPanelSetExtent = new TableLayoutPanel();
            this.ListBoxTables = new ListBox();
            this.GroupBoxSpatialExtent = new GroupBox();
            this.TextBoxLowerY = new TextBox();
            this.TextBoxLowerX = new TextBox();
            this.TextBoxUpperY = new TextBox();
            this.TextBoxUpperX = new TextBox();
            this.TextBoxTolerance = new TextBox();
            this.TextBoxSrid = new TextBox();
            this.TextBoxGeomColumn = new TextBox();
            this.ButtonSave = new Button();
            this.ButtonCalculate = new Button();
            this.TableLayoutPanelExtentComponents = new TableLayoutPanel();
            this.TableLayoutPanelCalculate = new TableLayoutPanel();
            this.LabelGeomColTextBox = new Label();
            this.LabelSridTextBox = new Label();
            this.LabelToleranceTextBox = new Label();
            this.LabelUpperXTextBox = new Label();
            this.LabelUpperYTextBox = new Label();
            this.LabelLowerXTextBox = new Label();
            this.LabelLowerYTextBox = new Label();
            this.CalculationProgressBar = new ProgressBar();
            this.TableLayoutPanelSetExtent.ColumnCount = 2;
            this.TableLayoutPanelSetExtent.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 50F));
            this.TableLayoutPanelSetExtent.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 50F));
            this.TableLayoutPanelSetExtent.Controls.Add(this.ListBoxTables, 0, 0);
            // Spanning both rows lets the table list run the full height of the page.
            this.TableLayoutPanelSetExtent.SetRowSpan(this.ListBoxTables, 2);
            this.TableLayoutPanelSetExtent.Controls.Add(this.GroupBoxSpatialExtent, 1, 0);
            this.TableLayoutPanelSetExtent.Controls.Add(this.TableLayoutPanelCalculate, 1, 1);
            this.TableLayoutPanelSetExtent.Dock = DockStyle.Fill;
            this.TableLayoutPanelSetExtent.Location = new Point(0, 0);
            this.TableLayoutPanelSetExtent.Name = "TableLayoutPanelSetExtent";
            this.TableLayoutPanelSetExtent.RowCount = 2;
            this.TableLayoutPanelSetExtent.RowStyles.Add(new RowStyle(SizeType.Percent, 75F));
            this.TableLayoutPanelSetExtent.RowStyles.Add(new RowStyle(SizeType.Percent, 25F));
            this.TableLayoutPanelSetExtent.TabIndex = 0;
            this.ListBoxTables.Dock = DockStyle.Fill;
            this.ListBoxTables.FormattingEnabled = true;
            this.ListBoxTables.Location = new Point(3, 9);
            this.ListBoxTables.Margin = new Padding(3, 11, 3, 3);
            this.ListBoxTables.Name = "ListBoxTables";
            this.ListBoxTables.TabIndex = 0;
            this.GroupBoxSpatialExtent.Controls.Add(this.TableLayoutPanelExtentComponents);
            this.GroupBoxSpatialExtent.Dock = DockStyle.Fill;
            this.GroupBoxSpatialExtent.Location = new Point(328, 3);
            this.GroupBoxSpatialExtent.Name = "GroupBoxSpatialExtent";
            this.GroupBoxSpatialExtent.TabIndex = 1;
            this.GroupBoxSpatialExtent.TabStop = false;
            this.GroupBoxSpatialExtent.Text = "Spatial Extent";
            this.TextBoxLowerY.Anchor = AnchorStyles.Left;
            this.TextBoxLowerY.Location = new Point(159, 211);
            this.TextBoxLowerY.Name = "TextBoxLowerY";
            this.TextBoxLowerY.Size = new Size(114, 20);
            this.TextBoxLowerY.TabIndex = 8;
            this.TextBoxLowerX.Anchor = AnchorStyles.Left;
            this.TextBoxLowerX.Location = new Point(159, 177);
            this.TextBoxLowerX.Name = "TextBoxLowerX";
            this.TextBoxLowerX.Size = new Size(114, 20);
            this.TextBoxLowerX.TabIndex = 7;
            this.TextBoxUpperY.Anchor = AnchorStyles.Left;
            this.TextBoxUpperY.Location = new Point(159, 143);
            this.TextBoxUpperY.Name = "TextBoxUpperY";
            this.TextBoxUpperY.Size = new Size(114, 20);
            this.TextBoxUpperY.TabIndex = 6;
            this.TextBoxUpperX.Anchor = AnchorStyles.Left;
            this.TextBoxUpperX.Location = new Point(159, 109);
            this.TextBoxUpperX.Name = "TextBoxUpperX";
            this.TextBoxUpperX.Size = new Size(114, 20);
            this.TextBoxUpperX.TabIndex = 5;
            this.TextBoxTolerance.Anchor = AnchorStyles.Left;
            this.TextBoxTolerance.Location = new Point(159, 75);
            this.TextBoxTolerance.Name = "TextBoxTolerance";
            this.TextBoxTolerance.ReadOnly = true;
            this.TextBoxTolerance.Size = new Size(114, 20);
            this.TextBoxTolerance.TabIndex = 4;
            this.TextBoxSrid.Anchor = AnchorStyles.Left;
            this.TextBoxSrid.Location = new Point(159, 41);
            this.TextBoxSrid.Name = "TextBoxSrid";
            this.TextBoxSrid.ReadOnly = true;
            this.TextBoxSrid.Size = new Size(114, 20);
            this.TextBoxSrid.TabIndex = 3;
            this.TextBoxGeomColumn.Anchor = AnchorStyles.Left;
            this.TextBoxGeomColumn.Location = new Point(159, 7);
            this.TextBoxGeomColumn.Name = "TextBoxGeomColumn";
            this.TextBoxGeomColumn.ReadOnly = true;
            this.TextBoxGeomColumn.Size = new Size(114, 20);
            this.TextBoxGeomColumn.TabIndex = 2;
            this.ButtonSave.Anchor = AnchorStyles.Top;
            this.ButtonSave.Location = new Point(197, 241);
            this.ButtonSave.Name = "ButtonSave";
            this.ButtonSave.Size = new Size(77, 25);
            this.ButtonSave.TabIndex = 1;
            this.ButtonSave.Text = "Save";
            this.ButtonSave.UseVisualStyleBackColor = true;
            this.ButtonCalculate.Anchor = AnchorStyles.Top;
            this.ButtonCalculate.Location = new Point(40, 241);
            this.ButtonCalculate.Name = "ButtonCalculate";
            this.ButtonCalculate.Size = new Size(77, 25);
            this.ButtonCalculate.TabIndex = 0;
            this.ButtonCalculate.Text = "Calculate";
            this.ButtonCalculate.UseVisualStyleBackColor = true;
            this.TableLayoutPanelExtentComponents.ColumnCount = 2;
            this.TableLayoutPanelExtentComponents.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 50F));
            this.TableLayoutPanelExtentComponents.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 50F));
            this.TableLayoutPanelExtentComponents.Controls.Add(this.TextBoxGeomColumn, 1, 0);
            this.TableLayoutPanelExtentComponents.Controls.Add(this.TextBoxLowerY, 1, 6);
            this.TableLayoutPanelExtentComponents.Controls.Add(this.TextBoxSrid, 1, 1);
            this.TableLayoutPanelExtentComponents.Controls.Add(this.TextBoxLowerX, 1, 5);
            this.TableLayoutPanelExtentComponents.Controls.Add(this.TextBoxTolerance, 1, 2);
            this.TableLayoutPanelExtentComponents.Controls.Add(this.TextBoxUpperY, 1, 4);
            this.TableLayoutPanelExtentComponents.Controls.Add(this.TextBoxUpperX, 1, 3);
            this.TableLayoutPanelExtentComponents.Controls.Add(this.LabelGeomColTextBox, 0, 0);
            this.TableLayoutPanelExtentComponents.Controls.Add(this.LabelSridTextBox, 0, 1);
            this.TableLayoutPanelExtentComponents.Controls.Add(this.LabelToleranceTextBox, 0, 2);
            this.TableLayoutPanelExtentComponents.Controls.Add(this.LabelUpperXTextBox, 0, 3);
            this.TableLayoutPanelExtentComponents.Controls.Add(this.LabelUpperYTextBox, 0, 4);
            this.TableLayoutPanelExtentComponents.Controls.Add(this.LabelLowerXTextBox, 0, 5);
            this.TableLayoutPanelExtentComponents.Controls.Add(this.LabelLowerYTextBox, 0, 6);
            this.TableLayoutPanelExtentComponents.Dock = DockStyle.Fill;
            this.TableLayoutPanelExtentComponents.Location = new Point(3, 16);
            this.TableLayoutPanelExtentComponents.Name = "TableLayoutPanelExtentComponents";
            // Seven rows for the seven label and box pairs: six at 14.28% plus one at 14.32% gives
            // 100%.
            this.TableLayoutPanelExtentComponents.RowStyles.Add(new RowStyle(SizeType.Percent, 14.28F));
            this.TableLayoutPanelExtentComponents.RowStyles.Add(new RowStyle(SizeType.Percent, 14.28F));
            this.TableLayoutPanelExtentComponents.RowStyles.Add(new RowStyle(SizeType.Percent, 14.28F));
            this.TableLayoutPanelExtentComponents.RowStyles.Add(new RowStyle(SizeType.Percent, 14.28F));
            this.TableLayoutPanelExtentComponents.RowStyles.Add(new RowStyle(SizeType.Percent, 14.28F));
            this.TableLayoutPanelExtentComponents.RowStyles.Add(new RowStyle(SizeType.Percent, 14.28F));
            this.TableLayoutPanelExtentComponents.RowStyles.Add(new RowStyle(SizeType.Percent, 14.32F));
            this.TableLayoutPanelExtentComponents.TabIndex = 9;
            this.TableLayoutPanelCalculate.ColumnCount = 2;
            this.TableLayoutPanelCalculate.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 35F));
            this.TableLayoutPanelCalculate.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 65F));
            this.TableLayoutPanelCalculate.Dock = DockStyle.Fill;
            this.TableLayoutPanelCalculate.Controls.Add(this.ButtonCalculate, 0, 0);
            this.TableLayoutPanelCalculate.Controls.Add(this.ButtonSave, 1, 0);
            this.TableLayoutPanelCalculate.Controls.Add(this.CalculationProgressBar, 1, 0);
            this.TableLayoutPanelCalculate.RowStyles.Add(new RowStyle(SizeType.Percent, 50F));
            this.TableLayoutPanelCalculate.RowStyles.Add(new RowStyle(SizeType.Percent, 50F));
            this.CalculationProgressBar.Margin = new Padding(3, 4, 3, 3);
            this.CalculationProgressBar.Dock = DockStyle.Top;
            this.CalculationProgressBar.Visible = true;
            this.CalculationProgressBar.Enabled = false;
            // Starts in Marquee style at the constructor's speed; CalculateStateToggle changes the
            // style later.
            this.CalculationProgressBar.Style = ProgressBarStyle.Marquee;
            this.CalculationProgressBar.MarqueeAnimationSpeed = this.m_animSpeed;
            this.LabelGeomColTextBox.Anchor = AnchorStyles.Right;
            this.LabelGeomColTextBox.AutoSize = true;
            this.LabelGeomColTextBox.Location = new Point(63, 10);
            this.LabelGeomColTextBox.Name = "LabelGeomColTextBox";
            this.LabelGeomColTextBox.Size = new Size(90, 13);
            this.LabelGeomColTextBox.TabIndex = 9;
            this.LabelGeomColTextBox.Text = "Geometry Column";
            this.LabelSridTextBox.Anchor = AnchorStyles.Right;
            this.LabelSridTextBox.AutoSize = true;
            this.LabelSridTextBox.Location = new Point(120, 44);
            this.LabelSridTextBox.Name = "LabelSridTextBox";
            this.LabelSridTextBox.Size = new Size(33, 13);
            this.LabelSridTextBox.TabIndex = 10;
            this.LabelSridTextBox.Text = "SRID";
            this.LabelToleranceTextBox.Anchor = AnchorStyles.Right;
            this.LabelToleranceTextBox.AutoSize = true;
            this.LabelToleranceTextBox.Location = new Point(98, 78);
            this.LabelToleranceTextBox.Name = "LabelToleranceTextBox";
            this.LabelToleranceTextBox.Size = new Size(55, 13);
            this.LabelToleranceTextBox.TabIndex = 11;
            this.LabelToleranceTextBox.Text = "Tolerance";
            this.LabelUpperXTextBox.Anchor = AnchorStyles.Right;
            this.LabelUpperXTextBox.AutoSize = true;
            this.LabelUpperXTextBox.Location = new Point(107, 112);
            this.LabelUpperXTextBox.Name = "LabelUpperXTextBox";
            this.LabelUpperXTextBox.Size = new Size(46, 13);
            this.LabelUpperXTextBox.TabIndex = 12;
            this.LabelUpperXTextBox.Text = "Upper X";
            this.LabelUpperYTextBox.Anchor = AnchorStyles.Right;
            this.LabelUpperYTextBox.AutoSize = true;
            this.LabelUpperYTextBox.Location = new Point(107, 146);
            this.LabelUpperYTextBox.Name = "LabelUpperYTextBox";
            this.LabelUpperYTextBox.Size = new Size(46, 13);
            this.LabelUpperYTextBox.TabIndex = 13;
            this.LabelUpperYTextBox.Text = "Upper Y";
            this.LabelLowerXTextBox.Anchor = AnchorStyles.Right;
            this.LabelLowerXTextBox.AutoSize = true;
            this.LabelLowerXTextBox.Location = new Point(107, 180);
            this.LabelLowerXTextBox.Name = "LabelLowerXTextBox";
            this.LabelLowerXTextBox.Size = new Size(46, 13);
            this.LabelLowerXTextBox.TabIndex = 14;
            this.LabelLowerXTextBox.Text = "Lower X";
            this.LabelLowerYTextBox.Anchor = AnchorStyles.Right;
            this.LabelLowerYTextBox.AutoSize = true;
            this.LabelLowerYTextBox.Location = new Point(107, 214);
            this.LabelLowerYTextBox.Name = "LabelLowerYTextBox";
            this.LabelLowerYTextBox.Size = new Size(46, 13);
            this.LabelLowerYTextBox.TabIndex = 15;
            this.LabelLowerYTextBox.Text = "Lower Y";
            base.Controls.Add(this.TableLayoutPanelSetExtent);
            // Every edit to one of the four extent boxes re-runs the Save enable check.
            this.TextBoxUpperX.TextChanged += this.UserInputsSaveEnableCheck;
            this.TextBoxUpperY.TextChanged += this.UserInputsSaveEnableCheck;
            this.TextBoxLowerX.TextChanged += this.UserInputsSaveEnableCheck;
            this.TextBoxLowerY.TextChanged += this.UserInputsSaveEnableCheck;
            this.ButtonSave.Click += this.ButtonSave_Click;
            this.ButtonCalculate.Click += this.ButtonCalculate_Click;
        }
        
        /// <summary>
        /// Enables Save only when all four extent boxes hold some text. For example, "10", "20",
        /// "0" and an empty Lower Y leaves Save disabled. Whether the text is a valid number is
        /// checked only on click, in ButtonSave_Click.
        /// </summary>
        private void UserInputsSaveEnableCheck(object sender, EventArgs e)
        {
            if (this.TextBoxUpperX.TextLength > 0 && this.TextBoxUpperY.TextLength > 0 && this.TextBoxLowerX.TextLength > 0 && this.TextBoxLowerY.TextLength > 0)
            {
                this.ButtonSave.Enabled = true;
                return;
            }

            this.ButtonSave.Enabled = false;
        }

        /// <summary>
        /// Asks for confirmation with No as the default. Only Yes starts a Task that calls
        /// CalculateSpatialExtents off the UI thread, so the click returns at once. Start, success
        /// and failure then arrive through the observer methods, which marshal back with Invoke.
        /// </summary>
        private void ButtonCalculate_Click(object sender, EventArgs e)
        {
            const string message = "This can take a very long time for large datasets. Are you sure you want to continue?";
            const MessageBoxButtons buttons = MessageBoxButtons.YesNo;
            const MessageBoxDefaultButton defaultButton = MessageBoxDefaultButton.Button2; //No is the default button, forcing the user to confirm that they want to continue

            // The dialog caption is taken from the Text of the control two levels up.
            if (MessageBox.Show(message, this.Parent.Parent.Text, buttons, MessageBoxIcon.Exclamation, defaultButton) == DialogResult.Yes)
            {
                // Replaces any earlier source, so the Cancelling handler and the failure check see
                // only this calculation.
                tokenSource = new CancellationTokenSource();
                var token = tokenSource.Token;

                Task task = new Task(() =>
                {
                    // The for header runs the body exactly once: loop starts true and becomes
                    // false after the first pass. The pass checks for cancellation and skips the
                    // calculation if Cancel came first.
                    for (bool loop = true; loop; loop = false)
                    {
                        if (tokenSource.IsCancellationRequested)
                        {
                            return;
                        }
                        this.SetExtentsController.CalculateSpatialExtents();
                    }
                }, token);
                // The token was given to the Task constructor, so a cancel requested before the
                // task begins keeps the task from running at all.
                task.Start();
            }
        }

        /// <summary>
        /// Parses all four boxes with double.TryParse using the current culture, and calls
        /// SaveExtents only if every parse succeeds. For example, "12.5" alongside "abc" in another
        /// box shows the warning and saves nothing. The outcome of the save comes back through
        /// OnValidateExtentsSuccess or OnValidateExtentsFailure.
        /// </summary>
        private void ButtonSave_Click(object sender, EventArgs e)
        {
            double upperX;
            bool checkUpperX = double.TryParse(TextBoxUpperX.Text, out upperX);
            double upperY;
            bool checkUpperY = double.TryParse(TextBoxUpperY.Text, out upperY);
            double lowerX;
            bool checkLowerX = double.TryParse(TextBoxLowerX.Text, out lowerX);
            double lowerY;
            bool checkLowerY = double.TryParse(TextBoxLowerY.Text, out lowerY);

            if (checkUpperX && checkUpperY && checkLowerX && checkLowerY)
            {
                // The argument order is lower X, lower Y, upper X, upper Y, not the order in which
                // the boxes were parsed.
                this.SetExtentsController.SaveExtents(lowerX, lowerY, upperX, upperY);
            }
            else
            {
                MessageBox.Show("Extent values are not valid numbers. Please check and try again.", "Save Extents", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
            }
        }

        private void ListBoxTables_SelectedValueChanged(object sender, EventArgs e)
        {
            // The list is bound to SpatialTableMetaData items, so the selected item is cast to
            // that type and made the current table. The controller is then asked for its spatial
            // metadata, which OnSelectedTableChanged displays.
            this.TableController.SetSelectedTable((SpatialTableMetaData)this.ListBoxTables.SelectedItem);
            this.SetExtentsController.GetSelectedTableSpatialMetadata();
            // Calculate becomes available only once a table is chosen; no other handler here
            // re-enables it after a calculation begins.
            this.ButtonCalculate.Enabled = true;
            this.ButtonSave.Enabled = false;
        }

        #region DbSetExtentsView implementation

        public void AttachController(DbSetExtentsController controller)
        {
            // One controller object fills both roles, so table selection and extent calls reach
            // the same instance.
            this.TableController = controller;
            this.SetExtentsController = controller;
        }

        /// <summary>
        /// Uses Invoke because it can be raised from the calculation Task's thread. It locks the
        /// inputs through CalculateStateToggle(true) and closes Next and Calculate; neither outcome
        /// handler reopens Calculate.
        /// </summary>
        public void OnCalculateExtentsBegin(object sender, EventArgs e)
        {
            //Set all the textboxes to readonly so that they can't be changed while a calculation is in progress
            Invoke((MethodInvoker)(() =>
            {
                this.CalculateStateToggle(true);
                this.AllowNext = false;
                this.ButtonCalculate.Enabled = false;
            }));
        }

        /// <summary>
        /// Shows the failure's message, or, when the selected table is missing, offers to remove it
        /// from the metadata list. A calculation stopped by the wizard's Cancel is not reported.
        /// </summary>
        public void OnCalculateExtentsFailure(object sender, EventArgs e)
        {
            if (tokenSource != null && tokenSource.IsCancellationRequested)
            {
                return;
            }
            // Reads the error text from the model that raised the event. A null error is treated
            // as the selected table not being found.
            string error = ((IDbSetExtentsModel)sender).CalculateExtentsError;
            //Set all the textboxes back into write enabled state.
            Invoke((MethodInvoker)(() =>
            {
                this.CalculateStateToggle(false);
                if (error != null)
                {
                    MessageBox.Show(this, error, this.Parent.Parent.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                    return;
                }

                // The {0} placeholder formats SelectedItem with its ToString, not with the
                // TableName display member.
                string removeTableMessage = string.Format("Cannot locate table {0} \r\n Do you wish to remove it from the metadata list?", this.ListBoxTables.SelectedItem);
                const MessageBoxButtons removeTableMessageButtons = MessageBoxButtons.YesNo;
                const MessageBoxDefaultButton removeTableMessageDefaultButton = MessageBoxDefaultButton.Button2; // No is the default button
                DialogResult removeTableResult = MessageBox.Show(this, removeTableMessage, this.Parent.Parent.Text, removeTableMessageButtons, MessageBoxIcon.Exclamation, removeTableMessageDefaultButton);
                if (removeTableResult == DialogResult.Yes)
                {
                    // On Yes, the controller removes the table from the metadata list, and Refresh
                    // repaints the list box.
                    this.SetExtentsController.RemoveSelectedTableFromMetadata();
                    this.ListBoxTables.Refresh();
                }
            }));
        }

        public void OnCalculateExtentsSuccess(object sender, EventArgs e)
        {
            //Set all the textboxes back into write enabled state.
            Invoke((MethodInvoker)(() =>
            {
                // Next reopens only if some earlier save validated, because
                // OnCalculateExtentsBegin closed it.
                if (m_anyExtentsValidated)
                {
                    this.AllowNext = true;
                }
                // Enables Save so the calculated values can be stored without editing them.
                this.ButtonSave.Enabled = true;
                this.CalculateStateToggle(false);
            }));
        }

        /// <summary>
        /// Flips, rather than sets, AllowBack, the ReadOnly state of the four extent boxes and
        /// ListBoxTables.Enabled. It therefore depends on strict pairing: true when a calculation
        /// starts, then false when it ends. Starting from the unlocked state, the first call locks
        /// everything and the second restores it. Only the progress bar follows the argument
        /// directly.
        /// </summary>
        private void CalculateStateToggle (bool calculating)
        {
            //If not calculating, the calculation has finished, so change the progress bar to a finished state
            if (!calculating)
            {
                // Continuous style with speed 0 stops the marquee animation.
                this.CalculationProgressBar.Style = ProgressBarStyle.Continuous;
                this.CalculationProgressBar.MarqueeAnimationSpeed = 0;
            }
            //Otherwise the calculation is underway, so use indeterminate progress bar (also known as marqee)
            else
            {
                // Restores the marquee speed, which the previous finished state set to 0.
                this.CalculationProgressBar.Style = ProgressBarStyle.Marquee;
                this.CalculationProgressBar.MarqueeAnimationSpeed = m_animSpeed;
            }
            
            //Prevent the user from going back to the previous page until the calculation is complete
            this.AllowBack = !this.AllowBack;
            
            //Toggle the user inputs on and off
            this.TextBoxLowerX.ReadOnly = !this.TextBoxLowerX.ReadOnly;
            this.TextBoxLowerY.ReadOnly = !this.TextBoxLowerY.ReadOnly;
            this.TextBoxUpperX.ReadOnly = !this.TextBoxUpperX.ReadOnly;
            this.TextBoxUpperY.ReadOnly = !this.TextBoxUpperY.ReadOnly;
            // Disabling the list during a calculation keeps the selected table fixed until results
            // arrive.
            this.ListBoxTables.Enabled = !this.ListBoxTables.Enabled;
        }

        public void OnValidateExtentsSuccess(object sender, EventArgs e)
        {
            MessageBox.Show("Save successful.", this.Parent.Parent.Text, MessageBoxButtons.OK);
            // Records that at least one extent set has validated, so OnCalculateExtentsSuccess can
            // reopen Next later.
            this.m_anyExtentsValidated = true;
            this.AllowNext = true;
        }
        
        public void OnValidateExtentsFailure(object sender, EventArgs e)
        {
            MessageBox.Show("Extents are invalid. Please check and try again.", this.Parent.Parent.Text);
            // Save stays off until an extent box is edited again, which re-runs
            // UserInputsSaveEnableCheck.
            this.ButtonSave.Enabled = false;
        }
        
        #endregion
        
        #region DbSpatialTableView implementation

        public void OnTableListChanged(object sender, SpatialTableModelChangeEventArgs e)
        {
            // Binds the new list and shows each item's TableName property. Clearing the selection
            // means no table is current until the user picks one.
            this.ListBoxTables.DataSource = e.TableList;
            this.ListBoxTables.DisplayMember = "TableName";
            this.ListBoxTables.ClearSelected();
        }

        public void OnSelectedTableChanged(object sender, SpatialTableModelChangeEventArgs e)
        {
            // Shows the table the model reports as selected.
            this.DisplayMetaData(e.SelectedTable);
        }

        #endregion
        
        /// <summary>
        /// Empties all seven boxes. Each extent box that held text raises TextChanged, and the
        /// check then disables Save.
        /// </summary>
        private void ClearMetaDataControls()
        {
            this.TextBoxGeomColumn.Text = "";
            this.TextBoxSrid.Text = "";
            this.TextBoxTolerance.Text = "";
            this.TextBoxUpperX.Text = "";
            this.TextBoxUpperY.Text = "";
            this.TextBoxLowerY.Text = "";
            this.TextBoxLowerX.Text = "";
        }

        /// <summary>
        /// Uses Invoke so it can be called from a non-UI thread. The extent boxes are written only
        /// when Extents is not null; otherwise they keep their previous text. Writing four
        /// non-empty values raises TextChanged, which enables Save.
        /// </summary>
        private void DisplayMetaData(SpatialTableMetaData metaData)
        {
            //Put displayed data calculations on UI thread so they happen immediately instead of only after whole check is complete.
            Invoke((MethodInvoker)(() =>
            {
                this.TextBoxGeomColumn.Text = metaData.GeometryColumn;
                this.TextBoxSrid.Text = metaData.SRID;
                this.TextBoxTolerance.Text = metaData.Tolerance.ToString();
                if (metaData.Extents != null)
                {
                    this.TextBoxUpperX.Text = metaData.Extents.UpperX.ToString();
                    this.TextBoxUpperY.Text = metaData.Extents.UpperY.ToString();
                    this.TextBoxLowerX.Text = metaData.Extents.LowerX.ToString();
                    this.TextBoxLowerY.Text = metaData.Extents.LowerY.ToString();
                }
            }));
        }
    }
}
