/*
 * Extends the database login model with a catalog list and a selected catalog, events for changes
 * to each, and registration of a catalog observer.
 */
using System;
using System.Collections.Generic;

namespace Talbenor.GisLink.Common.UI.WizardPageControls.DbLogin
{
    public interface ISqlServerLoginModel : IDbLoginModel
    {
        List<string> Catalogs { get; set; }
        void AttachSqlServerObserver(ISqlServerLoginModelObserver observer);
        string SelectedCatalog { get; set; }
        event EventHandler<CatalogsUpdateEventArgs> CatalogsUpdate;
        event EventHandler<SelectedCatalogChangeEventArgs> SelectedCatalogChanged;
    }
}
