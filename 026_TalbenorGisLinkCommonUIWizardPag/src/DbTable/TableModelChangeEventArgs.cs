/*
 * Event data for table model changes. It has the same shape as the spatial variant but holds
 * TableMetaData: the full list and the selected table, both stored as given.
 */
namespace Talbenor.GisLink.Common.UI.WizardPageControls.DbTable
{
    using System;
    using System.Collections.Generic;
    using Talbenor.GisLink.Common.Data.Db;

    public class TableModelChangeEventArgs : EventArgs
    {
        public List<TableMetaData> TableList;
        public TableMetaData SelectedTable;

        public TableModelChangeEventArgs(List<TableMetaData> tableList, TableMetaData selectedTable)
        {
            TableList = tableList;
            SelectedTable = selectedTable;
        }
    }
}
