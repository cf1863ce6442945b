namespace WorkloadModeller
{
    #region Using Directives
    using System.Collections.Generic;
    #endregion

    /// <summary>
    /// The vehicle class.
    /// </summary>
    public class vehicleClass
    {
        private int fPK;
        private string fName;
        private bool fIsSpecialRequest;
        private double fInAttendanceTarget;
        /// <summary>
        /// Used as 30 until a value is set.
        /// </summary>
        private double fAverageMPH = 30;
        private string fDescription;
        /// <summary>
        /// -1 until a selection order is assigned.
        /// </summary>
        private int fSelectionOrder = -1;
        private List<int> fResourcedBy;

        /// <summary>
        /// Initializes a new instance of the <see cref="vehicleClass"/> class.
        /// </summary>
        /// <param name="pk">The PK.</param>
        /// <param name="name">The name.</param>
        /// <param name="isSpecialRequest">The is special request.</param>
        public vehicleClass(int pk, string name, bool isSpecialRequest)
        {
            // The key must be stored before loadResources, which queries by ClassKey. Every
            // construction therefore reads the database.
            fPK = pk;
            fName = name;
            fIsSpecialRequest = isSpecialRequest;
            this.loadResources();
        }

        /// <summary>
        /// Loads the resources.
        /// </summary>
        private void loadResources()
        {
            // Holds column 0 of the rows returned for this class key. It is loaded only at
            // construction.
            fResourcedBy = ModellerUtilities.GetIntColumnForId(Talbenor.WorkloadModeller.Database.Select.spLoadDualStaffVehicleClass, this.ClassKey, 0);
        }

        /// <summary>
        /// Gets or sets the PK.
        /// </summary>
        /// <value>
        /// The PK.
        /// </value>
        public int ClassKey
        {
            get
            {
                return fPK;
            }

            set
            {
                // Changing the key does not reload resourcedBy.
                fPK = value;
            }
        }

        /// <summary>
        /// Gets or sets the name.
        /// </summary>
        /// <value>
        /// The name.
        /// </value>
        public string name
        {
            get
            {
                return fName;
            }

            set
            {
                fName = value;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether this instance is special request.
        /// </summary>
        /// <value>
        /// <c>true</c> if this instance is special request; otherwise, <c>false</c>.
        /// </value>
        public bool isSpecialRequest
        {
            get
            {
                return fIsSpecialRequest;
            }

            set
            {
                fIsSpecialRequest = value;
            }
        }

        /// <summary>
        /// Gets or sets the in attendance target.
        /// </summary>
        /// <value>
        /// The in attendance target.
        /// </value>
        public double inAttendanceTarget
        {
            get
            {
                return fInAttendanceTarget;
            }

            set
            {
                fInAttendanceTarget = value;
            }
        }

        /// <summary>
        /// Gets or sets the average MPH.
        /// </summary>
        /// <value>
        /// The average MPH.
        /// </value>
        public double averageMPH
        {
            get
            {
                return fAverageMPH;
            }

            set
            {
                fAverageMPH = value;
            }
        }

        /// <summary>
        /// Gets or sets the description.
        /// </summary>
        /// <value>
        /// The description.
        /// </value>
        public string description
        {
            get
            {
                // Null or whitespace reads back as an empty string, never null.
                if (string.IsNullOrWhiteSpace(fDescription))
                {
                    return string.Empty;
                }
                else
                {
                    return fDescription;
                }
            }

            set
            {
                if (string.IsNullOrWhiteSpace(value))
                {
                    fDescription = null;
                }
                else
                {
                    fDescription = value;
                }

                fDescription = value;
            }
        }

        /// <summary>
        /// Gets or sets the selection order.
        /// </summary>
        /// <value>
        /// The selection order.
        /// </value>
        public int selectionOrder
        {
            get
            {
                return fSelectionOrder;
            }

            set
            {
                fSelectionOrder = value;
            }
        }

        /// <summary>
        /// Gets the resourced by.
        /// </summary>
        /// <value>
        /// The resourced by.
        /// </value>
        public List<int> resourcedBy
        {
            get
            {
                // The live list is returned, so callers that change it also change isDualStaffed.
                return fResourcedBy;
            }
        }

        /// <summary>
        /// Gets a value indicating whether this instance is dual staffed.
        /// </summary>
        /// <value>
        /// <c>true</c> if this instance is dual staffed; otherwise, <c>false</c>.
        /// </value>
        public bool isDualStaffed
        {
            get
            {
                // True when at least one class appears in the resourcing list for this class.
                return this.fResourcedBy.Count > 0;
            }
        }
    }
}
