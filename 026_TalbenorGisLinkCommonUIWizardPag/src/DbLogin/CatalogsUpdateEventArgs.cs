/*
 * Event data carrying the new catalog list. The list is null when the catalogs are cleared.
 */
using System;
using System.Collections.Generic;

namespace Talbenor.GisLink.Common.UI.WizardPageControls.DbLogin
{
    // details on the type of event
    public class CatalogsUpdateEventArgs : EventArgs
    {
        public List<string> Catalogs;

        public CatalogsUpdateEventArgs(List<string> catalogs)
        {
            this.Catalogs = catalogs;
        }
    }
}
