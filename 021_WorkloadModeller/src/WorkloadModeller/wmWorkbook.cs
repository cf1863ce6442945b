/*
 * Holds what is known about one workbook: its type, its file location, a model name, filter
 * settings, label texts and the last error message. The constructors set the type and path and
 * clear the error to an empty string. Most other state is read through getter-only properties,
 * while the comparison form can also be set by callers. Display text such as the type caption,
 * model name and labels comes from EmbeddedStringLoader by numeric key. The model name and label
 * getters trim a leading prefix and write the trimmed text back into their fields.
 */
namespace WorkloadModeller
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Globalization;
    using System.Text;
    using System.Windows.Forms;
    using Talbenor.SIS.GisLink;
    using Talbenor.WorkloadModeller.Database;
    using Talbenor.WorkloadModeller.UserInterface;
    using Talbenor.WorkloadModeller.Utilities;

    public partial class wmWorkbook
    {
        /// <summary>
        /// Set only by the constructors and drives the text returned by workbookTypeCaption.
        /// </summary>
        private wmWorkbookType currentWorkbookType;
        private string filePath;
        private string rawModelName;
        /// <summary>
        /// Starts as an empty string rather than null, so ErrorMessage can be read without a null
        /// check right after construction.
        /// </summary>
        private string LastError;
        private string startPoint;
        private System.Collections.Generic.List<string> BaseNames;
        private System.Collections.Generic.List<string> DistrictNames;
        private System.Collections.Generic.List<string> VehicleIds;
        private System.Collections.Generic.List<string> VehicleNames;
        private string lastSelection;
        private FormCompareWorkbooks compareForm;
        private System.Collections.Generic.List<wmWorkbook.CellLabel> recordedKeys;
        private System.Collections.Generic.List<string> columnLabels;
        private string dateRangeFilter; // filter date range
        private string spatialFilter; // filter spatial
        private string actualIncidentTypeFilter; // filter actual incident type
        private string originalIncidentTypeFilter; // filter original incident type
        private string vehicleClassFilter; // filter vehicle class
        private string stationsFilter; // filter stations 
        private string lifeRisksFilter; // filter life risks 
        private string monthFilter; // limit to month 
        private string dayFilter; // limit to day
        private string hourFilter; // limit to hour 
        private string limitValue;
        /// <summary>
        /// These label fields act as caches: the Get...Label methods may overwrite them on each
        /// call.
        /// </summary>
        private string primaryLabel;
        private string secondaryLabel;
        private string tertiaryLabel;
        private string statsLabel;
        private bool includeDetails;

        public wmWorkbook()
        {
            // NotRecognized makes workbookTypeCaption fall back to its default caption.
            this.currentWorkbookType = wmWorkbookType.NotRecognized;
            this.filePath = null;
            this.rawModelName = null;
            this.LastError = string.Empty;
            this.lastSelection = null;
            this.startPoint = null;
        }

        public wmWorkbook(wmWorkbookType wworkbookType, string fileLocation)
        {
            // Neither argument is checked, so a null fileLocation makes both fileLocation and
            // ToString return null.
            this.currentWorkbookType = wworkbookType;
            this.filePath = fileLocation;
            this.rawModelName = null;
            this.LastError = string.Empty;
            this.lastSelection = null;
            this.startPoint = null;
        }

        public wmWorkbookType workbookType
        {
            get
            {
                return this.currentWorkbookType;
            }
        }

        public string workbookTypeCaption
        {
            get
            {
                // Each of the three listed workbook types gets its own loaded caption. Any other
                // value, NotRecognized included, falls through to the default caption.
                switch (this.currentWorkbookType)
                {
                    case wmWorkbookType.AnalysisAttendanceByTargets:
                        return EmbeddedStringLoader.GetString(942303180);
                    
                    case wmWorkbookType.UtilisationByStation:
                        return EmbeddedStringLoader.GetString(942303222);

                    case wmWorkbookType.AnalysisAttendanceByCoalescedTargets:
                        return EmbeddedStringLoader.GetString(942303120);

                    default:
                        return EmbeddedStringLoader.GetString(942303052);
                }
            }
        }

        public string fileLocation
        {
            get
            {
                return this.filePath;
            }
        }

        public string modelName
        {
            get
            {
                // The null test comes first so StartsWith is never called on null. When the name
                // begins with the loaded prefix, only the text after its first six characters is
                // kept. That shorter text is stored back into rawModelName, so later reads test it
                // rather than the original. For example, a ten-character name that starts with the
                // prefix becomes its last four characters.
                if ((null != rawModelName) && (rawModelName.StartsWith(EmbeddedStringLoader.GetString(942362020))))
                {
                    rawModelName = rawModelName.Substring(6, rawModelName.Length - 6);
                }
                return this.rawModelName;
            }
        }

        /// <summary>
        /// Expected filter date range
        /// </summary>
        public string FilterDateRange
        {
            get
            {
                return dateRangeFilter;
            }
        }

        /// <summary>
        /// Expected filter life risks
        /// </summary>
        public string FilterLifeRisks
        {
            get
            {
                return lifeRisksFilter;
            }
        }

        /// <summary>
        /// Expected filter original incident type
        /// </summary>
        public string FilterOriginalIncidentType
        {
            get
            {
                return originalIncidentTypeFilter;
            }
        }

        /// <summary>
        /// Expected filter actual incident type
        /// </summary>
        public string FilterActualIncidentType
        {
            get
            {
                return actualIncidentTypeFilter;
            }
        }

        /// <summary>
        /// Expected filter spatial
        /// </summary>
        public string FilterSpatial
        {
            get
            {
                return spatialFilter;
            }
        }

        /// <summary>
        /// Expected filter stations
        /// </summary>
        public string FilterStations
        {
            get
            {
                return stationsFilter;
            }
        }

        /// <summary>
        /// Expected filter vehicle class
        /// </summary>
        public string FilterVehicleClass
        {
            get
            {
                return this.vehicleClassFilter;
            }
        }

        /// <summary>
        /// Expected filter month
        /// </summary>
        public string FilterMonth
        {
            get
            {
                return monthFilter;
            }
        }

        /// <summary>
        /// Expected filter day
        /// </summary>
        public string FilterDay
        {
            get
            {
                return dayFilter;
            }
        }

        /// <summary>
        /// Expected filter hour
        /// </summary>
        public string FilterHour
        {
            get
            {
                return hourFilter;
            }
        }

        /// <summary>
        /// Expected filter limit to
        /// </summary>
        public string LimitTo
        {
            get
            {
                return limitValue;
            }
        }

        public string ErrorMessage
        {
            get
            {
                return this.LastError;
            }
        }

        /// <summary>
        /// Holds a comparison form that the caller assigns; the workbook does not create one
        /// itself.
        /// </summary>
        public FormCompareWorkbooks UpdateForm
        {
            get
            {
                return this.compareForm;
            }
            set
            {
                this.compareForm = value;
            }
        }

        public string StartFrom
        {
            get
            {
                return this.startPoint;
            }
        }

        private string GetPrimaryLabel()
        {
            // This is a culture-aware comparison that ignores case, kana type and width. If the
            // model name matches the loaded string, that string replaces whatever primaryLabel
            // held.
            if ((null != rawModelName) && (0 == CultureInfo.CurrentCulture.CompareInfo.Compare(rawModelName, EmbeddedStringLoader.GetString(942380038), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth)))
            {
                primaryLabel = EmbeddedStringLoader.GetString(942380038);
            }

            // A null or whitespace label skips the prefix test. Otherwise a label starting with
            // the prefix loses its first seven characters. The shortened text is written back, so
            // the next call tests the shortened label.
            if ((!string.IsNullOrWhiteSpace(primaryLabel))
                && (primaryLabel.StartsWith(EmbeddedStringLoader.GetString(942406579))))
            {
                primaryLabel = primaryLabel.Substring(7, primaryLabel.Length - 7);
            }

            return primaryLabel;
        }

        private string GetSecondaryLabel()
        {
            // Applies the same model-name override as GetPrimaryLabel, here to secondaryLabel.
            if ((null != rawModelName) && (0 == CultureInfo.CurrentCulture.CompareInfo.Compare(rawModelName, EmbeddedStringLoader.GetString(942380038), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth)))
            {
                secondaryLabel = EmbeddedStringLoader.GetString(942380038);
            }

            // Applies the same seven-character trim and write-back as GetPrimaryLabel, using its
            // own prefix key.
            if ((!string.IsNullOrWhiteSpace(secondaryLabel))
                && (secondaryLabel.StartsWith(EmbeddedStringLoader.GetString(942406458))))
            {
                secondaryLabel = secondaryLabel.Substring(7, secondaryLabel.Length - 7);
            }

            return secondaryLabel;
        }

        private string GetTertiaryLabel()
        {
            // Applies the same model-name override as GetPrimaryLabel, here to tertiaryLabel.
            if ((null != rawModelName) && (0 == CultureInfo.CurrentCulture.CompareInfo.Compare(rawModelName, EmbeddedStringLoader.GetString(942380038), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth)))
            {
                tertiaryLabel = EmbeddedStringLoader.GetString(942380038);
            }

            // Applies the same seven-character trim and write-back as GetPrimaryLabel, using its
            // own prefix key.
            if ((!string.IsNullOrWhiteSpace(tertiaryLabel))
                && (tertiaryLabel.StartsWith(EmbeddedStringLoader.GetString(942392676))))
            {
                tertiaryLabel = tertiaryLabel.Substring(7, tertiaryLabel.Length - 7);
            }

            return tertiaryLabel;
        }

        private string GetStatsLabel()
        {
            // Only the model-name override applies here, because statsLabel has no prefix trim.
            if ((null != rawModelName) && (0 == CultureInfo.CurrentCulture.CompareInfo.Compare(rawModelName, EmbeddedStringLoader.GetString(942380038), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth)))
            {
                statsLabel = EmbeddedStringLoader.GetString(942380038);
            }

            return statsLabel;
        }

        public bool HasStatsColumns
        {
            get
            {
                // Stays false until something sets includeDetails, since neither constructor
                // assigns it and a bool field defaults to false.
                return includeDetails;
            }
        }

        public override string ToString()
        {
            // Returns the file path, which is null for a workbook built with the parameterless
            // constructor.
            return this.filePath;
        }
    }
}
