/*
 * Add-in entry point, marked with the GisLinkProgram attribute. The constructor checks the licence
 * against the host's version numbers. It then builds the AVLS ribbon group with Load and Apply
 * buttons, disabled when unlicensed, plus an options launch button. Last, it makes sure a WPF
 * Application exists so message boxes, windows and Application.Current.Properties are usable. Each
 * click handler opens its window modally with the Desktop passed in the click args and disposes
 * that Desktop once the window closes. Public static fields carry names and lists that other
 * classes read.
 */
using System;
using System.Windows;
using Talbenor.SIS.GisLink.Library;

namespace MeldaRen
{
	[GisLinkProgram("MeldaRen")]
	public class Loader
	{

        /// <summary>
        /// Used as the caption of the message boxes throughout the add-in.
        /// </summary>
        public static string AddInName = "MeldaRen";

        public static bool ShowTimings = false;

        // Prefix of the staging tables DbSqlServer creates for each load.
        public static string TempTable = "AVLS_TEMP_";
        // Tables of the AVLS schema that a new speed table may not be named after.
        public static string[] ExistingTables = { "SDS_OrgInData", "SDS_RoadLink", "SDS_AVL" };
        // Columns a table needs to be listed as a speed table.
        public static System.Collections.Generic.List<string> AVLSFields = new System.Collections.Generic.List<string> { "ZZ_LINKID", "SPEED" };

        private Talbenor.SIS.GisLink.Library.SisApplication _SisApplication;

        public Loader(Talbenor.SIS.GisLink.Library.SisApplication SisApp)
        {
            // Check the licence - the buttons are disabled if not licensed
            this._SisApplication = SisApp;

            // ok stays false unless the licence check succeeds, and it decides whether Load and
            // Apply are enabled.
            bool ok = false;
            Desktop desktop = null;
            try
            {
                // A desktop is taken only to read the two version numbers and is disposed straight
                // away.
                desktop = _SisApplication.TakeoverDesktop();
                int maj = desktop.GetInt(2, 0, "_VersionMajor&");
                int min = desktop.GetInt(2, 0, "_VersionMinor&");
                desktop.Dispose();
                // The two integers are joined as "major.minor" to form the version string passed
                // to the licence check.
                ok = IsLicenced(String.Format("{0}.{1}", maj, min));
            }
            catch
            {
                // Any failure while reading the version leaves ok false, so the buttons are
                // disabled. The desktop is disposed if it was taken.
                if (desktop != null)
                    desktop.Dispose();
            }

            // Ribbon group
            SisRibbonGroup group = _SisApplication.RibbonGroup;
            group.Text = "AVLS";

            // Ribbon buttons

            // Load Avls Data
            SisRibbonButton loadButton = new Talbenor.SIS.GisLink.Library.SisRibbonButton("Load", new Talbenor.SIS.GisLink.Library.SisClickHandler(this.OpenLoadAvlsDataForm))
            {
                Icon = Properties.Resources.gauge_add,
                Help = "Load AVLS data",
                Description = "Load AVLS data points into a Speed database and determine which road link is associated with each point",
                AlwaysLargeImage = true,
                LargeImage = true
            };
            // The button is still added to the group but cannot be clicked without a licence.
            if (!ok) loadButton.Enabled = false;
            group.Controls.Add(loadButton);
            
            // Apply AVLS to road network
            SisRibbonButton applyButton = new Talbenor.SIS.GisLink.Library.SisRibbonButton("Apply", new Talbenor.SIS.GisLink.Library.SisClickHandler(this.OpenApplyAvlsDataForm))
            {
                Icon = Properties.Resources.gauge_save,
                Help = "Apply AVLS road speeds",
                Description = "Apply AVLS speeds stored in a Speed database to a road network",
                AlwaysLargeImage = true,
                LargeImage = true
            };
            if (!ok) applyButton.Enabled = false;
            group.Controls.Add(applyButton);

            // Launch button
            SisRibbonLaunchButton launchButton = new SisRibbonLaunchButton(new SisClickHandler(this.LaunchButtonClick));
            launchButton.Help = "Add-In Options";
            launchButton.Icon = Properties.Resources.Setup;
            group.LaunchButton = launchButton;

            // Empty Application object for Message Boxes
            try
            {
                // Pages read Application.Current.Properties, which needs a current Application.
                // OnExplicitShutdown keeps that Application alive when a wizard window closes.
                if (Application.Current == null)
                {
                    Application a = new Application();
                    a.ShutdownMode = ShutdownMode.OnExplicitShutdown;
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, AddInName, MessageBoxButton.OK, MessageBoxImage.Hand);
            }

        }  // End of Loader()

        #region Command links from the ribbon buttons

        private void OpenLoadAvlsDataForm(object sender, SisClickArgs e)
        {
            // ShowDialog blocks until the window closes. Only then is the click's Desktop
            // disposed, so the window may use it for its whole life.
            LoadWindow lw = new LoadWindow(e.Desktop);
            lw.ShowDialog();
            e.Desktop.Dispose();
        }

        private void OpenApplyAvlsDataForm(object sender, SisClickArgs e)
        {
            ApplyWindow aw = new ApplyWindow(e.Desktop);
            aw.ShowDialog();
            e.Desktop.Dispose();
        }

        private void LaunchButtonClick(object sender, SisClickArgs e)
        {
            AddInOptionsWindow f = new AddInOptionsWindow(e.Desktop);
            f.ShowDialog();
            e.Desktop.Dispose();
        }

        #endregion

        /// <summary>
        /// Returns true only for an Ok result. Every other result, and any exception, shows a
        /// message on the default desktop and returns false.
        /// </summary>
        public static bool IsLicenced(string version)
        {
            // The licence is looked up by the feature name together with the version string built
            // in the constructor.
            Talbenor.Licencing.FeatureLicence featureLicence = new Talbenor.Licencing.FeatureLicence("SIS|AVLS", version);
            try
            {
                Talbenor.Licencing.LicCheckResultEnum result = Talbenor.Licencing.TalbenorLicChecker.IsLicensed(featureLicence, true);
                switch (result)
                {
                    case Talbenor.Licencing.LicCheckResultEnum.Ok:
                        {
                            return true;
                        }
                    case Talbenor.Licencing.LicCheckResultEnum.NotFound:
                        {
                            MessageBox.Show("Licence not found", AddInName, MessageBoxButton.OK, MessageBoxImage.Exclamation, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly);
                            return false;
                        }
                    case Talbenor.Licencing.LicCheckResultEnum.Expired:
                        {
                            MessageBox.Show("Licence has expired", AddInName, MessageBoxButton.OK, MessageBoxImage.Exclamation, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly);
                            return false;
                        }
                    case Talbenor.Licencing.LicCheckResultEnum.TrialExpired:
                        {
                            MessageBox.Show("Trial licence has expired", AddInName, MessageBoxButton.OK, MessageBoxImage.Exclamation, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly);
                            return false;
                        }
                    case Talbenor.Licencing.LicCheckResultEnum.ErrorOccurred:
                        {
                            MessageBox.Show(String.Format("Licence check returns\n{0}", featureLicence.ErrorString), AddInName, MessageBoxButton.OK, MessageBoxImage.Exclamation, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly);
                            return false;
                        }
                    default:
                        {
                            MessageBox.Show(String.Format("Response not recognised: {0}", result), AddInName, MessageBoxButton.OK, MessageBoxImage.Exclamation, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly);
                            return false;
                        }
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(String.Format("Licence check exception:\n{0}", ex.Message), AddInName, MessageBoxButton.OK, MessageBoxImage.Exclamation, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly);
                return false;
            }

        }   // End of IsLicenced

    }   // End of Loader
}
