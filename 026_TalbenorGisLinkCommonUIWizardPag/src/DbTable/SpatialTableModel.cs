/*
 * Keeps a list of spatial table metadata and the table currently chosen from it, and tells
 * observers whenever either is replaced. Each setter stores the new value and then raises its
 * event with both the list and the selection, so a handler receives the pair as it stands after
 * the change.
 */
using Talbenor.GisLink.Common.Data.Db;
using Talbenor.GisLink.Common.Utility.Misc;
using System;
using System.Collections.Generic;

namespace Talbenor.GisLink.Common.UI.WizardPageControls.DbTable
{
    public class SpatialTableModel : IDbSpatialTableModel
    {
        #region Constructor

        #endregion Constructor

        #region Public Events
        public event EventHandler<SpatialTableModelChangeEventArgs> SelectedTable_Changed;

        public event EventHandler<SpatialTableModelChangeEventArgs> TableList_Changed;
        #endregion

        #region Public Properties

        /// <summary>
        /// List of spatial tables.
        /// </summary>
        public List<SpatialTableMetaData> TableList
        {
            set
            {
                this._tableList = value;
                // Replacing the list does not clear or check the selection, so the event can carry
                // a selection that is absent from the new list.
                this.TableList_Changed.SafeInvoke(this, new SpatialTableModelChangeEventArgs(value, this.SelectedTableData));
            }
            get
            {
                return this._tableList;
            }
        }

        /// <summary>
        /// Spatial Table Data.
        /// </summary>
        public SpatialTableMetaData SelectedTableData
        {
            set
            {
                this._selectedTable = value;
                // The selection is not checked against TableList; assigning null is stored and
                // reported like any other value.
                this.SelectedTable_Changed.SafeInvoke(this, new SpatialTableModelChangeEventArgs(this.TableList, value));
            }

            get
            {
                return _selectedTable;
            }
        }

        #endregion Public Properties

        #region Public Methods

        /// <summary>
        /// Attach a spatial table model observer.
        /// </summary>
        /// <param name="Observer">Observer.</param>
        public virtual void AttachObserver(IDbSpatialTableModelObserver Observer)
        {
            // Virtual so a derived model can extend the wiring; DbSetExtentsModel instead adds an
            // overload taking its own observer type and calls this one first.
            this.SelectedTable_Changed += Observer.OnSelectedTableChanged;
            this.TableList_Changed += Observer.OnTableListChanged;
        }
        #endregion

        #region Member Variables

        private List<SpatialTableMetaData> _tableList;
        /// <summary>
        /// Protected, so a derived class can change the selection without raising
        /// SelectedTable_Changed.
        /// </summary>
        protected SpatialTableMetaData _selectedTable;

        #endregion Member Variables
    }
}
