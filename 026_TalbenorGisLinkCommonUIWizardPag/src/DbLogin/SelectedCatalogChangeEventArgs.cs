/*
 * Event data carrying the catalog name that was just selected, which may be null or empty.
 */
using System;

namespace Talbenor.GisLink.Common.UI.WizardPageControls.DbLogin
{
    // details on the type of event
    public class SelectedCatalogChangeEventArgs : EventArgs
    {
        public string Catalog { get; set; }

        public SelectedCatalogChangeEventArgs(string selectedCatalog)
        {
            this.Catalog = selectedCatalog;
        }
    }
}
