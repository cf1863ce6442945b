/*
 * Event data for spatial table model changes: the full table list and the selected table, stored
 * as given. On this page, OnTableListChanged binds TableList and OnSelectedTableChanged displays
 * SelectedTable.
 */
namespace Talbenor.GisLink.Common.UI.WizardPageControls.DbTable
{
    using System;
    using System.Collections.Generic;
    using Talbenor.GisLink.Common.Data.Db;

    public class SpatialTableModelChangeEventArgs : EventArgs
    {
        public List<SpatialTableMetaData> TableList;
        public SpatialTableMetaData SelectedTable;

        public SpatialTableModelChangeEventArgs(List<SpatialTableMetaData> tableList, SpatialTableMetaData selectedTable)
        {
            TableList = tableList;
            SelectedTable = selectedTable;
        }
    }
}
