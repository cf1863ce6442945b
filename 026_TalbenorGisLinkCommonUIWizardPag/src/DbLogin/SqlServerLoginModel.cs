/*
 * Adds a catalog list and a selected catalog to the generic login model, with
 * "System.Data.SqlClient" as the provider. Setting the selected catalog also writes it into the
 * model's connection details, so the next test or hand-off uses that database. Each setter stores
 * its value and then raises its event.
 */
using Talbenor.GisLink.Common.Utility.Misc;
using System;
using System.Collections.Generic;

namespace Talbenor.GisLink.Common.UI.WizardPageControls.DbLogin
{
    public class SqlServerLoginModel : DbLoginModel, ISqlServerLoginModel
    {
        private List<string> m_Catalogs;
        private string m_selectedCatalog;

        public SqlServerLoginModel() : base("System.Data.SqlClient")
        {
        }


        public List<string> Catalogs
        {
            get
            {
                return this.m_Catalogs;
            }
            set
            {
                // The value is stored before the event is raised, so handlers that read Catalogs
                // see the new list.
                this.m_Catalogs = value;
                this.CatalogsUpdate.SafeInvoke(this, new CatalogsUpdateEventArgs(value));
            }
        }

        /// <summary>
        /// Only CatalogsUpdate is subscribed here. SelectedCatalogChanged has no subscriber in this
        /// method.
        /// </summary>
        public void AttachSqlServerObserver(ISqlServerLoginModelObserver observer)
        {
            this.CatalogsUpdate += observer.OnCatalogListChange;
        }

        public event EventHandler<CatalogsUpdateEventArgs> CatalogsUpdate;

        public string SelectedCatalog
        {
            get
            {
                return this.m_selectedCatalog;
            }
            set
            {
                this.m_selectedCatalog = value;
                // This writes the "initial catalog" key into the base model's connection details,
                // so the selected value, even an empty one, becomes part of the connection string.
                this.m_connectionDetails.AddToConnectionString("initial catalog", value);
                this.SelectedCatalogChanged.SafeInvoke(this, new SelectedCatalogChangeEventArgs(value));
            }
        }

        public event EventHandler<SelectedCatalogChangeEventArgs> SelectedCatalogChanged;
    }
}
