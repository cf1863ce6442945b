/*
 * Adds two commands to the host's ribbon group, one for a single run and one for a batch run, and
 * each opens its own modal form once a licence check passes. The constructor checks the licence
 * once by trying to take over the desktop, and both buttons are enabled from that result. Each
 * click then checks again through CheckAuthorisation, which reads a string from the click's
 * desktop and disposes that desktop.
 */
using Talbenor.SIS.GisLink.Library;
using Gazetteer;
using System;
using System.Data;
using System.Drawing;
using System.Windows.Forms;

namespace Talbenor.RoutesToSchool
{
    /// <summary>
    /// The attribute gives the host a display name and a JSON string that holds the feature name.
    /// </summary>
    [GisLinkProgram("Routes To School",
        "{\"FeatureName\":\"SIS|GL|Routes2School\"}")]
    public class Loader
    {
        private const string Description = "Routes To School";

        private SisApplication _sis;
        private ClassAddressPoint _selectedPoint;
        /// <summary>
        /// These three fields are static, so every Loader instance shares one value of each, and
        /// each starts as null.
        /// </summary>
        public static Gazetteer.Gazetteer AddressGaz = null;
        public static DataTable AddressResults = null;
        public static GazetteerField AddressField = null;
        public Loader(SisApplication sisApp)
        {
            _sis = sisApp;

            // The flag starts true and becomes false only if TakeoverDesktop throws. The desktop
            // is disposed at once because only whether the call succeeds matters.
            bool hasLicense = true;
            try
            {
                _sis.TakeoverDesktop().Dispose();
            }
            catch
            {
                hasLicense = false;
            }

            // Fill the Routes2School ribbon group with its commands.
            SisRibbonGroup grpRoutes2School = _sis.RibbonGroup;
            grpRoutes2School.Text = Description;

            // Enabled shows only the constructor's licence result, so the click handler checks the
            // licence again every time.
            SisRibbonButton btnRoutesToSchool = new SisRibbonButton(@"Commands.Routes2School.Single",
               new SisClickHandler(OnCommandSingleClick))
            {
                Icon = Images.GetIconPrimary(),
                AlwaysLargeImage = true,
                LargeImage = true,
                Help = @"Commands.Routes2School.Single",
                Description = @"Commands.Routes2School.Single_Description",
                MinSelection = 0,
                MaxSelection = -1,
                Enabled = hasLicense
            };
            grpRoutes2School.Controls.Add(btnRoutesToSchool);

            SisRibbonButton btnRoutesBatch = new SisRibbonButton(@"Commands.Routes2School.Batch",
               new SisClickHandler(OnCommandBatchClick))
            {
                Icon = Images.GetIconSecondary(),
                AlwaysLargeImage = true,
                LargeImage = true,
                Help = @"Commands.Routes2School.Batch",
                Description = @"Commands.Routes2School.Batch_Description",
                MinSelection = 0,
                MaxSelection = -1,
                Enabled = hasLicense
            };
            grpRoutes2School.Controls.Add(btnRoutesBatch);
        }

        public SisApplication SIS
        {
            get
            {
                return _sis;
            }
            set
            {
                _sis = value;
            }
        }

        public ClassAddressPoint SelectedPoint
        {
            get
            {
                return _selectedPoint;
            }

            set
            {
                _selectedPoint = value;
            }
        }

        private void OnCommandSingleClick(object source, SisClickArgs e)
        {
            // A failed check returns before any form opens, and CheckAuthorisation has already
            // shown the message.
            if (!CheckAuthorisation(e.Desktop))
            {
                return;
            }

            // ShowDialog blocks until the form closes, and the form receives this Loader.
            new FormSingle(this) { StartPosition = FormStartPosition.CenterScreen }.ShowDialog();
        }

        private void OnCommandBatchClick(object source, SisClickArgs e)
        {
            if (!CheckAuthorisation(e.Desktop))
            {
                return;
            }
            new FormBatch(this) { StartPosition = FormStartPosition.CenterScreen }.ShowDialog();
        }

        private Boolean CheckAuthorisation(Talbenor.SIS.GisLink.Library.Desktop desktop)
        {
            // The licence holds only on an exact, case-sensitive match with "Route Analysis".
            bool hasLicense = desktop.GetStr(4, 0, StringTable.GetString(931822592)) == @"Route Analysis";
            if (!hasLicense)
            {
                desktop.ShowUI(@"Main.DialogCaption.TalbenorRoutingTools", "DialogMesage.MissingLicense");
            }

            // The desktop is disposed on both paths, so callers must not use e.Desktop after this
            // call.
            desktop.Dispose();
            return hasLicense;
        }
    }
}
