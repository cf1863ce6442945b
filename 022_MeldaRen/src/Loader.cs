/*
 * Registers the add-in with the host: the constructor labels the ribbon group, adds two buttons
 * and an options launcher, and makes sure a WPF Application object exists. Each click handler
 * opens its dialog modally with the click's Desktop and disposes that Desktop once the dialog
 * closes, so a window must not keep using it afterwards.
 */
using System;
using System.Windows;

using Talbenor.SIS.GisLink.Library;

namespace MeldaRen
{
    [GisLinkProgram("Fleetline AVLS", @"{""FeatureName"":""SIS|AVLS""}")]
    public class Loader
    {
        /// <summary>
        /// Host application passed to the constructor; only its ribbon group is used here.
        /// </summary>
        private SisApplication _sisApp;

        public static string AddInName = "Fleetline AVLS";

        public static bool ShowTimings = false;

        public Loader(SisApplication SisApp)
        {
            this._sisApp = SisApp;

            SisRibbonGroup myPanel = _sisApp.RibbonGroup;
            myPanel.Text = "Fleetline AVLS";

            SisRibbonButton btnLoad = new SisRibbonButton("Create Overlay", new SisClickHandler(LoadApp))
            {
                Icon = IconResources.GetIcon03(),
                Help = "Jordan",
                Description = "Create the AVLS Overlay Extent and Labelling files.",
                AlwaysLargeImage = true,
                LargeImage = true
            };

            myPanel.Controls.Add(btnLoad);

            SisRibbonButton btnApply = new SisRibbonButton("Apply Labels", new SisClickHandler(ApplyApp))
            {
                Icon = IconResources.GetIcon04(),
                Help = "Apply",
                Description = "Apply AVLS data to a Speed overlay",
                AlwaysLargeImage = true,
                LargeImage = true
            };

            myPanel.Controls.Add(btnApply);

            SisRibbonLaunchButton options = new SisRibbonLaunchButton(OptionsApp)
            {
                Help = "Options",
                Icon = IconResources.GetIcon05()
            };
            myPanel.LaunchButton = options;

            // The wizard pages read shared values from Application.Current.Properties, so an
            // Application object must exist. OnExplicitShutdown stops it shutting down when the
            // first dialog closes, because WPF allows only one Application per AppDomain and
            // another could not be created later.
            try
            {
                if (Application.Current == null)
                {
                    Application app = new Application();
                    app.ShutdownMode = ShutdownMode.OnExplicitShutdown;
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, AddInName, MessageBoxButton.OK, MessageBoxImage.Hand);
            }
        }

        private void LoadApp(object sender, SisClickArgs e)
        {
            // ShowDialog blocks until the window closes, so the Dispose below runs only after the
            // dialog is finished.
            LoadWindow dlg = new LoadWindow(e.Desktop);
            dlg.ShowDialog();
            e.Desktop.Dispose();
        }

        private void ApplyApp(object sender, SisClickArgs e)
        {
            ApplyWindow dlg = new ApplyWindow(e.Desktop);
            dlg.ShowDialog();
            e.Desktop.Dispose();
        }

        private void OptionsApp(object sender, SisClickArgs e)
        {
            AddInOptionsWindow dlg = new AddInOptionsWindow(e.Desktop);
            dlg.ShowDialog();
            e.Desktop.Dispose();
        }
    }
}
