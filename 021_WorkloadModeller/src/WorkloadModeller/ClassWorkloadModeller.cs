/*
 * Adds the Workload Modeller to the SIS ribbon. The constructor borrows a desktop to read release
 * numbers and folders, then reads the settings file and builds one ribbon group of buttons and
 * drop-down sub-items. A second borrowed desktop sets the buttons' enabled state from the database
 * connection. Most click handlers run IsReadyToRun, store the desktop from SisClickArgs in the
 * static SisDesktop, show a modal form, and dispose that desktop when the form closes. Without a
 * connection, only oofButton, importButton and dataModelButton stay enabled, so a database can be
 * created or chosen first.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using Talbenor.SIS.GisLink.Library;
using Talbenor.WorkloadModeller.Database;
using Talbenor.WorkloadModeller.Utilities;
using Talbenor.WorkloadModeller.UserInterface;

namespace WorkloadModeller
{
    /// <summary>
    /// The attribute carries the program's display name and a JSON string holding Tag and
    /// FeatureName values for the GisLink library.
    /// </summary>
    [Talbenor.SIS.GisLink.Library.GisLinkProgramAttribute("Workload Modeller", "{\"Tag\":\"Talbenor.WorkloadModeller\",\"FeatureName\":\"SIS|WorkModel\"}")]
    public class ClassWorkloadModeller
    {
        #region properties

        /// <summary>
        /// Set once in the constructor and used there to take over desktops and to get the ribbon
        /// group.
        /// </summary>
        public static SisApplication SisApplication;
        /// <summary>
        /// Handlers assign the click's desktop here before opening a form and dispose it after the
        /// form closes. Treat it as disposed once a handler has returned.
        /// </summary>
        public static Desktop SisDesktop;

        /// <summary>
        /// Each form field holds its dialog only while ShowDialog runs; the handler resets it to
        /// null afterwards.
        /// </summary>
        private frmSetFilters setFilter;
        private frmLoadIncidentData loadIncidents;
        private frmIncidentsAndStations incidentsAndStations;
        private frmAttendance attendance;
        private frmUnitUtilisation unitUtilisation;
        private frmManageModellingSet manageSet;
        private frmModelling modelling;
        private frmPredictStations predictStation;
        private FormSelectModellingSet relocations;

        /// <summary>
        /// Comes from the first borrowed desktop. It stays null if that step throws, which is why
        /// it is null-coalesced before the config path is built.
        /// </summary>
        public static string SettingsFolder;
        public static bool SetingsFileRead;     // True if the settings file in SettingsFolder has been read

        /// <summary>
        /// Descriptions and help texts are looked up by integer index. Each button below uses its
        /// own index.
        /// </summary>
        private ClassUiHelpText helpText = new ClassUiHelpText();

        /// <summary>
        /// These are fields, not locals, so tvUpdateFiltersButton(Desktop) can compare controls
        /// against them by reference and keep them enabled.
        /// </summary>
        private SisRibbonGroup settingsRibbonGroup;
        private SisRibbonButton oofButton;
        private SisRibbonButton importButton;
        private SisRibbonButton dataModelButton;

        #endregion properties

        public ClassWorkloadModeller(SisApplication SisApp)
        {
            SisApplication = SisApp;
            Desktop desk = null;

            try
            {
                // This desktop is used only for the settings reads below and is released in the
                // finally block. An exception shows a warning but construction carries on, leaving
                // whatever values were not yet assigned.
                desk = SisApplication.TakeoverDesktop();
                SettingsFolder = ModellerUtilities.GetOutputFolder(desk);

                // The three release numbers are read through desk.GetInt with keys from the string
                // loader. Major and minor feed the two folder paths below.
                ModellerUtilities.ReleaseMajor = desk.GetInt(2, 0, EmbeddedStringLoader.GetString(942365978));
                ModellerUtilities.ReleaseMinor = desk.GetInt(2, 0, EmbeddedStringLoader.GetString(942366007));
                ModellerUtilities.ReleaseBuild = desk.GetInt(2, 0, EmbeddedStringLoader.GetString(942366412));

                // RoamingFolder is assigned before OpenLogFile is called.
                ModellerUtilities.RoamingFolder = String.Format(EmbeddedStringLoader.GetString(942366424), System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData), ModellerUtilities.ReleaseMajor, ModellerUtilities.ReleaseMinor);
                ModellerUtilities.OpenLogFile();

                // Uses the same format string as RoamingFolder; only the base special folder
                // differs (local instead of roaming application data).
                ModellerUtilities.LocalFolder = String.Format(EmbeddedStringLoader.GetString(942366424), System.Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData), ModellerUtilities.ReleaseMajor, ModellerUtilities.ReleaseMinor);
            }
            catch (Exception ex)
            {
                ModellerUtilities.ShowMessage(ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
            finally
            {
                // Disposing in finally releases the desktop whether or not the reads above threw.
                if (desk != null)
                {
                    desk.Dispose();
                    desk = null;
                }
            }
            // This runs outside the try, so it runs even after a failure. With SettingsFolder
            // null, Path.Combine("", name) returns just the file name. The boolean result becomes
            // SetingsFileRead, which IsReadyToRun checks before most handlers run.
            SetingsFileRead = ModellerUtilities.ReadConfigFile(System.IO.Path.Combine(SettingsFolder ?? String.Empty, EmbeddedStringLoader.GetString(942366364)));

            settingsRibbonGroup = SisApplication.RibbonGroup;
            settingsRibbonGroup.Text = EmbeddedStringLoader.GetString(942366376);
            settingsRibbonGroup.Icon = ToolIconCatalog.LoadToolIcon17();

            // Every button is built the same way: label and click handler, large image, help
            // description and text by index, then an icon. The order of Controls.Add calls sets
            // the order on the ribbon.
            SisRibbonButton filtersButton = new SisRibbonButton(EmbeddedStringLoader.GetString(942360363), tvUpdateFiltersButton);
            filtersButton.LargeImage = true;
            filtersButton.Description = helpText.GetHelpDescription(0, String.Empty);
            filtersButton.Help = helpText.GetHelpText(0);
            filtersButton.Icon = ToolIconCatalog.LoadToolIcon10();
            settingsRibbonGroup.Controls.Add(filtersButton);

            SisRibbonButton createButton = new SisRibbonButton(EmbeddedStringLoader.GetString(942366272), tvManageIncidentstButton);
            createButton.LargeImage = true;
            createButton.Description = helpText.GetHelpDescription(5, String.Empty);
            createButton.Help = helpText.GetHelpText(5);
            createButton.Icon = ToolIconCatalog.LoadToolIcon8();
            settingsRibbonGroup.Controls.Add(createButton);

            SisRibbonButton updateButton = new SisRibbonButton(EmbeddedStringLoader.GetString(942366288), tvAttendanceButton);
            updateButton.LargeImage = true;
            updateButton.Description = helpText.GetHelpDescription(6, String.Empty);
            updateButton.Help = helpText.GetHelpText(6);
            updateButton.Icon = ToolIconCatalog.LoadToolIcon2();
            settingsRibbonGroup.Controls.Add(updateButton);

            SisRibbonButton exportButton = new SisRibbonButton(EmbeddedStringLoader.GetString(942366305), tvUtilisationButton);
            exportButton.LargeImage = true;
            exportButton.Description = helpText.GetHelpDescription(7, String.Empty);
            exportButton.Help = helpText.GetHelpText(7);
            exportButton.Icon = ToolIconCatalog.LoadToolIcon18();
            settingsRibbonGroup.Controls.Add(exportButton);

            SisRibbonButton incidentsButton = new SisRibbonButton(EmbeddedStringLoader.GetString(942366323), tvPredictStationButton);
            incidentsButton.LargeImage = true;
            incidentsButton.Description = helpText.GetHelpDescription(13, String.Empty);
            incidentsButton.Help = helpText.GetHelpText(13);
            incidentsButton.Icon = ToolIconCatalog.LoadToolIcon9();
            settingsRibbonGroup.Controls.Add(incidentsButton);

            SisRibbonButton modellButton = new SisRibbonButton(EmbeddedStringLoader.GetString(942366209), tvModellIncidentsButton);
            modellButton.LargeImage = true;
            modellButton.Description = helpText.GetHelpDescription(12, String.Empty);
            modellButton.Help = helpText.GetHelpText(12);
            modellButton.Icon = ToolIconCatalog.LoadToolIcon17();
            settingsRibbonGroup.Controls.Add(modellButton);

            // This button is also a drop-down: its five sub-items are added below, and it joins
            // the group only at the end. Clicking it directly runs tvVehcileRouteCostButton.
            SisRibbonButton reportingGroup = new SisRibbonButton(EmbeddedStringLoader.GetString(942366231), tvVehcileRouteCostButton);
            reportingGroup.LargeImage = true;
            reportingGroup.Description = helpText.GetHelpDescription(14, String.Empty);
            reportingGroup.Help = helpText.GetHelpText(14);
            reportingGroup.Icon = ToolIconCatalog.LoadToolIcon11();

            // This and the next two sub-items all go through tvManageModellingSet, with view types
            // 0, 1 and 2 respectively.
            SisRibbonButton outputButton = new SisRibbonButton(EmbeddedStringLoader.GetString(942366235), tvModellingSetView0Button);
            outputButton.LargeImage = true;
            outputButton.Description = helpText.GetHelpDescription(8, String.Empty);
            outputButton.Help = helpText.GetHelpText(8);
            outputButton.Icon = ToolIconCatalog.LoadToolIcon12();
            reportingGroup.SubItems.Add(outputButton);

            SisRibbonButton unitUtili = new SisRibbonButton(EmbeddedStringLoader.GetString(942366260), tvModellingSetView1Button);
            unitUtili.LargeImage = true;
            unitUtili.Description = helpText.GetHelpDescription(9, String.Empty);
            unitUtili.Help = helpText.GetHelpText(9);
            unitUtili.Icon = ToolIconCatalog.LoadToolIcon13();
            reportingGroup.SubItems.Add(unitUtili);

            SisRibbonButton addAttend = new SisRibbonButton(EmbeddedStringLoader.GetString(942366267), tvOutputButton);
            addAttend.LargeImage = true;
            addAttend.Description = helpText.GetHelpDescription(10, String.Empty);
            addAttend.Help = helpText.GetHelpText(10);
            addAttend.Icon = ToolIconCatalog.LoadToolIcon15();
            reportingGroup.SubItems.Add(addAttend);

            SisRibbonButton summaryButton = new SisRibbonButton(EmbeddedStringLoader.GetString(942366666), tvMakeSummaryButton);
            summaryButton.LargeImage = true;
            summaryButton.Description = helpText.GetHelpDescription(11, String.Empty);
            summaryButton.Help = helpText.GetHelpText(11);
            summaryButton.Icon = ToolIconCatalog.LoadToolIcon14();
            reportingGroup.SubItems.Add(summaryButton);

            // Routed through tvShowDatabase, which opens the modelling-set form with view type 3.
            SisRibbonButton predictButton = new SisRibbonButton(EmbeddedStringLoader.GetString(942366692), tvShowDatabase);
            predictButton.LargeImage = true;
            predictButton.Description = helpText.GetHelpDescription(15, String.Empty);
            predictButton.Help = helpText.GetHelpText(15);
            predictButton.Icon = ToolIconCatalog.LoadToolIcon16();
            reportingGroup.SubItems.Add(predictButton);

            SisRibbonButton routeCostButton = new SisRibbonButton(EmbeddedStringLoader.GetString(942366697), tvRunbatchButton);
            routeCostButton.LargeImage = true;
            routeCostButton.Description = helpText.GetHelpDescription(17, String.Empty);
            routeCostButton.Help = helpText.GetHelpText(17);
            routeCostButton.Icon = ToolIconCatalog.LoadToolIcon1();
            reportingGroup.SubItems.Add(routeCostButton);

            settingsRibbonGroup.Controls.Add(reportingGroup);

            // oofButton and dataModelButton both use tvCreateDatabaseButton as their click
            // handler. Their sub-item buttons are kept as fields for the enable rule.
            oofButton = new SisRibbonButton(EmbeddedStringLoader.GetString(942366717), tvCreateDatabaseButton);
            oofButton.LargeImage = true;
            oofButton.Description = helpText.GetHelpDescription(4, String.Empty);
            oofButton.Help = helpText.GetHelpText(4);
            oofButton.Icon = ToolIconCatalog.LoadToolIcon3();

            importButton = new SisRibbonButton(EmbeddedStringLoader.GetString(942366592), tvUpdateDatabaseButton);
            importButton.LargeImage = true;
            importButton.Description = helpText.GetHelpDescription(1, String.Empty);
            importButton.Help = helpText.GetHelpText(1);
            importButton.Icon = ToolIconCatalog.LoadToolIcon6();
            oofButton.SubItems.Add(importButton);

            dataModelButton = new SisRibbonButton(EmbeddedStringLoader.GetString(942366602), tvCreateDatabaseButton);
            dataModelButton.LargeImage = true;
            dataModelButton.Description = helpText.GetHelpDescription(2, String.Empty);
            dataModelButton.Help = helpText.GetHelpText(2);
            dataModelButton.Icon = ToolIconCatalog.LoadToolIcon7();
            oofButton.SubItems.Add(dataModelButton);

            SisRibbonButton addButton = new SisRibbonButton(EmbeddedStringLoader.GetString(942366621), tvEditDatabaseButton);
            addButton.LargeImage = true;
            addButton.Description = helpText.GetHelpDescription(3, String.Empty);
            addButton.Help = helpText.GetHelpText(3);
            addButton.Icon = ToolIconCatalog.LoadToolIcon5();
            oofButton.SubItems.Add(addButton);

            SisRibbonButton ShowButton = new SisRibbonButton(EmbeddedStringLoader.GetString(942366626), tvExportDatabaseButton);
            ShowButton.LargeImage = true;
            ShowButton.Description = helpText.GetHelpDescription(18, String.Empty);
            ShowButton.Help = helpText.GetHelpText(18);
            ShowButton.Icon = ToolIconCatalog.LoadToolIcon4();
            oofButton.SubItems.Add(ShowButton);

            settingsRibbonGroup.Controls.Add(oofButton);

            // The launch button opens the add-in options through tvAddInOptions, which skips the
            // readiness check.
            SisRibbonLaunchButton airButton = new SisRibbonLaunchButton(tvAddInOptions);
            airButton.Help = EmbeddedStringLoader.GetString(942366647);
            airButton.Icon = ToolIconCatalog.LoadToolIcon11();
            settingsRibbonGroup.LaunchButton = airButton;

            // A second borrowed desktop sets each button's initial enabled state from the current
            // connection. It is disposed in finally, like the first.
            try
            {
                desk = SisApp.TakeoverDesktop();
                tvUpdateFiltersButton(desk);
            }
            catch (Exception ex)
            {
                ModellerUtilities.ShowMessage(ex.Message, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
            finally
            {
                if (desk != null)
                {
                    desk.Dispose();
                    desk = null;
                }
            }

            // Runs after the ribbon is built, whether or not the earlier try blocks failed.
            DbSQLite.LoadInterop();
        }

        #region EVENT HANDLERS

        /// <summary>
        /// If the check fails, the handler returns at once and the click's desktop is not disposed
        /// here.
        /// </summary>
        private void tvUpdateFiltersButton(Object o, SisClickArgs e)
        {
            if (!IsReadyToRun(e.Desktop))
                return;

            SisDesktop = e.Desktop;
            setFilter = new frmSetFilters();
            setFilter.StartPosition = FormStartPosition.CenterScreen;
            setFilter.ShowDialog();
            setFilter = null;
            SisDesktop.Dispose();
        }

        /// <summary>
        /// Needs no readiness check, so it works before any settings file has been read. On success
        /// it reconnects from the stored profile.
        /// </summary>
        private void tvCreateDatabaseButton(Object o, SisClickArgs e)
        {
            Loader ld = new Loader(e.Desktop, SettingsFolder, ModellerUtilities.LogWriter);
            bool bl = ld.SelectDataBase(DatabaseAction.CREATE_DATABASE);
            if (bl)
                ModellerUtilities.ConnectFromProfile(e.Desktop, true);

            // The enabled states are refreshed even if SelectDataBase returned false, so the
            // buttons match whatever connection now exists.
            tvUpdateFiltersButton(e.Desktop);
            e.Desktop.Dispose();
        }

        /// <summary>
        /// Same flow as tvCreateDatabaseButton, but passes UPDATE_DATABASE to the loader.
        /// </summary>
        private void tvUpdateDatabaseButton(Object o, SisClickArgs e)
        {
            Loader ld = new Loader(e.Desktop, SettingsFolder, ModellerUtilities.LogWriter);
            bool bl = ld.SelectDataBase(DatabaseAction.UPDATE_DATABASE);
            if (bl)
                ModellerUtilities.ConnectFromProfile(e.Desktop, true);

            tvUpdateFiltersButton(e.Desktop);
            e.Desktop.Dispose();
        }

        private void tvEditDatabaseButton(Object o, SisClickArgs e)
        {
            if (!IsReadyToRun(e.Desktop))
                return;

            SisDesktop = e.Desktop;
            loadIncidents = new frmLoadIncidentData(SisDesktop);
            loadIncidents.StartPosition = FormStartPosition.CenterScreen;
            loadIncidents.ShowDialog();
            loadIncidents = null;
            SisDesktop.Dispose();
        }

        private void tvExportDatabaseButton(Object o, SisClickArgs e)
        {
            if (!IsReadyToRun(e.Desktop))
                return;

            SisDesktop = e.Desktop;
            FormExport fe = new FormExport();
            fe.StartPosition = FormStartPosition.CenterScreen;
            fe.ShowDialog();
            SisDesktop.Dispose();
        }

        /// <summary>
        /// ExportMode is reset to None before this form and the other analysis forms open, so no
        /// export kind left from earlier use carries over.
        /// </summary>
        private void tvManageIncidentstButton(Object o, SisClickArgs e)
        {
            if (!IsReadyToRun(e.Desktop))
                return;

            ModellerUtilities.ExportMode = ModellerUtilities.ExportKind.None;
            SisDesktop = e.Desktop;
            incidentsAndStations = new frmIncidentsAndStations();
            incidentsAndStations.StartPosition = FormStartPosition.CenterScreen;
            incidentsAndStations.ShowDialog();
            incidentsAndStations = null;
            SisDesktop.Dispose();
        }

        private void tvAttendanceButton(Object o, SisClickArgs e)
        {
            if (!IsReadyToRun(e.Desktop))
                return;

            ModellerUtilities.ExportMode = ModellerUtilities.ExportKind.None;
            SisDesktop = e.Desktop;
            attendance = new frmAttendance();
            attendance.StartPosition = FormStartPosition.CenterScreen;
            attendance.ShowDialog();
            attendance = null;
            SisDesktop.Dispose();
        }

        private void tvUtilisationButton(Object o, SisClickArgs e)
        {
            if (!IsReadyToRun(e.Desktop))
                return;

            ModellerUtilities.ExportMode = ModellerUtilities.ExportKind.None;
            SisDesktop = e.Desktop;
            unitUtilisation = new frmUnitUtilisation(SisDesktop);
            unitUtilisation.StartPosition = FormStartPosition.CenterScreen;
            unitUtilisation.ShowDialog();
            unitUtilisation = null;
            SisDesktop.Dispose();
        }

        /// <summary>
        /// The three drop-down sub-items differ only in the view type they pass: this one passes 2,
        /// View0 passes 0 and View1 passes 1.
        /// </summary>
        private void tvOutputButton(Object o, SisClickArgs e)
        {
            tvManageModellingSet(e.Desktop, 2);
        }

        private void tvModellingSetView0Button(Object o, SisClickArgs e)
        {
            tvManageModellingSet(e.Desktop, 0);
        }

        private void tvModellingSetView1Button(Object o, SisClickArgs e)
        {
            tvManageModellingSet(e.Desktop, 1);
        }

        /// <summary>
        /// Shared by four handlers. viewType reaches the form's constructor unchanged: 0, 1 and 2
        /// come from the reporting sub-items and 3 from tvShowDatabase.
        /// </summary>
        private void tvManageModellingSet(Desktop desk, int viewType)
        {
            if (!IsReadyToRun(desk))
                return;

            SisDesktop = desk;
            manageSet = new frmManageModellingSet(viewType);
            manageSet.StartPosition = FormStartPosition.CenterScreen;
            manageSet.ShowDialog();
            manageSet = null;
            SisDesktop.Dispose();
        }

        private void tvMakeSummaryButton(Object o, SisClickArgs e)
        {
            if (!IsReadyToRun(e.Desktop))
                return;

            SisDesktop = e.Desktop;
            // Unlike the database buttons, this Loader gets an empty string instead of
            // SettingsFolder.
            new Loader(SisDesktop, String.Empty, ModellerUtilities.LogWriter).RouteCostDatabaseWizard();
            SisDesktop.Dispose();
        }

        private void tvShowDatabase(Object o, SisClickArgs e)
        {
            tvManageModellingSet(e.Desktop, 3);
        }

        private void tvModellIncidentsButton(Object o, SisClickArgs e)
        {
            if (!IsReadyToRun(e.Desktop))
                return;

            ModellerUtilities.ExportMode = ModellerUtilities.ExportKind.None;
            SisDesktop = e.Desktop;
            modelling = new frmModelling(SisDesktop);
            modelling.StartPosition = FormStartPosition.CenterScreen;
            modelling.ShowDialog();
            modelling = null;
            SisDesktop.Dispose();
        }

        private void tvPredictStationButton(Object o, SisClickArgs e)
        {
            if (!IsReadyToRun(e.Desktop))
                return;

            ModellerUtilities.ExportMode = ModellerUtilities.ExportKind.None;
            SisDesktop = e.Desktop;
            predictStation = new frmPredictStations(SisDesktop);
            predictStation.StartPosition = FormStartPosition.CenterScreen;
            predictStation.ShowDialog();
            predictStation = null;
            SisDesktop.Dispose();
        }

        private void tvVehcileRouteCostButton(Object o, SisClickArgs e)
        {
            if (!IsReadyToRun(e.Desktop))
                return;

            SisDesktop = e.Desktop;
            relocations = new FormSelectModellingSet();
            relocations.StartPosition = FormStartPosition.CenterScreen;
            relocations.ShowDialog();
            relocations = null;
            SisDesktop.Dispose();
        }

        private void tvRunbatchButton(Object o, SisClickArgs e)
        {
            if (!IsReadyToRun(e.Desktop))
                return;

            SisDesktop = e.Desktop;
            FormBatch fb = new FormBatch();
            fb.StartPosition = FormStartPosition.CenterScreen;
            fb.ShowDialog();
            SisDesktop.Dispose();
        }

        /// <summary>
        /// Connected means every top-level button and every sub-item is enabled. Not connected
        /// means only oofButton, importButton and dataModelButton stay enabled. For example, with
        /// no connection addButton and ShowButton are disabled while their parent oofButton stays
        /// usable. Only one level of SubItems is walked, and foreach casts each control, so every
        /// control in the group must be a SisRibbonButton.
        /// </summary>
        private void tvUpdateFiltersButton(Desktop desk)
        {
            bool bl = ModellerUtilities.EnsureConnected(desk, false);
            foreach (SisRibbonButton sc in settingsRibbonGroup.Controls)
            {
                sc.Enabled = bl || sc == oofButton || sc == importButton || sc == dataModelButton;
                foreach (SisRibbonButton ssc in sc.SubItems)
                {
                    ssc.Enabled = bl || ssc == oofButton || ssc == importButton || ssc == dataModelButton;
                }
            }
        }

        /// <summary>
        /// No readiness check here, so this handler stays reachable while the settings file is
        /// still unread.
        /// </summary>
        private void tvAddInOptions(Object o, SisClickArgs e)
        {
            SisDesktop = e.Desktop;
            FormAddInOptions foo = new FormAddInOptions(e.Desktop);
            foo.StartPosition = FormStartPosition.CenterParent;
            foo.ShowDialog();
            e.Desktop.Dispose();
        }

        #endregion EVENT HANDLERS

        // Checks that a desktop is available and the settings file has been read
        //
        private bool IsReadyToRun(Desktop desk)
        {
            // A null desktop gets an information message and stops the handler before SisDesktop
            // is touched.
            if (desk == null)
            {
                ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942366540), MessageBoxButtons.OK, MessageBoxIcon.Information);
                return false;
            }
            // SisDesktop is set before the options form opens. After the dialog closes the flag is
            // read again, and the handler continues only if it became true while the form was
            // open.
            if (!SetingsFileRead)
            {
                SisDesktop = desk;
                ModellerUtilities.ShowMessage(EmbeddedStringLoader.GetString(942366587), MessageBoxButtons.OK, MessageBoxIcon.Warning);

                FormAddInOptions foo = new FormAddInOptions(desk);
                foo.StartPosition = FormStartPosition.CenterScreen;
                // The form is owned by the currently active form, which may be null.
                foo.Owner = Form.ActiveForm;
                foo.ShowDialog();

                if (!SetingsFileRead)
                    return false;
            }
            return true;
        }

    }
}
