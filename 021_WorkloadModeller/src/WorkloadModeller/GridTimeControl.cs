using System;
using System.Windows.Forms;

namespace WorkloadModeller
{
    /// <summary>
    /// Represents a calendar column control.
    /// </summary>
    public class GridTimeControl : DataGridViewColumn
    {
        /// <summary>
        /// The column uses CalendarCell as its template, so new cells are CalendarCells.
        /// </summary>
        public GridTimeControl() : base(new CalendarCell())
        {
        }

        #region public methods
        public override DataGridViewCell CellTemplate
        {
            get
            {
                return base.CellTemplate;
            }
            set
            {
                // Ensure that the cell used for the template is a CalendarCell.
                if (value != null &&
                    !value.GetType().IsAssignableFrom(typeof(CalendarCell)))
                {
                    throw new InvalidCastException("Must be a CalendarCell");
                }
                base.CellTemplate = value;
            }
        }

        #endregion
    }
}
