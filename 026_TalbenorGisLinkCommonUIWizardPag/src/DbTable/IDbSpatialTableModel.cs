using System;
using System.Collections.Generic;
using Talbenor.GisLink.Common.Data.Db;

namespace Talbenor.GisLink.Common.UI.WizardPageControls.DbTable
{
    /// <summary>
    /// Model for the spatial-table page. Observers attach through AttachObserver and receive both
    /// change events.
    /// </summary>
    public interface IDbSpatialTableModel
    {
        /// <summary>
        /// The name of the selected table
        /// </summary>
        SpatialTableMetaData SelectedTableData { get; set; }

        /// <summary>
        /// A list of tables in the database
        /// </summary>
        List<SpatialTableMetaData> TableList { get; set; }

        /// <summary>
        /// Attaches the given view to this model
        /// </summary>
        /// <param name="Observer"> The view to attach </param>
        void AttachObserver(IDbSpatialTableModelObserver Observer);

        /// <summary>
        /// Called when the selected table changes
        /// </summary>
        event EventHandler<SpatialTableModelChangeEventArgs> SelectedTable_Changed;

        /// <summary>
        /// Called when the table list changes
        /// </summary>
        event EventHandler<SpatialTableModelChangeEventArgs> TableList_Changed;
    }
}
