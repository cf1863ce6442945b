/*
 * Lets the user edit the stored incident filter settings and see what they select. On load the
 * form checks the connection, copies each stored flag and filter text from a WmFilter into the
 * check boxes and read-only boxes, and disables filters the database cannot support. Each check
 * box or date picker handler writes straight back: it builds a WmFilter for one settings key,
 * changes one value and saves under that key, while each select button opens a modal editor and
 * then rereads the same key to refresh its text box. The count button builds, counts and drops two
 * temporary filtered views, and the update button writes the current map selection into the
 * spatial mask by one of two overlay routines chosen by database type.
 */
namespace WorkloadModeller
{
    using System;
    using System.ComponentModel;
    using System.Data;
    using System.Drawing;
    using System.Globalization;
    using System.Text;
    using System.Windows.Forms;

    using Talbenor.SIS;
    using Talbenor.SIS.GisLink;
    using Talbenor.SIS.GisLink.Library;

    using Talbenor.WorkloadModeller.Database;
    using Talbenor.WorkloadModeller.UserInterface;
    using Talbenor.WorkloadModeller.Utilities;

    /// <summary>
    /// WorkloadModeller Filter Form
    /// </summary>
    public class frmSetFilters : System.Windows.Forms.Form
    {
        /// <summary>
        /// Static and public, so it is shared with any other class; each type-select handler sets
        /// it just before showing frmFilter: 1 from the actual incident type button, 2 from the
        /// original type button, 3 from the owning station button and 4 from the vehicle type
        /// button.
        /// </summary>
        public static int IncidentClass;

        /// <summary>
        /// Options for every culture-aware string.Compare in cmdUpdateSelected_Click, so case, kana
        /// type and character width differences are ignored when database types, list names and
        /// cursor results are matched.
        /// </summary>
        private const CompareOptions TextCompareOptions = CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth;

        #region "Windows Form Designer generated code "

        /// <summary>
        /// Container that owns FilterToolTip, since the tooltip is created with it; Dispose
        /// releases it through this field.
        /// </summary>
        private System.ComponentModel.IContainer components;
        internal System.Windows.Forms.TextBox IncidentActualBox;
        internal System.Windows.Forms.TextBox IncidentOriginalBox;
        private System.Windows.Forms.Button cmdActualIncidentType;
        private System.Windows.Forms.Button cmdOwningStationSelect;
        internal System.Windows.Forms.TextBox StationOwningBox;
        private System.Windows.Forms.CheckBox chkStationFilter;
        private System.Windows.Forms.CheckBox chkIncidentActualFilter;
        private System.Windows.Forms.CheckBox chkIncidentOriginalFilter;
        internal System.Windows.Forms.ToolTip FilterToolTip;
        private System.Windows.Forms.CheckBox chkVehicleType;
        private System.Windows.Forms.Button cmdVehicleTypeSelect;
        internal System.Windows.Forms.TextBox VehicleTypeBox;
        private System.Windows.Forms.Button cmdOriginalIncidentType;
        private System.Windows.Forms.CheckBox chkDateOnAfter;
        private System.Windows.Forms.CheckBox chkDateBefore;
        private System.Windows.Forms.DateTimePicker dateTimePickerDateOnAfter;
        private System.Windows.Forms.DateTimePicker dateTimePickerDateBefore;
        private System.Windows.Forms.Button cmdCountSelected;
        private System.Windows.Forms.Button cmdUpdateSelected;
        private System.Windows.Forms.CheckBox chkIncludeSpatialFilter;
        internal System.Windows.Forms.TextBox StatusBox;
        private System.Windows.Forms.Button cmdSetLifeRisk;
        private System.Windows.Forms.CheckBox chkIgnoreLifeRisk;
        internal System.Windows.Forms.TextBox LifeRiskBox;
        internal System.Windows.Forms.GroupBox FiltersGroup;
        internal System.Windows.Forms.GroupBox SpatialGroup;
        internal System.Windows.Forms.Label HistoricEndLabel;
        internal System.Windows.Forms.Label HistoricStartLabel;
        private System.Windows.Forms.ComboBox cboViewInputDataset;
        internal System.Windows.Forms.Label TableLabel;
        internal System.Windows.Forms.GroupBox TableGroup;
        private System.Windows.Forms.GroupBox grpDates;
        private System.Windows.Forms.GroupBox grpTimes;
        private System.Windows.Forms.CheckBox chkApplyMonth;
        private System.Windows.Forms.CheckBox chkApplyDayOfWeek;
        private System.Windows.Forms.Button cmdClose;
        private System.Windows.Forms.CheckBox chkApplyHourOfDay;
        private System.Windows.Forms.Button cmdSelectMonths;
        internal System.Windows.Forms.TextBox MonthsBox;
        private System.Windows.Forms.Button cmdSelectDays;
        internal System.Windows.Forms.TextBox DaysBox;
        private System.Windows.Forms.Button cmdSelectHours;
        internal System.Windows.Forms.TextBox HoursBox;

        /// <summary>
        /// InitializeComponent has already named every control, and the assignments after it then
        /// replace the Name of several controls with other loaded strings, so these later values
        /// are the names the controls keep.
        /// </summary>
        public frmSetFilters()
        {
            //This call is required by the Windows Form Designer.
            this.InitializeComponent();
            this.chkIncidentOriginalFilter.Name = EmbeddedStringLoader.GetString(942383613);
            this.chkIncidentActualFilter.Name = EmbeddedStringLoader.GetString(942383511);
            this.cmdActualIncidentType.Name = EmbeddedStringLoader.GetString(942383535);
            this.chkStationFilter.Name = EmbeddedStringLoader.GetString(942383432);
            this.cmdOwningStationSelect.Name = EmbeddedStringLoader.GetString(942383449);
            this.chkVehicleType.Name = EmbeddedStringLoader.GetString(942383475);
            this.chkDateOnAfter.Name = EmbeddedStringLoader.GetString(942383372);
            this.chkDateBefore.Name = EmbeddedStringLoader.GetString(942383385);
            this.chkIncludeSpatialFilter.Name = EmbeddedStringLoader.GetString(942383413);
            this.chkIgnoreLifeRisk.Name = EmbeddedStringLoader.GetString(942383814);
            this.cmdVehicleTypeSelect.Name = EmbeddedStringLoader.GetString(942383824);
            this.cmdOriginalIncidentType.Name = EmbeddedStringLoader.GetString(942383850);
            this.dateTimePickerDateOnAfter.Name = EmbeddedStringLoader.GetString(942383765);
            this.dateTimePickerDateBefore.Name = EmbeddedStringLoader.GetString(942383782);
            this.cmdCountSelected.Name = EmbeddedStringLoader.GetString(942383798);
            this.cmdUpdateSelected.Name = EmbeddedStringLoader.GetString(942383685);
            this.cmdSetLifeRisk.Name = EmbeddedStringLoader.GetString(942383711);
            this.cboViewInputDataset.Name = EmbeddedStringLoader.GetString(942383730);
        }

        /// <summary>
        /// Releases the designer container only on an explicit dispose (disposing true); the
        /// finally block makes base.Dispose run even when disposing the container throws.
        /// </summary>
        [System.Diagnostics.DebuggerNonUserCode]
        protected override void Dispose(bool disposing)
        {
            try
            {
                if (disposing && this.components != null)
                {
                    this.components.Dispose();
                }
            }
            finally
            {
                base.Dispose(disposing);
            }
        }

        /// <summary>
        /// Designer layout: layout is suspended on the form and its four group boxes while child
        /// controls are added and positioned, then resumed and performed at the end so the groups
        /// lay out once. Every event handler in this class is wired here, so renaming a handler
        /// means changing its += line too.
        /// </summary>
        [System.Diagnostics.DebuggerStepThrough]
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmSetFilters));
            this.chkIncidentOriginalFilter = new System.Windows.Forms.CheckBox();
            this.chkIncidentActualFilter = new System.Windows.Forms.CheckBox();
            this.cmdActualIncidentType = new System.Windows.Forms.Button();
            this.IncidentActualBox = new System.Windows.Forms.TextBox();
            this.IncidentOriginalBox = new System.Windows.Forms.TextBox();
            this.chkStationFilter = new System.Windows.Forms.CheckBox();
            this.cmdOwningStationSelect = new System.Windows.Forms.Button();
            this.StationOwningBox = new System.Windows.Forms.TextBox();
            this.FilterToolTip = new System.Windows.Forms.ToolTip(this.components);
            this.chkVehicleType = new System.Windows.Forms.CheckBox();
            this.chkDateOnAfter = new System.Windows.Forms.CheckBox();
            this.chkDateBefore = new System.Windows.Forms.CheckBox();
            this.chkIncludeSpatialFilter = new System.Windows.Forms.CheckBox();
            this.chkIgnoreLifeRisk = new System.Windows.Forms.CheckBox();
            this.cmdVehicleTypeSelect = new System.Windows.Forms.Button();
            this.VehicleTypeBox = new System.Windows.Forms.TextBox();
            this.cmdOriginalIncidentType = new System.Windows.Forms.Button();
            this.dateTimePickerDateOnAfter = new System.Windows.Forms.DateTimePicker();
            this.dateTimePickerDateBefore = new System.Windows.Forms.DateTimePicker();
            this.cmdCountSelected = new System.Windows.Forms.Button();
            this.cmdUpdateSelected = new System.Windows.Forms.Button();
            this.StatusBox = new System.Windows.Forms.TextBox();
            this.cmdSetLifeRisk = new System.Windows.Forms.Button();
            this.LifeRiskBox = new System.Windows.Forms.TextBox();
            this.FiltersGroup = new System.Windows.Forms.GroupBox();
            this.grpTimes = new System.Windows.Forms.GroupBox();
            this.cmdSelectMonths = new System.Windows.Forms.Button();
            this.MonthsBox = new System.Windows.Forms.TextBox();
            this.chkApplyHourOfDay = new System.Windows.Forms.CheckBox();
            this.chkApplyDayOfWeek = new System.Windows.Forms.CheckBox();
            this.chkApplyMonth = new System.Windows.Forms.CheckBox();
            this.grpDates = new System.Windows.Forms.GroupBox();
            this.HistoricEndLabel = new System.Windows.Forms.Label();
            this.HistoricStartLabel = new System.Windows.Forms.Label();
            this.SpatialGroup = new System.Windows.Forms.GroupBox();
            this.cboViewInputDataset = new System.Windows.Forms.ComboBox();
            this.TableLabel = new System.Windows.Forms.Label();
            this.TableGroup = new System.Windows.Forms.GroupBox();
            this.cmdClose = new System.Windows.Forms.Button();
            this.cmdSelectDays = new System.Windows.Forms.Button();
            this.DaysBox = new System.Windows.Forms.TextBox();
            this.cmdSelectHours = new System.Windows.Forms.Button();
            this.HoursBox = new System.Windows.Forms.TextBox();
            this.FiltersGroup.SuspendLayout();
            this.grpTimes.SuspendLayout();
            this.grpDates.SuspendLayout();
            this.SpatialGroup.SuspendLayout();
            this.TableGroup.SuspendLayout();
            this.SuspendLayout();
            // 
            // chkIncidentOriginalFilter
            // 
            this.chkIncidentOriginalFilter.AutoSize = true;
            this.chkIncidentOriginalFilter.ForeColor = System.Drawing.SystemColors.ControlText;
            this.chkIncidentOriginalFilter.Location = new System.Drawing.Point(17, 25);
            this.chkIncidentOriginalFilter.Name = EmbeddedStringLoader.GetString(942384437);
            this.chkIncidentOriginalFilter.Size = new System.Drawing.Size(129, 17);
            this.chkIncidentOriginalFilter.TabIndex = 1;
            this.chkIncidentOriginalFilter.Text = EmbeddedStringLoader.GetString(942397627);
            this.FilterToolTip.SetToolTip(this.chkIncidentOriginalFilter, EmbeddedStringLoader.GetString(942384840));
            this.chkIncidentOriginalFilter.UseVisualStyleBackColor = true;
            this.chkIncidentOriginalFilter.CheckedChanged += new System.EventHandler(this.chkIncidentOriginalFilter_CheckedChanged);
            // 
            // chkIncidentActualFilter
            // 
            this.chkIncidentActualFilter.AutoSize = true;
            this.chkIncidentActualFilter.ForeColor = System.Drawing.SystemColors.ControlText;
            this.chkIncidentActualFilter.Location = new System.Drawing.Point(17, 66);
            this.chkIncidentActualFilter.Name = EmbeddedStringLoader.GetString(942384881);
            this.chkIncidentActualFilter.Size = new System.Drawing.Size(124, 17);
            this.chkIncidentActualFilter.TabIndex = 3;
            this.chkIncidentActualFilter.Text = EmbeddedStringLoader.GetString(942397689);
            this.FilterToolTip.SetToolTip(this.chkIncidentActualFilter, EmbeddedStringLoader.GetString(942384840));
            this.chkIncidentActualFilter.UseVisualStyleBackColor = true;
            this.chkIncidentActualFilter.CheckedChanged += new System.EventHandler(this.chkIncidentActualFilter_CheckedChanged);
            // 
            // cmdActualIncidentType
            // 
            this.cmdActualIncidentType.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right;
            this.cmdActualIncidentType.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.cmdActualIncidentType.ForeColor = System.Drawing.SystemColors.ControlText;
            this.cmdActualIncidentType.Location = new System.Drawing.Point(454, 60);
            this.cmdActualIncidentType.Name = EmbeddedStringLoader.GetString(942384778);
            this.cmdActualIncidentType.Size = new System.Drawing.Size(89, 26);
            this.cmdActualIncidentType.TabIndex = 4;
            this.cmdActualIncidentType.Text = EmbeddedStringLoader.GetString(942384820);
            this.cmdActualIncidentType.UseVisualStyleBackColor = true;
            this.cmdActualIncidentType.Click += new System.EventHandler(this.cmdActualIncidentType_Click);
            // 
            // IncidentActualBox
            // 
            this.IncidentActualBox.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.IncidentActualBox.ForeColor = System.Drawing.SystemColors.ControlText;
            this.IncidentActualBox.Location = new System.Drawing.Point(159, 64);
            this.IncidentActualBox.Name = EmbeddedStringLoader.GetString(942384710);
            this.IncidentActualBox.ReadOnly = true;
            this.IncidentActualBox.Size = new System.Drawing.Size(277, 20);
            this.IncidentActualBox.TabIndex = 3;
            this.IncidentActualBox.TabStop = false;
            // 
            // IncidentOriginalBox
            // 
            this.IncidentOriginalBox.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.IncidentOriginalBox.ForeColor = System.Drawing.SystemColors.ControlText;
            this.IncidentOriginalBox.Location = new System.Drawing.Point(159, 23);
            this.IncidentOriginalBox.Name = EmbeddedStringLoader.GetString(942384734);
            this.IncidentOriginalBox.ReadOnly = true;
            this.IncidentOriginalBox.Size = new System.Drawing.Size(277, 20);
            this.IncidentOriginalBox.TabIndex = 2;
            this.IncidentOriginalBox.TabStop = false;
            // 
            // chkStationFilter
            // 
            this.chkStationFilter.AutoSize = true;
            this.chkStationFilter.ForeColor = System.Drawing.SystemColors.ControlText;
            this.chkStationFilter.Location = new System.Drawing.Point(17, 106);
            this.chkStationFilter.Name = EmbeddedStringLoader.GetString(942384752);
            this.chkStationFilter.Size = new System.Drawing.Size(97, 17);
            this.chkStationFilter.TabIndex = 5;
            this.chkStationFilter.Text = EmbeddedStringLoader.GetString(942378514);
            this.FilterToolTip.SetToolTip(this.chkStationFilter, EmbeddedStringLoader.GetString(942384840));
            this.chkStationFilter.UseVisualStyleBackColor = true;
            this.chkStationFilter.CheckedChanged += new System.EventHandler(this.chkStationFilter_CheckedChanged);
            // 
            // cmdOwningStationSelect
            // 
            this.cmdOwningStationSelect.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right;
            this.cmdOwningStationSelect.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.cmdOwningStationSelect.ForeColor = System.Drawing.SystemColors.ControlText;
            this.cmdOwningStationSelect.Location = new System.Drawing.Point(454, 100);
            this.cmdOwningStationSelect.Name = EmbeddedStringLoader.GetString(942384642);
            this.cmdOwningStationSelect.Size = new System.Drawing.Size(89, 26);
            this.cmdOwningStationSelect.TabIndex = 6;
            this.cmdOwningStationSelect.Text = EmbeddedStringLoader.GetString(942384820);
            this.cmdOwningStationSelect.UseVisualStyleBackColor = true;
            this.cmdOwningStationSelect.Click += new System.EventHandler(this.cmdOwningStationSelect_Click);
            // 
            // StationOwningBox
            // 
            this.StationOwningBox.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.StationOwningBox.ForeColor = System.Drawing.SystemColors.ControlText;
            this.StationOwningBox.Location = new System.Drawing.Point(159, 104);
            this.StationOwningBox.Name = EmbeddedStringLoader.GetString(942384677);
            this.StationOwningBox.ReadOnly = true;
            this.StationOwningBox.Size = new System.Drawing.Size(277, 20);
            this.StationOwningBox.TabIndex = 2;
            this.StationOwningBox.TabStop = false;
            // 
            // chkVehicleType
            // 
            this.chkVehicleType.AutoSize = true;
            this.chkVehicleType.ForeColor = System.Drawing.SystemColors.ControlText;
            this.chkVehicleType.Location = new System.Drawing.Point(17, 146);
            this.chkVehicleType.Name = EmbeddedStringLoader.GetString(942384694);
            this.chkVehicleType.Size = new System.Drawing.Size(88, 17);
            this.chkVehicleType.TabIndex = 7;
            this.chkVehicleType.Text = EmbeddedStringLoader.GetString(942397473);
            this.FilterToolTip.SetToolTip(this.chkVehicleType, EmbeddedStringLoader.GetString(942384840));
            this.chkVehicleType.UseVisualStyleBackColor = true;
            this.chkVehicleType.CheckedChanged += new System.EventHandler(this.chkVehicleType_CheckedChanged);
            // 
            // chkDateOnAfter
            // 
            this.chkDateOnAfter.AutoSize = true;
            this.chkDateOnAfter.ForeColor = System.Drawing.SystemColors.ControlText;
            this.chkDateOnAfter.Location = new System.Drawing.Point(11, 26);
            this.chkDateOnAfter.Name = EmbeddedStringLoader.GetString(942385088);
            this.chkDateOnAfter.Size = new System.Drawing.Size(77, 17);
            this.chkDateOnAfter.TabIndex = 10;
            this.chkDateOnAfter.Text = EmbeddedStringLoader.GetString(942385118);
            this.FilterToolTip.SetToolTip(this.chkDateOnAfter, EmbeddedStringLoader.GetString(942384840));
            this.chkDateOnAfter.UseVisualStyleBackColor = true;
            this.chkDateOnAfter.CheckedChanged += new System.EventHandler(this.chkDateOnAfter_CheckedChanged);
            // 
            // chkDateBefore
            // 
            this.chkDateBefore.AutoSize = true;
            this.chkDateBefore.ForeColor = System.Drawing.SystemColors.ControlText;
            this.chkDateBefore.Location = new System.Drawing.Point(11, 63);
            this.chkDateBefore.Name = EmbeddedStringLoader.GetString(942385128);
            this.chkDateBefore.Size = new System.Drawing.Size(57, 17);
            this.chkDateBefore.TabIndex = 15;
            this.chkDateBefore.Text = EmbeddedStringLoader.GetString(942363437);
            this.FilterToolTip.SetToolTip(this.chkDateBefore, EmbeddedStringLoader.GetString(942384840));
            this.chkDateBefore.UseVisualStyleBackColor = true;
            this.chkDateBefore.CheckedChanged += new System.EventHandler(this.chkDateBefore_CheckedChanged);
            // 
            // chkIncludeSpatialFilter
            // 
            this.chkIncludeSpatialFilter.AutoSize = true;
            this.chkIncludeSpatialFilter.ForeColor = System.Drawing.SystemColors.ControlText;
            this.chkIncludeSpatialFilter.Location = new System.Drawing.Point(14, 23);
            this.chkIncludeSpatialFilter.Name = EmbeddedStringLoader.GetString(942385029);
            this.chkIncludeSpatialFilter.Size = new System.Drawing.Size(87, 17);
            this.chkIncludeSpatialFilter.TabIndex = 50;
            this.chkIncludeSpatialFilter.Text = EmbeddedStringLoader.GetString(942385047);
            this.FilterToolTip.SetToolTip(this.chkIncludeSpatialFilter, EmbeddedStringLoader.GetString(942384840));
            this.chkIncludeSpatialFilter.UseVisualStyleBackColor = true;
            this.chkIncludeSpatialFilter.CheckedChanged += new System.EventHandler(this.chkIncludeSpatialFilter_CheckedChanged);
            // 
            // chkIgnoreLifeRisk
            // 
            this.chkIgnoreLifeRisk.AutoSize = true;
            this.chkIgnoreLifeRisk.ForeColor = System.Drawing.SystemColors.ControlText;
            this.chkIgnoreLifeRisk.Location = new System.Drawing.Point(14, 63);
            this.chkIgnoreLifeRisk.Name = EmbeddedStringLoader.GetString(942385058);
            this.chkIgnoreLifeRisk.Size = new System.Drawing.Size(67, 17);
            this.chkIgnoreLifeRisk.TabIndex = 52;
            this.chkIgnoreLifeRisk.Text = EmbeddedStringLoader.GetString(942363840);
            this.FilterToolTip.SetToolTip(this.chkIgnoreLifeRisk, EmbeddedStringLoader.GetString(942384840));
            this.chkIgnoreLifeRisk.UseVisualStyleBackColor = true;
            this.chkIgnoreLifeRisk.CheckedChanged += new System.EventHandler(this.chkIgnoreLifeRisk_CheckedChanged);
            // 
            // cmdVehicleTypeSelect
            // 
            this.cmdVehicleTypeSelect.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right;
            this.cmdVehicleTypeSelect.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.cmdVehicleTypeSelect.ForeColor = System.Drawing.SystemColors.ControlText;
            this.cmdVehicleTypeSelect.Location = new System.Drawing.Point(454, 140);
            this.cmdVehicleTypeSelect.Name = EmbeddedStringLoader.GetString(942385085);
            this.cmdVehicleTypeSelect.Size = new System.Drawing.Size(89, 26);
            this.cmdVehicleTypeSelect.TabIndex = 8;
            this.cmdVehicleTypeSelect.Text = EmbeddedStringLoader.GetString(942384820);
            this.cmdVehicleTypeSelect.UseVisualStyleBackColor = true;
            this.cmdVehicleTypeSelect.Click += new System.EventHandler(this.cmdVehicleTypeSelect_Click);
            // 
            // VehicleTypeBox
            // 
            this.VehicleTypeBox.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.VehicleTypeBox.ForeColor = System.Drawing.SystemColors.ControlText;
            this.VehicleTypeBox.Location = new System.Drawing.Point(159, 144);
            this.VehicleTypeBox.Name = EmbeddedStringLoader.GetString(942384976);
            this.VehicleTypeBox.ReadOnly = true;
            this.VehicleTypeBox.Size = new System.Drawing.Size(277, 20);
            this.VehicleTypeBox.TabIndex = 2;
            this.VehicleTypeBox.TabStop = false;
            // 
            // cmdOriginalIncidentType
            // 
            this.cmdOriginalIncidentType.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right;
            this.cmdOriginalIncidentType.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.cmdOriginalIncidentType.ForeColor = System.Drawing.SystemColors.ControlText;
            this.cmdOriginalIncidentType.Location = new System.Drawing.Point(454, 20);
            this.cmdOriginalIncidentType.Name = EmbeddedStringLoader.GetString(942384993);
            this.cmdOriginalIncidentType.Size = new System.Drawing.Size(89, 26);
            this.cmdOriginalIncidentType.TabIndex = 2;
            this.cmdOriginalIncidentType.Text = EmbeddedStringLoader.GetString(942384820);
            this.cmdOriginalIncidentType.UseVisualStyleBackColor = true;
            this.cmdOriginalIncidentType.Click += new System.EventHandler(this.cmdOriginalIncidentType_Click);
            // 
            // dateTimePickerDateOnAfter
            // 
            this.dateTimePickerDateOnAfter.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.dateTimePickerDateOnAfter.CustomFormat = string.Empty;
            this.dateTimePickerDateOnAfter.Location = new System.Drawing.Point(153, 23);
            this.dateTimePickerDateOnAfter.Name = EmbeddedStringLoader.GetString(942384909);
            this.dateTimePickerDateOnAfter.Size = new System.Drawing.Size(277, 20);
            this.dateTimePickerDateOnAfter.TabIndex = 14;
            this.dateTimePickerDateOnAfter.Leave += new System.EventHandler(this.dateTimePickerDateOnAfter_Leave);
            // 
            // dateTimePickerDateBefore
            // 
            this.dateTimePickerDateBefore.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.dateTimePickerDateBefore.CustomFormat = string.Empty;
            this.dateTimePickerDateBefore.Location = new System.Drawing.Point(153, 60);
            this.dateTimePickerDateBefore.Name = EmbeddedStringLoader.GetString(942384927);
            this.dateTimePickerDateBefore.Size = new System.Drawing.Size(277, 20);
            this.dateTimePickerDateBefore.TabIndex = 16;
            this.dateTimePickerDateBefore.Leave += new System.EventHandler(this.dateTimePickerDateBefore_Leave);
            // 
            // cmdCountSelected
            // 
            this.cmdCountSelected.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right;
            this.cmdCountSelected.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.cmdCountSelected.ForeColor = System.Drawing.SystemColors.ControlText;
            this.cmdCountSelected.Location = new System.Drawing.Point(450, 19);
            this.cmdCountSelected.Name = EmbeddedStringLoader.GetString(942384936);
            this.cmdCountSelected.Size = new System.Drawing.Size(89, 25);
            this.cmdCountSelected.TabIndex = 61;
            this.cmdCountSelected.Text = EmbeddedStringLoader.GetString(942384952);
            this.cmdCountSelected.UseVisualStyleBackColor = true;
            this.cmdCountSelected.Click += new System.EventHandler(this.cmdCountSelected_Click);
            // 
            // cmdUpdateSelected
            // 
            this.cmdUpdateSelected.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right;
            this.cmdUpdateSelected.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.cmdUpdateSelected.ForeColor = System.Drawing.SystemColors.ControlText;
            this.cmdUpdateSelected.Location = new System.Drawing.Point(450, 17);
            this.cmdUpdateSelected.Name = EmbeddedStringLoader.GetString(942389460);
            this.cmdUpdateSelected.Size = new System.Drawing.Size(89, 26);
            this.cmdUpdateSelected.TabIndex = 51;
            this.cmdUpdateSelected.Text = EmbeddedStringLoader.GetString(942389487);
            this.cmdUpdateSelected.UseVisualStyleBackColor = true;
            this.cmdUpdateSelected.Click += new System.EventHandler(this.cmdUpdateSelected_Click);
            // 
            // StatusBox
            // 
            this.StatusBox.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.StatusBox.ForeColor = System.Drawing.SystemColors.ControlText;
            this.StatusBox.Location = new System.Drawing.Point(154, 20);
            this.StatusBox.Name = EmbeddedStringLoader.GetString(942389502);
            this.StatusBox.ReadOnly = true;
            this.StatusBox.Size = new System.Drawing.Size(278, 20);
            this.StatusBox.TabIndex = 17;
            this.StatusBox.TabStop = false;
            // 
            // cmdSetLifeRisk
            // 
            this.cmdSetLifeRisk.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right;
            this.cmdSetLifeRisk.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.cmdSetLifeRisk.ForeColor = System.Drawing.SystemColors.ControlText;
            this.cmdSetLifeRisk.Location = new System.Drawing.Point(450, 57);
            this.cmdSetLifeRisk.Name = EmbeddedStringLoader.GetString(942389391);
            this.cmdSetLifeRisk.Size = new System.Drawing.Size(89, 26);
            this.cmdSetLifeRisk.TabIndex = 53;
            this.cmdSetLifeRisk.Text = EmbeddedStringLoader.GetString(942389411);
            this.cmdSetLifeRisk.UseVisualStyleBackColor = true;
            this.cmdSetLifeRisk.Click += new System.EventHandler(this.cmdSetLifeRisk_Click);
            // 
            // LifeRiskBox
            // 
            this.LifeRiskBox.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.LifeRiskBox.ForeColor = System.Drawing.SystemColors.ControlText;
            this.LifeRiskBox.Location = new System.Drawing.Point(154, 60);
            this.LifeRiskBox.Name = EmbeddedStringLoader.GetString(942389432);
            this.LifeRiskBox.ReadOnly = true;
            this.LifeRiskBox.Size = new System.Drawing.Size(278, 20);
            this.LifeRiskBox.TabIndex = 20;
            this.LifeRiskBox.TabStop = false;
            // 
            // FiltersGroup
            // 
            this.FiltersGroup.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.FiltersGroup.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.FiltersGroup.Controls.Add(this.grpTimes);
            this.FiltersGroup.Controls.Add(this.grpDates);
            this.FiltersGroup.Controls.Add(this.cmdOriginalIncidentType);
            this.FiltersGroup.Controls.Add(this.chkIncidentOriginalFilter);
            this.FiltersGroup.Controls.Add(this.chkStationFilter);
            this.FiltersGroup.Controls.Add(this.chkIncidentActualFilter);
            this.FiltersGroup.Controls.Add(this.chkVehicleType);
            this.FiltersGroup.Controls.Add(this.cmdActualIncidentType);
            this.FiltersGroup.Controls.Add(this.IncidentActualBox);
            this.FiltersGroup.Controls.Add(this.cmdOwningStationSelect);
            this.FiltersGroup.Controls.Add(this.IncidentOriginalBox);
            this.FiltersGroup.Controls.Add(this.StationOwningBox);
            this.FiltersGroup.Controls.Add(this.cmdVehicleTypeSelect);
            this.FiltersGroup.Controls.Add(this.VehicleTypeBox);
            this.FiltersGroup.ForeColor = System.Drawing.Color.Blue;
            this.FiltersGroup.Location = new System.Drawing.Point(12, 12);
            this.FiltersGroup.Name = EmbeddedStringLoader.GetString(942367808);
            this.FiltersGroup.Size = new System.Drawing.Size(560, 425);
            this.FiltersGroup.TabIndex = 23;
            this.FiltersGroup.TabStop = false;
            this.FiltersGroup.Text = EmbeddedStringLoader.GetString(942389322);
            // 
            // grpTimes
            // 
            this.grpTimes.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.grpTimes.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.grpTimes.Controls.Add(this.cmdSelectHours);
            this.grpTimes.Controls.Add(this.HoursBox);
            this.grpTimes.Controls.Add(this.cmdSelectDays);
            this.grpTimes.Controls.Add(this.DaysBox);
            this.grpTimes.Controls.Add(this.cmdSelectMonths);
            this.grpTimes.Controls.Add(this.MonthsBox);
            this.grpTimes.Controls.Add(this.chkApplyHourOfDay);
            this.grpTimes.Controls.Add(this.chkApplyDayOfWeek);
            this.grpTimes.Controls.Add(this.chkApplyMonth);
            this.grpTimes.Location = new System.Drawing.Point(6, 282);
            this.grpTimes.Name = EmbeddedStringLoader.GetString(942389344);
            this.grpTimes.Size = new System.Drawing.Size(547, 137);
            this.grpTimes.TabIndex = 19;
            this.grpTimes.TabStop = false;
            this.grpTimes.Text = EmbeddedStringLoader.GetString(942389371);
            // 
            // cmdSelectMonths
            // 
            this.cmdSelectMonths.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right;
            this.cmdSelectMonths.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.cmdSelectMonths.ForeColor = System.Drawing.SystemColors.ControlText;
            this.cmdSelectMonths.Location = new System.Drawing.Point(448, 20);
            this.cmdSelectMonths.Name = EmbeddedStringLoader.GetString(942389714);
            this.cmdSelectMonths.Size = new System.Drawing.Size(89, 26);
            this.cmdSelectMonths.TabIndex = 45;
            this.cmdSelectMonths.Text = EmbeddedStringLoader.GetString(942384820);
            this.cmdSelectMonths.UseVisualStyleBackColor = true;
            this.cmdSelectMonths.Click += new System.EventHandler(this.cmdSelectMonths_Click);
            // 
            // MonthsBox
            // 
            this.MonthsBox.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.MonthsBox.ForeColor = System.Drawing.SystemColors.ControlText;
            this.MonthsBox.Location = new System.Drawing.Point(153, 24);
            this.MonthsBox.Name = EmbeddedStringLoader.GetString(942389738);
            this.MonthsBox.ReadOnly = true;
            this.MonthsBox.Size = new System.Drawing.Size(277, 20);
            this.MonthsBox.TabIndex = 44;
            this.MonthsBox.TabStop = false;
            // 
            // chkApplyHourOfDay
            // 
            this.chkApplyHourOfDay.AutoSize = true;
            this.chkApplyHourOfDay.ForeColor = System.Drawing.SystemColors.ControlText;
            this.chkApplyHourOfDay.Location = new System.Drawing.Point(11, 106);
            this.chkApplyHourOfDay.Name = EmbeddedStringLoader.GetString(942389637);
            this.chkApplyHourOfDay.Size = new System.Drawing.Size(83, 17);
            this.chkApplyHourOfDay.TabIndex = 41;
            this.chkApplyHourOfDay.Text = EmbeddedStringLoader.GetString(942389661);
            this.chkApplyHourOfDay.UseVisualStyleBackColor = true;
            this.chkApplyHourOfDay.CheckedChanged += new System.EventHandler(this.chkApplyHourOfDay_CheckedChanged);
            // 
            // chkApplyDayOfWeek
            // 
            this.chkApplyDayOfWeek.AutoSize = true;
            this.chkApplyDayOfWeek.ForeColor = System.Drawing.SystemColors.ControlText;
            this.chkApplyDayOfWeek.Location = new System.Drawing.Point(11, 66);
            this.chkApplyDayOfWeek.Name = EmbeddedStringLoader.GetString(942389679);
            this.chkApplyDayOfWeek.Size = new System.Drawing.Size(89, 17);
            this.chkApplyDayOfWeek.TabIndex = 40;
            this.chkApplyDayOfWeek.Text = EmbeddedStringLoader.GetString(942389575);
            this.chkApplyDayOfWeek.UseVisualStyleBackColor = true;
            this.chkApplyDayOfWeek.CheckedChanged += new System.EventHandler(this.chkApplyDayOfWeek_CheckedChanged);
            // 
            // chkApplyMonth
            // 
            this.chkApplyMonth.AutoSize = true;
            this.chkApplyMonth.ForeColor = System.Drawing.SystemColors.ControlText;
            this.chkApplyMonth.Location = new System.Drawing.Point(11, 26);
            this.chkApplyMonth.Name = EmbeddedStringLoader.GetString(942389585);
            this.chkApplyMonth.Size = new System.Drawing.Size(93, 17);
            this.chkApplyMonth.TabIndex = 20;
            this.chkApplyMonth.Text = EmbeddedStringLoader.GetString(942389613);
            this.chkApplyMonth.UseVisualStyleBackColor = true;
            this.chkApplyMonth.CheckedChanged += new System.EventHandler(this.chkApplyMonth_CheckedChanged);
            // 
            // grpDates
            // 
            this.grpDates.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.grpDates.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.grpDates.Controls.Add(this.HistoricEndLabel);
            this.grpDates.Controls.Add(this.HistoricStartLabel);
            this.grpDates.Controls.Add(this.dateTimePickerDateBefore);
            this.grpDates.Controls.Add(this.dateTimePickerDateOnAfter);
            this.grpDates.Controls.Add(this.chkDateBefore);
            this.grpDates.Controls.Add(this.chkDateOnAfter);
            this.grpDates.Location = new System.Drawing.Point(6, 178);
            this.grpDates.Name = EmbeddedStringLoader.GetString(942389625);
            this.grpDates.Size = new System.Drawing.Size(548, 92);
            this.grpDates.TabIndex = 18;
            this.grpDates.TabStop = false;
            this.grpDates.Text = EmbeddedStringLoader.GetString(942389521);
            // 
            // HistoricEndLabel
            // 
            this.HistoricEndLabel.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right;
            this.HistoricEndLabel.AutoSize = true;
            this.HistoricEndLabel.Location = new System.Drawing.Point(445, 64);
            this.HistoricEndLabel.Name = EmbeddedStringLoader.GetString(942389565);
            this.HistoricEndLabel.Size = new System.Drawing.Size(36, 13);
            this.HistoricEndLabel.TabIndex = 17;
            this.HistoricEndLabel.Text = EmbeddedStringLoader.GetString(942389967);
            // 
            // HistoricStartLabel
            // 
            this.HistoricStartLabel.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right;
            this.HistoricStartLabel.AutoSize = true;
            this.HistoricStartLabel.Location = new System.Drawing.Point(445, 27);
            this.HistoricStartLabel.Name = EmbeddedStringLoader.GetString(942389980);
            this.HistoricStartLabel.Size = new System.Drawing.Size(41, 13);
            this.HistoricStartLabel.TabIndex = 16;
            this.HistoricStartLabel.Text = EmbeddedStringLoader.GetString(942380492);
            // 
            // SpatialGroup
            // 
            this.SpatialGroup.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.SpatialGroup.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.SpatialGroup.Controls.Add(this.cmdSetLifeRisk);
            this.SpatialGroup.Controls.Add(this.chkIgnoreLifeRisk);
            this.SpatialGroup.Controls.Add(this.LifeRiskBox);
            this.SpatialGroup.Controls.Add(this.cmdUpdateSelected);
            this.SpatialGroup.Controls.Add(this.chkIncludeSpatialFilter);
            this.SpatialGroup.Controls.Add(this.StatusBox);
            this.SpatialGroup.ForeColor = System.Drawing.Color.Blue;
            this.SpatialGroup.Location = new System.Drawing.Point(16, 446);
            this.SpatialGroup.Name = EmbeddedStringLoader.GetString(942368232);
            this.SpatialGroup.Size = new System.Drawing.Size(556, 98);
            this.SpatialGroup.TabIndex = 24;
            this.SpatialGroup.TabStop = false;
            this.SpatialGroup.Text = EmbeddedStringLoader.GetString(942389992);
            // 
            // cboViewInputDataset
            // 
            this.cboViewInputDataset.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.cboViewInputDataset.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboViewInputDataset.FormattingEnabled = true;
            this.cboViewInputDataset.Location = new System.Drawing.Point(154, 19);
            this.cboViewInputDataset.Name = EmbeddedStringLoader.GetString(942390011);
            this.cboViewInputDataset.Size = new System.Drawing.Size(278, 21);
            this.cboViewInputDataset.TabIndex = 60;
            this.cboViewInputDataset.SelectedIndexChanged += new System.EventHandler(this.cboViewInputDataset_SelectedIndexChanged);
            // 
            // TableLabel
            // 
            this.TableLabel.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            this.TableLabel.AutoSize = true;
            this.TableLabel.ForeColor = System.Drawing.SystemColors.ControlText;
            this.TableLabel.Location = new System.Drawing.Point(11, 21);
            this.TableLabel.Name = EmbeddedStringLoader.GetString(942389905);
            this.TableLabel.Size = new System.Drawing.Size(109, 13);
            this.TableLabel.TabIndex = 26;
            this.TableLabel.Text = EmbeddedStringLoader.GetString(942389927);
            // 
            // TableGroup
            // 
            this.TableGroup.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.TableGroup.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.TableGroup.Controls.Add(this.cmdCountSelected);
            this.TableGroup.Controls.Add(this.TableLabel);
            this.TableGroup.Controls.Add(this.cboViewInputDataset);
            this.TableGroup.ForeColor = System.Drawing.Color.Blue;
            this.TableGroup.Location = new System.Drawing.Point(16, 557);
            this.TableGroup.Name = EmbeddedStringLoader.GetString(942406119);
            this.TableGroup.Size = new System.Drawing.Size(555, 57);
            this.TableGroup.TabIndex = 27;
            this.TableGroup.TabStop = false;
            this.TableGroup.Text = EmbeddedStringLoader.GetString(942384952);
            // 
            // cmdClose
            // 
            this.cmdClose.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
            this.cmdClose.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.cmdClose.ForeColor = System.Drawing.SystemColors.ControlText;
            this.cmdClose.Location = new System.Drawing.Point(483, 622);
            this.cmdClose.Name = EmbeddedStringLoader.GetString(942389828);
            this.cmdClose.Size = new System.Drawing.Size(89, 25);
            this.cmdClose.TabIndex = 90;
            this.cmdClose.Text = EmbeddedStringLoader.GetString(942364379);
            this.cmdClose.UseVisualStyleBackColor = true;
            this.cmdClose.Click += new System.EventHandler(this.cmdClose_Click);
            // 
            // cmdSelectDays
            // 
            this.cmdSelectDays.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right;
            this.cmdSelectDays.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.cmdSelectDays.ForeColor = System.Drawing.SystemColors.ControlText;
            this.cmdSelectDays.Location = new System.Drawing.Point(448, 60);
            this.cmdSelectDays.Name = EmbeddedStringLoader.GetString(942389834);
            this.cmdSelectDays.Size = new System.Drawing.Size(89, 26);
            this.cmdSelectDays.TabIndex = 47;
            this.cmdSelectDays.Text = EmbeddedStringLoader.GetString(942384820);
            this.cmdSelectDays.UseVisualStyleBackColor = true;
            this.cmdSelectDays.Click += new System.EventHandler(this.cmdSelectDays_Click);
            // 
            // DaysBox
            // 
            this.DaysBox.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.DaysBox.ForeColor = System.Drawing.SystemColors.ControlText;
            this.DaysBox.Location = new System.Drawing.Point(153, 64);
            this.DaysBox.Name = EmbeddedStringLoader.GetString(942389856);
            this.DaysBox.ReadOnly = true;
            this.DaysBox.Size = new System.Drawing.Size(277, 20);
            this.DaysBox.TabIndex = 46;
            this.DaysBox.TabStop = false;
            // 
            // cmdSelectHours
            // 
            this.cmdSelectHours.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right;
            this.cmdSelectHours.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.cmdSelectHours.ForeColor = System.Drawing.SystemColors.ControlText;
            this.cmdSelectHours.Location = new System.Drawing.Point(448, 100);
            this.cmdSelectHours.Name = EmbeddedStringLoader.GetString(942389873);
            this.cmdSelectHours.Size = new System.Drawing.Size(89, 26);
            this.cmdSelectHours.TabIndex = 49;
            this.cmdSelectHours.Text = EmbeddedStringLoader.GetString(942384820);
            this.cmdSelectHours.UseVisualStyleBackColor = true;
            this.cmdSelectHours.Click += new System.EventHandler(this.cmdSelectHours_Click);
            // 
            // HoursBox
            // 
            this.HoursBox.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.HoursBox.ForeColor = System.Drawing.SystemColors.ControlText;
            this.HoursBox.Location = new System.Drawing.Point(152, 104);
            this.HoursBox.Name = EmbeddedStringLoader.GetString(942389768);
            this.HoursBox.ReadOnly = true;
            this.HoursBox.Size = new System.Drawing.Size(277, 20);
            this.HoursBox.TabIndex = 48;
            this.HoursBox.TabStop = false;
            // 
            // frmSetFilters
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6f, 13f);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.AutoSize = true;
            this.ClientSize = new System.Drawing.Size(584, 659);
            this.Controls.Add(this.cmdClose);
            this.Controls.Add(this.TableGroup);
            this.Controls.Add(this.SpatialGroup);
            this.Controls.Add(this.FiltersGroup);
            this.Icon = (System.Drawing.Icon)resources.GetObject(EmbeddedStringLoader.GetString(942368919));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = EmbeddedStringLoader.GetString(942389786);
            this.Text = EmbeddedStringLoader.GetString(942389814);
            this.Closing += new System.ComponentModel.CancelEventHandler(this.frmSetFilters_Closing);
            this.Load += new System.EventHandler(this.frmSetFilters_Load);
            this.FiltersGroup.ResumeLayout(false);
            this.FiltersGroup.PerformLayout();
            this.grpTimes.ResumeLayout(false);
            this.grpTimes.PerformLayout();
            this.grpDates.ResumeLayout(false);
            this.grpDates.PerformLayout();
            this.SpatialGroup.ResumeLayout(false);
            this.SpatialGroup.PerformLayout();
            this.TableGroup.ResumeLayout(false);
            this.TableGroup.PerformLayout();
            this.ResumeLayout(false);
        }

        #endregion

        private void frmSetFilters_Load(System.Object sender, System.EventArgs e)
        {
            // Without a connection the form closes before any setting is read, so none of the
            // controls below are filled.
            if (!ModellerUtilities.EnsureConnected(ClassWorkloadModeller.SisDesktop, true))
            {
                this.Close();
                return;
            }

            // The title is a loaded prefix followed by the description of the connected database.
            this.Text = EmbeddedStringLoader.GetString(942383631) + ModellerUtilities.Database.Description;

            // A single WmFilter built without a key supplies every value shown below; the handlers
            // later build their own WmFilter per key when they write.
            WmFilter FilterProperties = new Talbenor.WorkloadModeller.Database.WmFilter(ClassWorkloadModeller.SisDesktop);

            // Setting Checked here to a value that differs from the designer default raises the
            // matching CheckedChanged handler, so loading a true flag makes that handler save the
            // same flag straight back.
            this.chkIncidentActualFilter.Checked = FilterProperties.ApplyIncidentActual;
            this.chkIncidentOriginalFilter.Checked = FilterProperties.ApplyIncidentOriginal;
            this.chkStationFilter.Checked = FilterProperties.ApplyStationOwning;
            this.chkVehicleType.Checked = FilterProperties.ApplyVehicleType;
            this.chkDateOnAfter.Checked = FilterProperties.ApplyDateOnAFter;
            this.chkDateBefore.Checked = FilterProperties.ApplyDateBefore;
            this.chkIncludeSpatialFilter.Checked = FilterProperties.ApplySpatialFilter;

            this.IncidentActualBox.Text = FilterProperties.IncidentActualFilter;
            this.IncidentOriginalBox.Text = FilterProperties.IncidentOriginalFilter;
            this.StationOwningBox.Text = FilterProperties.StationOwningFilter;
            this.VehicleTypeBox.Text = FilterProperties.VehicleTypeFilter;

            // Both stored dates go through FormatAccessDate and Convert.ToDateTime; an empty
            // setting is skipped and any exception is swallowed, so a date that fails to parse
            // leaves its picker at its default value, and a failure on the first date also skips
            // the second.
            try
            {
                string filterSetting = FilterProperties.DateOnAfter;
                if (!string.IsNullOrEmpty(filterSetting))
                {
                    this.dateTimePickerDateOnAfter.Value = Convert.ToDateTime(ModellerUtilities.FormatAccessDate(filterSetting));
                }
                filterSetting = FilterProperties.DateBefore;
                if (!string.IsNullOrEmpty(filterSetting))
                {
                    this.dateTimePickerDateBefore.Value = Convert.ToDateTime(ModellerUtilities.FormatAccessDate(filterSetting));
                }
            }
            catch { }


            // The long format is applied only after the stored values are loaded.
            this.dateTimePickerDateOnAfter.Format = DateTimePickerFormat.Long;
            this.dateTimePickerDateBefore.Format = DateTimePickerFormat.Long;


            // Shows how many points are currently in the spatial mask as applied and excluded;
            // cmdUpdateSelected_Click rebuilds the same text after it changes the mask.
            int spatialApplyPoints;
            int spatialExcludePoints;
            ModellerUtilities.Database.CountSpatialMask(out spatialApplyPoints, out spatialExcludePoints);
            this.StatusBox.Text = EmbeddedStringLoader.GetString(942383649) + spatialApplyPoints.ToString() + EmbeddedStringLoader.GetString(942383666) + spatialExcludePoints.ToString();


            // These controls are disabled after their Checked values were set above, so a stored
            // true flag can stay ticked but disabled when the database lacks the data for that
            // filter.
            if (!ModellerUtilities.Database.HasIncidentTypeActualCodes)
            {
                this.cmdActualIncidentType.Enabled = false;
                this.chkIncidentActualFilter.Enabled = false;
            }
            if (!ModellerUtilities.Database.IncidentsHaveOwningStations)
            {
                this.chkStationFilter.Enabled = false;
                this.cmdOwningStationSelect.Enabled = false;
            }

            // The month, weekday and hour settings are loaded with the same properties that
            // cmdSelectMonths_Click, cmdSelectDays_Click and cmdSelectHours_Click reread after
            // editing.
            this.chkApplyMonth.Checked = FilterProperties.ApplyMonth;
            this.MonthsBox.Text = FilterProperties.MonthsAsText;
            this.chkApplyDayOfWeek.Checked = FilterProperties.ApplyDayOfWeek;
            this.DaysBox.Text = FilterProperties.DaysOfWeekAsText;
            this.chkApplyHourOfDay.Checked = FilterProperties.ApplyHourOfDay;
            this.HoursBox.Text = FilterProperties.HourInDayText(false);

            this.LifeRiskBox.Text = FilterProperties.LifeRiskFilter;
            this.chkIgnoreLifeRisk.Checked = FilterProperties.ApplyLifeRiskFilter;

            // The third argument is the value that cboViewInputDataset_SelectedIndexChanged stores
            // under the same profile key, so the combo is filled with the previously saved choice
            // to hand.
            SetDateToolTips();
            ModellerUtilities.PopulateTableCombo(ClassWorkloadModeller.SisDesktop, this.cboViewInputDataset, ClassWorkloadModeller.SisDesktop.GetProfileStr(EmbeddedStringLoader.GetString(942371734), string.Empty));
        }

        /// <summary>
        /// Sets IncidentClass to 1, waits for the modal frmFilter to close, then rereads the filter
        /// under the same key that chkIncidentActualFilter_CheckedChanged saves to and refreshes
        /// the read-only box. The box is refreshed whatever way the dialog was closed.
        /// </summary>
        private void cmdActualIncidentType_Click(System.Object sender, System.EventArgs e)
        {
            IncidentClass = 1;
            frmFilter FilterForm = new frmFilter(ClassWorkloadModeller.SisDesktop);
            FilterForm.StartPosition = FormStartPosition.CenterScreen;
            FilterForm.ShowDialog();

            WmFilter FilterProperties = new Talbenor.WorkloadModeller.Database.WmFilter(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942384077));
            this.IncidentActualBox.Text = FilterProperties.IncidentActualFilter;
        }

        /// <summary>
        /// Same sequence as the actual type button with IncidentClass 2, rereading under the key
        /// used by chkIncidentOriginalFilter_CheckedChanged.
        /// </summary>
        private void cmdOriginalIncidentType_Click(System.Object sender, System.EventArgs e)
        {
            IncidentClass = 2;
            frmFilter FilterForm = new frmFilter(ClassWorkloadModeller.SisDesktop);
            FilterForm.StartPosition = FormStartPosition.CenterScreen;
            FilterForm.ShowDialog();

            WmFilter FilterProperties = new Talbenor.WorkloadModeller.Database.WmFilter(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942384085));
            this.IncidentOriginalBox.Text = FilterProperties.IncidentOriginalFilter;
        }

        /// <summary>
        /// Same sequence with IncidentClass 4, rereading under the key used by
        /// chkVehicleType_CheckedChanged.
        /// </summary>
        private void cmdVehicleTypeSelect_Click(System.Object sender, System.EventArgs e)
        {
            IncidentClass = 4;
            frmFilter FilterForm = new frmFilter(ClassWorkloadModeller.SisDesktop);
            FilterForm.StartPosition = FormStartPosition.CenterScreen;
            FilterForm.ShowDialog();

            WmFilter FilterProperties = new Talbenor.WorkloadModeller.Database.WmFilter(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942384093));
            this.VehicleTypeBox.Text = FilterProperties.VehicleTypeFilter;
        }

        /// <summary>
        /// Same sequence with IncidentClass 3, rereading under the key used by
        /// chkStationFilter_CheckedChanged.
        /// </summary>
        private void cmdOwningStationSelect_Click(System.Object sender, System.EventArgs e)
        {
            IncidentClass = 3;
            frmFilter FilterForm = new frmFilter(ClassWorkloadModeller.SisDesktop);
            FilterForm.StartPosition = FormStartPosition.CenterScreen;
            FilterForm.ShowDialog();

            WmFilter FilterProperties = new Talbenor.WorkloadModeller.Database.WmFilter(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942346067));
            this.StationOwningBox.Text = FilterProperties.StationOwningFilter;
        }

        /// <summary>
        /// Opens frmSetLifeRisk modally and then rereads under the key that
        /// chkIgnoreLifeRisk_CheckedChanged also saves to, so the box shows whatever that dialog
        /// stored.
        /// </summary>
        private void cmdSetLifeRisk_Click(System.Object sender, System.EventArgs e)
        {
            frmSetLifeRisk LifeRiskForm = new frmSetLifeRisk(ClassWorkloadModeller.SisDesktop);
            LifeRiskForm.StartPosition = FormStartPosition.CenterScreen;
            LifeRiskForm.ShowDialog();

            WmFilter FilterProperties = new Talbenor.WorkloadModeller.Database.WmFilter(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942384402));
            this.LifeRiskBox.Text = FilterProperties.LifeRiskFilter;
        }

        /// <summary>
        /// Read-modify-save: builds a WmFilter for this setting's key, changes only the apply flag
        /// and saves under the same key. The load and save keys must stay equal or the flag would
        /// be written to a different setting.
        /// </summary>
        private void chkIncidentActualFilter_CheckedChanged(System.Object sender, System.EventArgs e)
        {
            WmFilter FilterProperties = new Talbenor.WorkloadModeller.Database.WmFilter(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942384077));
            FilterProperties.ApplyIncidentActual = this.chkIncidentActualFilter.Checked;
            FilterProperties.Save(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942384077));
        }

        /// <summary>
        /// Same read-modify-save pattern for the vehicle type apply flag.
        /// </summary>
        private void chkVehicleType_CheckedChanged(object sender, EventArgs e)
        {
            WmFilter FilterProperties = new Talbenor.WorkloadModeller.Database.WmFilter(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942384093));
            FilterProperties.ApplyVehicleType = this.chkVehicleType.Checked;
            FilterProperties.Save(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942384093));
        }

        /// <summary>
        /// Same read-modify-save pattern for the owning station apply flag.
        /// </summary>
        private void chkStationFilter_CheckedChanged(System.Object sender, System.EventArgs e)
        {
            WmFilter FilterProperties = new Talbenor.WorkloadModeller.Database.WmFilter(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942346067));
            FilterProperties.ApplyStationOwning = this.chkStationFilter.Checked;
            FilterProperties.Save(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942346067));
        }

        /// <summary>
        /// Same read-modify-save pattern for the original incident type apply flag.
        /// </summary>
        private void chkIncidentOriginalFilter_CheckedChanged(System.Object sender, System.EventArgs e)
        {
            WmFilter FilterProperties = new Talbenor.WorkloadModeller.Database.WmFilter(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942384085));
            FilterProperties.ApplyIncidentOriginal = this.chkIncidentOriginalFilter.Checked;
            FilterProperties.Save(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942384085));
        }

        /// <summary>
        /// Shares its settings key with dateTimePickerDateOnAfter_Leave, so the flag and the date
        /// live in one saved record.
        /// </summary>
        private void chkDateOnAfter_CheckedChanged(System.Object sender, System.EventArgs e)
        {
            WmFilter FilterProperties = new Talbenor.WorkloadModeller.Database.WmFilter(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942384101));

            FilterProperties.ApplyDateOnAFter = this.chkDateOnAfter.Checked;

            // When the filter is switched on and no date has been stored yet, the current picker
            // value is saved with the same format string the Leave handlers use, so a checked
            // filter does not go without a date. An empty but non-null stored date is kept as it
            // is.
            if (this.chkDateOnAfter.Checked && FilterProperties.DateOnAfter == null)
            {
                FilterProperties.DateOnAfter = this.dateTimePickerDateOnAfter.Value.ToString(EmbeddedStringLoader.GetString(942384109));
            }
            FilterProperties.Save(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942384101));
        }

        /// <summary>
        /// Same as chkDateOnAfter_CheckedChanged for the before date, sharing its key with
        /// dateTimePickerDateBefore_Leave.
        /// </summary>
        private void chkDateBefore_CheckedChanged(System.Object sender, System.EventArgs e)
        {
            WmFilter FilterProperties = new Talbenor.WorkloadModeller.Database.WmFilter(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942363182));

            FilterProperties.ApplyDateBefore = this.chkDateBefore.Checked;

            if (this.chkDateBefore.Checked && FilterProperties.DateBefore == null)
            {
                FilterProperties.DateBefore = this.dateTimePickerDateBefore.Value.ToString(EmbeddedStringLoader.GetString(942384109));
            }
            FilterProperties.Save(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942363182));
        }

        /// <summary>
        /// Saves the picker value every time focus leaves the picker, whether or not the
        /// on-or-after check box is ticked, so the stored date can change while the filter is off.
        /// </summary>
        private void dateTimePickerDateOnAfter_Leave(System.Object sender, System.EventArgs e)
        {
            WmFilter FilterProperties = new Talbenor.WorkloadModeller.Database.WmFilter(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942384101));

            FilterProperties.DateOnAfter = this.dateTimePickerDateOnAfter.Value.ToString(EmbeddedStringLoader.GetString(942384109));
            FilterProperties.Save(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942384101));
        }

        /// <summary>
        /// Saves the before date on every focus loss, with the same format and key pattern as the
        /// on-or-after picker.
        /// </summary>
        private void dateTimePickerDateBefore_Leave(System.Object sender, System.EventArgs e)
        {
            WmFilter FilterProperties = new Talbenor.WorkloadModeller.Database.WmFilter(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942363182));

            FilterProperties.DateBefore = this.dateTimePickerDateBefore.Value.ToString(EmbeddedStringLoader.GetString(942384109));
            FilterProperties.Save(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942363182));
        }

        /// <summary>
        /// Counts what the current filters select twice, once with CreateFilteredView's flag false
        /// and once with it true, each time creating a temporary view, counting it and dropping it
        /// at once, then shows the two totals and offers to open frmViewName.
        /// </summary>
        private void cmdCountSelected_Click(System.Object sender, System.EventArgs e)
        {
            StringBuilder Report;
            string DropDown, FilteredView;
            long incidentCount = 0, unitsCount = 0;

            Cursor.Current = Cursors.WaitCursor;

            // DropDown stays empty when nothing is selected or when the selected item equals the
            // loaded comparison string (matched case-insensitively); otherwise it becomes the
            // prefixed incident report table name for the chosen entry.
            DropDown = string.Empty;
            if (this.cboViewInputDataset.SelectedIndex != -1)
            {
                DropDown = Convert.ToString(this.cboViewInputDataset.SelectedItem);
                if (DropDown.Equals(EmbeddedStringLoader.GetString(942380038), StringComparison.InvariantCultureIgnoreCase))
                {
                    DropDown = string.Empty;
                }
                else
                {
                    DropDown = ModellerUtilities.Database.PrefixedTableName(TableType.Incident_Reports, DropDown);
                }
            }

            // An empty view name means creation failed; the stored exception message is shown only
            // when it holds text, and the method returns without a report.
            FilteredView = ModellerUtilities.Database.CreateFilteredView(ClassWorkloadModeller.SisDesktop, DropDown, false, string.Empty);

            if (string.IsNullOrEmpty(FilteredView))
            {
                if (!string.IsNullOrWhiteSpace(ModellerUtilities.Database.ExceptionMessage))
                {
                    ModellerUtilities.ShowMessage(ModellerUtilities.Database.ExceptionMessage, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                }
                return;
            }

            // Each view is dropped right after its count, so no filtered view is left behind when
            // the report is shown.
            incidentCount = ModellerUtilities.Database.Count(Count.Incidents, FilteredView, string.Empty);
            ModellerUtilities.Database.DropView(FilteredView);

            // The second view, built with the flag set to true, is handled the same way and its
            // count goes into unitsCount.
            FilteredView = ModellerUtilities.Database.CreateFilteredView(ClassWorkloadModeller.SisDesktop, DropDown, true, string.Empty);

            if (string.IsNullOrEmpty(FilteredView))
            {
                if (!string.IsNullOrWhiteSpace(ModellerUtilities.Database.ExceptionMessage))
                {
                    ModellerUtilities.ShowMessage(ModellerUtilities.Database.ExceptionMessage, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                }
                return;
            }

            unitsCount = ModellerUtilities.Database.Count(Count.Incidents, FilteredView, string.Empty);
            ModellerUtilities.Database.DropView(FilteredView);

            // The heading is a fixed string when no table was chosen, or a format string filled
            // with the selected combo item; each count then gets a singular or plural suffix, for
            // example 1 gives the first suffix while 0 or 2 gives the second.
            Report = new StringBuilder();

            if (string.IsNullOrEmpty(DropDown))
            {
                Report.Append(EmbeddedStringLoader.GetString(942384120));
            }
            else
            {
                Report.AppendFormat(EmbeddedStringLoader.GetString(942384056), this.cboViewInputDataset.SelectedItem);
            }
            Report.Append('\n');
            Report.Append(incidentCount.ToString());
            if (incidentCount == 1)
            {
                Report.Append(EmbeddedStringLoader.GetString(942383978));
            }
            else
            {
                Report.Append(EmbeddedStringLoader.GetString(942383994));
            }

            Report.Append('\n');
            Report.Append(unitsCount.ToString());
            if (unitsCount == 1)
            {
                Report.Append(EmbeddedStringLoader.GetString(942383883));
            }
            else
            {
                Report.Append(EmbeddedStringLoader.GetString(942383898));
            }
            Report.Append('\n');
            Report.Append('\n');
            Report.Append(EmbeddedStringLoader.GetString(942383914));

            Cursor.Current = Cursors.Default;
            // The wait cursor is cleared before the Yes/No question; only Yes opens frmViewName,
            // which receives the same DropDown, so it may receive an empty table name.
            if (ModellerUtilities.ShowMessage(Report.ToString(), MessageBoxButtons.YesNo, MessageBoxIcon.Question) == System.Windows.Forms.DialogResult.Yes)
            {
                frmViewName selectNameForm = new frmViewName(DropDown);
                selectNameForm.StartPosition = FormStartPosition.CenterScreen;
                selectNameForm.ShowDialog();
            }
        }

        /// <summary>
        /// Same read-modify-save pattern for the spatial filter apply flag.
        /// </summary>
        private void chkIncludeSpatialFilter_CheckedChanged(System.Object sender, System.EventArgs e)
        {
            WmFilter FilterProperties = new Talbenor.WorkloadModeller.Database.WmFilter(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942384363));
            FilterProperties.ApplySpatialFilter = this.chkIncludeSpatialFilter.Checked;
            FilterProperties.Save(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942384363));
        }

        /// <summary>
        /// Writes the current map selection into the spatial mask. Databases whose type matches the
        /// loaded string go through a point overlay built on the OleDb connection; all others go
        /// through UpdateData followed by an overlay from AddOverlay. Both paths finish by
        /// recounting the mask into StatusBox.
        /// </summary>
        private void cmdUpdateSelected_Click(System.Object sender, System.EventArgs e)
        {
            // With nothing selected on the map there is nothing to test against, so the user is
            // warned and nothing changes.
            if (DesktopBridge.GetSelectionCount(ClassWorkloadModeller.SisDesktop) == 0)
            {
                ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942384371), MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }

            Cursor.Current = Cursors.WaitCursor;
            // The same loaded string is passed later as the locus name to SetOverlayLocus,
            // ChangeLocusTestMode and ScanOverlay, so this check guards every overlay call below
            // it.
            if (DesktopBridge.ValidateSchemaPath(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942384267)))
            {
                // The comparison uses TextCompareOptions, so a database type that differs only in
                // case or width still takes this path.
                if (string.Compare(ModellerUtilities.Database.DatabaseType, EmbeddedStringLoader.GetString(942352577), CultureInfo.CurrentCulture, TextCompareOptions) == 0)
                {
                    // IncList and SetList start out holding two different loaded strings and may
                    // be swapped below; only whether each equals the first string matters, since
                    // that decides the flags given to UpdateData.
                    string IncList = EmbeddedStringLoader.GetString(942363127);
                    string SetList = EmbeddedStringLoader.GetString(942361735);

                    int VectorLayerIndex = DesktopBridge.SafeGetInt(ClassWorkloadModeller.SisDesktop, 4, 0, EmbeddedStringLoader.GetString(942372033));

                    Talbenor.WorkloadModeller.Database.DbAccess Destination;

                    // This path needs ModellerUtilities.Database to be a DbAccess, because its
                    // OleDb connection string defines the recordset; a failed cast or a failed
                    // definition shows the error and stops before any overlay is created.
                    try
                    {
                        Destination = (Talbenor.WorkloadModeller.Database.DbAccess)ModellerUtilities.Database;
                        DesktopBridge.TryDefineRecordset(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942384301), EmbeddedStringLoader.GetString(942384305) + Destination.OleDbConnection.ConnectionString, EmbeddedStringLoader.GetString(942384196), EmbeddedStringLoader.GetString(942384233), EmbeddedStringLoader.GetString(942384139), string.Empty);
                    }
                    catch (Exception ee)
                    {
                        ModellerUtilities.ShowMessage(string.Format(EmbeddedStringLoader.GetString(942384163), ee.Message), MessageBoxButtons.OK, MessageBoxIcon.Hand);
                        return;
                    }

                    try
                    {
                        // An overlay failure also stops here, before StatusBox or the mask is
                        // changed.
                        DesktopBridge.TryCreateDbPointOverlay(ClassWorkloadModeller.SisDesktop, VectorLayerIndex, string.Empty, EmbeddedStringLoader.GetString(942384301), EmbeddedStringLoader.GetString(942384588), 1, 2, -1, -1, -1, 0, 2e+06);
                    }
                    catch (Exception ee)
                    {
                        ModellerUtilities.ShowMessage(string.Format(EmbeddedStringLoader.GetString(942384592), ee.Message), MessageBoxButtons.OK, MessageBoxIcon.Hand);
                        return;
                    }

                    this.StatusBox.Text = EmbeddedStringLoader.GetString(942384631);

                    // DoEvents lets StatusBox repaint before the slow scans that follow.
                    System.Windows.Forms.Application.DoEvents();

                    DesktopBridge.SetOverlayLocus(ClassWorkloadModeller.SisDesktop, VectorLayerIndex, EmbeddedStringLoader.GetString(942384267));
                    DesktopBridge.RefreshDataset(ClassWorkloadModeller.SisDesktop, DesktopBridge.SafeGetInt(ClassWorkloadModeller.SisDesktop, 5, VectorLayerIndex, EmbeddedStringLoader.GetString(942357460)));
                    // The first scan counts matches with the locus in its current test mode; after
                    // the mode is changed to 2, 2 the scan is repeated and the two counts decide
                    // the flags.
                    long insideCount = DesktopBridge.ScanOverlay(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942384526), VectorLayerIndex, string.Empty, EmbeddedStringLoader.GetString(942384267));

                    DesktopBridge.ChangeLocusTestMode(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942384267), 2, 2);
                    DesktopBridge.SetOverlayLocus(ClassWorkloadModeller.SisDesktop, VectorLayerIndex, EmbeddedStringLoader.GetString(942384267));
                    DesktopBridge.RefreshDataset(ClassWorkloadModeller.SisDesktop, DesktopBridge.SafeGetInt(ClassWorkloadModeller.SisDesktop, 5, VectorLayerIndex, EmbeddedStringLoader.GetString(942357460)));

                    // Worked example: insideCount 40 and a second scan of 25 swaps the lists, so
                    // the bulk UpdateData gets false and each pair gets true; a second scan of 40
                    // or more keeps the order, giving true then false, and resets the test mode to
                    // 1, 2.
                    if (DesktopBridge.ScanOverlay(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942384526), VectorLayerIndex, string.Empty, EmbeddedStringLoader.GetString(942384267)) < insideCount)
                    {
                        IncList = EmbeddedStringLoader.GetString(942361735);
                        SetList = EmbeddedStringLoader.GetString(942363127);
                    }
                    else
                    {
                        DesktopBridge.ChangeLocusTestMode(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942384267), 1, 2);
                        DesktopBridge.SetOverlayLocus(ClassWorkloadModeller.SisDesktop, VectorLayerIndex, EmbeddedStringLoader.GetString(942384267));
                    }

                    // Reads the values through a cursor on the overlay, then closes the cursor and
                    // removes the overlay, so the temporary overlay is gone before the database is
                    // updated.
                    DesktopBridge.OpenOverlayCursor(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942384540), VectorLayerIndex, EmbeddedStringLoader.GetString(942384552), 1L);
                    string availableProxyPairs = DesktopBridge.GetCursorValues(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942384540), 0L, 0L, EmbeddedStringLoader.GetString(942400888), EmbeddedStringLoader.GetString(942345695));
                    DesktopBridge.CloseCursor(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942384540));
                    DesktopBridge.RemoveOverlayIfValid(ClassWorkloadModeller.SisDesktop, VectorLayerIndex);

                    this.StatusBox.Text = EmbeddedStringLoader.GetString(942384570);

                    System.Windows.Forms.Application.DoEvents();

                    // One UpdateData call over the whole mask with a flag that is true unless the
                    // lists were swapped.
                    ModellerUtilities.Database.UpdateData(Talbenor.WorkloadModeller.Database.Update.SpatialMask, string.Compare(IncList, EmbeddedStringLoader.GetString(942363127), CultureInfo.CurrentCulture, TextCompareOptions) == 0);

                    // The loop is skipped when the returned text equals the string passed as the
                    // last argument of GetCursorValues; otherwise the text is split on commas and
                    // each piece, empty ones included, gets its own UpdateData call with the flag
                    // taken from SetList.
                    if (string.Compare(availableProxyPairs, EmbeddedStringLoader.GetString(942345695), CultureInfo.CurrentCulture, TextCompareOptions) != 0)
                    {
                        string[] proxyPairs = availableProxyPairs.Split(',');
                        for (int i = 0; i < proxyPairs.Length; i++)
                        {
                            ModellerUtilities.Database.UpdateData(Talbenor.WorkloadModeller.Database.Update.SpatialMask, string.Compare(SetList, EmbeddedStringLoader.GetString(942363127), CultureInfo.CurrentCulture, TextCompareOptions) == 0, proxyPairs[i]);
                        }
                    }

                    this.StatusBox.Text = string.Empty;

                    int spatialApplyPoints;
                    int spatialExcludePoints;
                    ModellerUtilities.Database.CountSpatialMask(out spatialApplyPoints, out spatialExcludePoints);
                    this.StatusBox.Text = EmbeddedStringLoader.GetString(942383649) + spatialApplyPoints.ToString() + EmbeddedStringLoader.GetString(942383666) + spatialExcludePoints.ToString();

                    Cursor.Current = Cursors.Default;
                    return;
                }

                // The overlay path below runs only when this UpdateData reports more than zero.
                if (ModellerUtilities.Database.UpdateData(Talbenor.WorkloadModeller.Database.Update.SpatialMask, true) > 0)
                {
                    this.StatusBox.Text = EmbeddedStringLoader.GetString(942384570);
                    System.Windows.Forms.Application.DoEvents();

                    // A layer index of zero or less means no overlay was added and the mask is
                    // left as UpdateData set it.
                    int VectorLayerIndex = ModellerUtilities.Database.AddOverlay(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942395828), EmbeddedStringLoader.GetString(942384477), string.Empty, 0d, false);
                    if (VectorLayerIndex > 0)
                    {
                        ClassWorkloadModeller.SisDesktop.ChangeLocusTestMode(EmbeddedStringLoader.GetString(942384267), 1, 2);
                        // The list cursor and overlay are used only when the scan finds at least
                        // one match; the values are read, then the list is emptied and the overlay
                        // removed before the database is updated.
                        if (ClassWorkloadModeller.SisDesktop.ScanOverlay(EmbeddedStringLoader.GetString(942384480), VectorLayerIndex, string.Empty, EmbeddedStringLoader.GetString(942384267)) > 0)
                        {
                            ClassWorkloadModeller.SisDesktop.OpenListCursor(EmbeddedStringLoader.GetString(942384499), EmbeddedStringLoader.GetString(942384480), EmbeddedStringLoader.GetString(942384384));
                            string availableProxyPairs = ClassWorkloadModeller.SisDesktop.GetCursorValues(EmbeddedStringLoader.GetString(942384499), 0, 0, EmbeddedStringLoader.GetString(942400888), string.Empty);
                            ClassWorkloadModeller.SisDesktop.CloseCursor(EmbeddedStringLoader.GetString(942384499));

                            ClassWorkloadModeller.SisDesktop.EmptyList(EmbeddedStringLoader.GetString(942384480));
                            ClassWorkloadModeller.SisDesktop.RemoveOverlay(VectorLayerIndex);

                            // Unlike the other path, blank entries are skipped here, so text such
                            // as "a,,b" leads to two UpdateData calls, each with the flag false.
                            string[] proxyPairs = availableProxyPairs.Split(',');
                            foreach (string proxyString in proxyPairs)
                            {
                                if (!string.IsNullOrWhiteSpace(proxyString))
                                {
                                    ModellerUtilities.Database.UpdateData(Talbenor.WorkloadModeller.Database.Update.SpatialMask, false, proxyString);
                                }
                            }

                            //work out how many left
                            int spatialApplyPoints;
                            int spatialExcludePoints;
                            // The mask is recounted so StatusBox shows the new applied and
                            // excluded totals.
                            ModellerUtilities.Database.CountSpatialMask(out spatialApplyPoints, out spatialExcludePoints);
                            this.StatusBox.Text = EmbeddedStringLoader.GetString(942383649) + spatialApplyPoints.ToString() + EmbeddedStringLoader.GetString(942383666) + spatialExcludePoints.ToString();

                            // The shared desktop object is disposed and replaced by the one
                            // TakeoverDesktop returns; every later use of
                            // ClassWorkloadModeller.SisDesktop, in this form or elsewhere, gets
                            // the new object.
                            ClassWorkloadModeller.SisDesktop.Dispose();
                            ClassWorkloadModeller.SisDesktop = ClassWorkloadModeller.SisApplication.TakeoverDesktop();
                        }
                    }
                }
                Cursor.Current = Cursors.Default;
            }
        }

        /// <summary>
        /// Binds this check box to ApplyLifeRiskFilter under the same key that cmdSetLifeRisk_Click
        /// rereads.
        /// </summary>
        private void chkIgnoreLifeRisk_CheckedChanged(System.Object sender, System.EventArgs e)
        {
            WmFilter FilterProperties = new Talbenor.WorkloadModeller.Database.WmFilter(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942384402));
            FilterProperties.ApplyLifeRiskFilter = this.chkIgnoreLifeRisk.Checked;
            FilterProperties.Save(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942384402));
        }

        /// <summary>
        /// Shows the first and last historic incident dates beside the date pickers, each wrapped
        /// in the same loaded prefix and suffix and formatted with one loaded format string.
        /// </summary>
        public void SetDateToolTips()
        {
            DateTime? minDate = null;
            DateTime? maxDate = null;

            // The labels are hidden first, so they stay hidden when the database has no range or
            // when reading it throws.
            this.HistoricStartLabel.Visible = false;
            this.HistoricEndLabel.Visible = false;


            try
            {
                ModellerUtilities.Database.GetHistoricIncidentDateRange(out minDate, out maxDate);
                // Only minDate is tested; maxDate.Value is read under the same condition, so an
                // exception there is swallowed by the catch and the labels stay hidden.
                if (minDate.HasValue)
                {
                    DateTime minimumDate = minDate.Value;
                    DateTime maximumDate = maxDate.Value;

                    this.HistoricStartLabel.Text = EmbeddedStringLoader.GetString(942359537) + minimumDate.ToString(EmbeddedStringLoader.GetString(942384410)) + EmbeddedStringLoader.GetString(942359443);
                    this.HistoricEndLabel.Text = EmbeddedStringLoader.GetString(942359537) + maximumDate.ToString(EmbeddedStringLoader.GetString(942384410)) + EmbeddedStringLoader.GetString(942359443);

                    this.HistoricStartLabel.Visible = true;
                    this.HistoricEndLabel.Visible = true;
                }
            }
            catch
            {
            }

        }

        private void frmSetFilters_Closing(System.Object sender, System.ComponentModel.CancelEventArgs e)
        {

        }

        /// <summary>
        /// Keeps the saved profile value and the combo tooltip in step with the selection;
        /// frmSetFilters_Load reads the same profile key to fill the combo.
        /// </summary>
        private void cboViewInputDataset_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Index -1 means no selection, so the stored value and the tooltip are both cleared
            // rather than left describing the earlier table.
            if (this.cboViewInputDataset.SelectedIndex == -1)
            {
                ClassWorkloadModeller.SisDesktop.SetProfileStr(EmbeddedStringLoader.GetString(942371734), string.Empty);
                this.FilterToolTip.SetToolTip(this.cboViewInputDataset, string.Empty);
            }
            else
            {
                ClassWorkloadModeller.SisDesktop.SetProfileStr(EmbeddedStringLoader.GetString(942371734), this.cboViewInputDataset.SelectedItem.ToString());
                this.FilterToolTip.SetToolTip(this.cboViewInputDataset, ModellerUtilities.FormatDateRangeText(this.cboViewInputDataset.SelectedItem.ToString()));
            }
        }

        /// <summary>
        /// Same read-modify-save pattern for the month flag, under the key that
        /// cmdSelectMonths_Click rereads.
        /// </summary>
        private void chkApplyMonth_CheckedChanged(System.Object sender, System.EventArgs e)
        {
            WmFilter FilterProperties = new Talbenor.WorkloadModeller.Database.WmFilter(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942346163));
            FilterProperties.ApplyMonth = this.chkApplyMonth.Checked;
            FilterProperties.Save(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942346163));
        }

        /// <summary>
        /// Same read-modify-save pattern for the weekday flag, under the key that
        /// cmdSelectDays_Click rereads.
        /// </summary>
        private void chkApplyDayOfWeek_CheckedChanged(System.Object sender, System.EventArgs e)
        {
            WmFilter FilterProperties = new Talbenor.WorkloadModeller.Database.WmFilter(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942354283));
            FilterProperties.ApplyDayOfWeek = this.chkApplyDayOfWeek.Checked;
            FilterProperties.Save(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942354283));
        }

        private void cmdClose_Click(System.Object sender, System.EventArgs e)
        {
            this.Close();
        }

        /// <summary>
        /// Same read-modify-save pattern for the hour flag, under the key that cmdSelectHours_Click
        /// rereads.
        /// </summary>
        private void chkApplyHourOfDay_CheckedChanged(System.Object sender, System.EventArgs e)
        {
            WmFilter FilterProperties = new Talbenor.WorkloadModeller.Database.WmFilter(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942352648));
            FilterProperties.ApplyHourOfDay = this.chkApplyHourOfDay.Checked;
            FilterProperties.Save(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942352648));
        }

        /// <summary>
        /// The Loader edits and stores the month list itself; the box is refreshed from the stored
        /// filter only when EditMonthFilter returns true, so a false result leaves the old text.
        /// The day and hour buttons below follow the same pattern.
        /// </summary>
        private void cmdSelectMonths_Click(System.Object sender, System.EventArgs e)
        {
            Loader PluginLoader = new Loader(ClassWorkloadModeller.SisDesktop, string.Empty, ModellerUtilities.LogWriter);
            if (PluginLoader.EditMonthFilter())
            {
                WmFilter FilterProperties = new Talbenor.WorkloadModeller.Database.WmFilter(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942346163));
                this.MonthsBox.Text = FilterProperties.MonthsAsText;
            }
        }

        private void cmdSelectDays_Click(System.Object sender, System.EventArgs e)
        {
            Loader PluginLoader = new Loader(ClassWorkloadModeller.SisDesktop, string.Empty, ModellerUtilities.LogWriter);
            if (PluginLoader.EditDayFilter())
            {
                WmFilter FilterProperties = new Talbenor.WorkloadModeller.Database.WmFilter(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942354283));
                this.DaysBox.Text = FilterProperties.DaysOfWeekAsText;
            }
        }

        private void cmdSelectHours_Click(System.Object sender, System.EventArgs e)
        {
            Loader PluginLoader = new Loader(ClassWorkloadModeller.SisDesktop, string.Empty, ModellerUtilities.LogWriter);
            if (PluginLoader.EditHourFilter())
            {
                WmFilter FilterProperties = new Talbenor.WorkloadModeller.Database.WmFilter(ClassWorkloadModeller.SisDesktop, EmbeddedStringLoader.GetString(942352648));
                this.HoursBox.Text = FilterProperties.HourInDayText(false);
            }
        }
    }
}
