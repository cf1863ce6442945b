/*
 * Exposes one workload filter object as string properties, so each filter can be switched and
 * configured by text, and saves it through the desktop link. Each filter has an Apply… property
 * that maps its on/off flag to "Yes" or "No". Most filters also have a second property that passes
 * their criteria text through. The properties read and write the held filter object, and
 * SetFilters or SetFiltersOff hands it to Save along with the current desktop. ToString and
 * AllFiltersAreOff both report on the same eleven flags.
 */
using System.Text;
using Talbenor.SIS.GisLink.Library;

namespace WorkloadModeller
{
    public class Filters : BatchOperation
    {
        /// <summary>
        /// Desktop passed to every Save. It is null after the parameterless constructor until
        /// setSIS supplies one.
        /// </summary>
        private Talbenor.SIS.GisLink.Library.Desktop mSis;
        /// <summary>
        /// Filter state that every property reads and writes. It is created in each constructor and
        /// never replaced, so setSIS changes only the desktop passed to Save, not the one this
        /// object was built with.
        /// </summary>
        private Talbenor.WorkloadModeller.Database.WmFilter mFilter;

        /// <summary>
        /// Leaves Operation unset and the desktop null; call setSIS before SetFilters or
        /// SetFiltersOff so that Save receives a desktop rather than null.
        /// </summary>
        public Filters()
        {
            mFilter = new Talbenor.WorkloadModeller.Database.WmFilter();
        }

        /// <summary>
        /// Sets the operation name and builds the filter object with the same desktop it will later
        /// save through.
        /// </summary>
        public Filters(Talbenor.SIS.GisLink.Library.Desktop sis)
        {
            this.Operation = "Filters";
            mSis = sis;
            mFilter = new Talbenor.WorkloadModeller.Database.WmFilter(mSis);
        }

        public override void setSIS(Talbenor.SIS.GisLink.Library.Desktop sis)
        {
            mSis = sis;
        }

        /// <summary>
        /// Saves whatever flags and criteria the properties have set on the held object, so call it
        /// after changing them.
        /// </summary>
        public void SetFilters()
        {
            mFilter.Save(mSis);
        }

        /// <summary>
        /// Turns the filters off on the held object first and saves afterwards, so what is saved is
        /// the cleared state.
        /// </summary>
        public void SetFiltersOff()
        {
            mFilter.SetAllFiltersOff();
            mFilter.Save(mSis);
        }

        /// <summary>
        /// True only when all eleven flags are false. The non-short-circuit | evaluates every flag,
        /// which gives the same result as || here.
        /// </summary>
        public bool AllFiltersAreOff
        {
            get
            {
                return !(
                    mFilter.ApplyIncidentActual |
                    mFilter.ApplyIncidentOriginal |
                    mFilter.ApplyStationOwning |
                    mFilter.ApplyVehicleType |
                    mFilter.ApplyDateOnAFter |
                    mFilter.ApplyDateBefore |
                    mFilter.ApplySpatialFilter |
                    mFilter.ApplyLifeRiskFilter |
                    mFilter.ApplyDayOfWeek |
                    mFilter.ApplyHourOfDay |
                    mFilter.ApplyMonth);
            }
        }

        /// <summary>
        /// Lists the filters that are on in a fixed order, separated by commas, and returns "None"
        /// when no flag is set; for example, Vehicle and Hour on gives "Vehicle, Hour". The order
        /// differs from the properties: "Incident Target", which reports the original flag, comes
        /// before "Incident Actual", and Month comes before Day Of Week.
        /// </summary>
        public override string ToString()
        {
            StringBuilder result = new StringBuilder();
            if (mFilter.ApplyIncidentOriginal)
            {
                result.Append("Incident Target");
            }
            if (mFilter.ApplyIncidentActual)
            {
                // A separator is added only when something has already been appended, so the text
                // never starts with a comma.
                if (result.Length > 0)
                {
                    result.Append(", ");
                }
                result.Append("Incident Actual");
            }
            if (mFilter.ApplyStationOwning)
            {
                if (result.Length > 0)
                {
                    result.Append(", ");
                }
                result.Append("Owning Station");
            }
            if (mFilter.ApplyVehicleType)
            {
                if (result.Length > 0)
                {
                    result.Append(", ");
                }
                result.Append("Vehicle");
            }
            if (mFilter.ApplyDateOnAFter)
            {
                if (result.Length > 0)
                {
                    result.Append(", ");
                }
                result.Append("Date On/After");
            }
            if (mFilter.ApplyDateBefore)
            {
                if (result.Length > 0)
                {
                    result.Append(", ");
                }
                result.Append("Date Before");
            }
            if (mFilter.ApplySpatialFilter)
            {
                if (result.Length > 0)
                {
                    result.Append(", ");
                }
                result.Append("Polygon Tool");
            }
            if (mFilter.ApplyLifeRiskFilter)
            {
                if (result.Length > 0)
                {
                    result.Append(", ");
                }
                result.Append("Life Risk");
            }
            if (mFilter.ApplyMonth)
            {
                if (result.Length > 0)
                {
                    result.Append(", ");
                }
                result.Append("Month");
            }
            if (mFilter.ApplyDayOfWeek)
            {
                if (result.Length > 0)
                {
                    result.Append(", ");
                }
                result.Append("Day Of Week");
            }
            if (mFilter.ApplyHourOfDay)
            {
                if (result.Length > 0)
                {
                    result.Append(", ");
                }
                result.Append("Hour");
            }

            if (result.Length == 0)
            {
                result.Append("None");
            }
            return result.ToString();
        }

        /// <summary>
        /// Each Apply… setter turns its flag on only for "Yes" in any case; "No", any other text,
        /// an empty string or null turns it off, since string.Compare with ignoreCase orders null
        /// before any string. Getters always return "Yes" or "No".
        /// </summary>
        public string ApplyFilterIncidentActual
        {
            get
            {
                if (mFilter.ApplyIncidentActual)
                {
                    return "Yes";
                }
                return "No";
            }
            set
            {
                mFilter.ApplyIncidentActual = (string.Compare(value, "Yes", true) == 0);
            }
        }

        /// <summary>
        /// Criteria properties pass the text straight to and from the filter object, with no
        /// checking in this class.
        /// </summary>
        public string FilterIncidentActual
        {
            get
            {
                return mFilter.IncidentActualFilter;
            }
            set
            {
                mFilter.IncidentActualFilter = value;
            }
        }

        public string ApplyFilterIncidentOriginal
        {
            get
            {
                if (mFilter.ApplyIncidentOriginal)
                {
                    return "Yes";
                }
                return "No";
            }
            set
            {
                mFilter.ApplyIncidentOriginal = (string.Compare(value, "Yes", true) == 0);
            }
        }

        public string FilterIncidentOriginal
        {
            get
            {
                return mFilter.IncidentOriginalFilter;
            }
            set
            {
                mFilter.IncidentOriginalFilter = value;
            }
        }

        public string ApplyFlterStationOwningIncident
        {
            get
            {
                if (mFilter.ApplyStationOwning)
                {
                    return "Yes";
                }
                return "No";
            }
            set
            {
                mFilter.ApplyStationOwning = (string.Compare(value, "Yes", true) == 0);
            }
        }

        public string FilterStationOwningIncident
        {
            get
            {
                return mFilter.StationOwningFilter;
            }
            set
            {
                mFilter.StationOwningFilter = value;
            }
        }

        public string ApplyFilterVehicle
        {
            get
            {
                if (mFilter.ApplyVehicleType)
                {
                    return "Yes";
                }
                return "No";
            }
            set
            {
                mFilter.ApplyVehicleType = (string.Compare(value, "Yes", true) == 0);
            }
        }

        public string FilterVehicle
        {
            get
            {
                return mFilter.VehicleTypeFilter;
            }
            set
            {
                mFilter.VehicleTypeFilter = value;
            }
        }

        public string ApplyFilterDateOnAfter
        {
            get
            {
                if (mFilter.ApplyDateOnAFter)
                {
                    return "Yes";
                }
                return "No";
            }
            set
            {
                mFilter.ApplyDateOnAFter = (string.Compare(value, "Yes", true) == 0);
            }
        }

        public string ApplyFilterDateBefore
        {
            get
            {
                if (mFilter.ApplyDateBefore)
                {
                    return "Yes";
                }
                return "No";
            }
            set
            {
                mFilter.ApplyDateBefore = (string.Compare(value, "Yes", true) == 0);
            }
        }

        public string FilterDateOnAfter
        {
            get
            {
                return mFilter.DateOnAfter;
            }
            set
            {
                mFilter.DateOnAfter = value;
            }
        }

        public string FilterDateBefore
        {
            get
            {
                return mFilter.DateBefore;
            }
            set
            {
                mFilter.DateBefore = value;
            }
        }

        /// <summary>
        /// The spatial filter has only an on/off flag here; no criteria text is exposed for it.
        /// </summary>
        public string ApplyFilterSpatial
        {
            get
            {
                if (mFilter.ApplySpatialFilter)
                {
                    return "Yes";
                }
                return "No";
            }
            set
            {
                mFilter.ApplySpatialFilter = (string.Compare(value, "Yes", true) == 0);
            }
        }

        public string ApplyFilterLifeRisk
        {
            get
            {
                if (mFilter.ApplyLifeRiskFilter)
                {
                    return "Yes";
                }
                return "No";
            }
            set
            {
                mFilter.ApplyLifeRiskFilter = (string.Compare(value, "Yes", true) == 0);
            }
        }

        public string FilterLifeRisk
        {
            get
            {
                return mFilter.LifeRiskFilter;
            }
            set
            {
                mFilter.LifeRiskFilter = value;
            }
        }

        public string ApplyFilterMonth
        {
            get
            {
                if (mFilter.ApplyMonth)
                {
                    return "Yes";
                }
                return "No";
            }
            set
            {
                mFilter.ApplyMonth = (string.Compare(value, "Yes", true) == 0);
            }
        }

        public string ApplyFilterDayOfWeek
        {
            get
            {
                if (mFilter.ApplyDayOfWeek)
                {
                    return "Yes";
                }
                return "No";
            }
            set
            {
                mFilter.ApplyDayOfWeek = (string.Compare(value, "Yes", true) == 0);
            }
        }

        public string ApplyFilterHour
        {
            get
            {
                if (mFilter.ApplyHourOfDay)
                {
                    return "Yes";
                }
                return "No";
            }
            set
            {
                mFilter.ApplyHourOfDay = (string.Compare(value, "Yes", true) == 0);
            }
        }

        /// <summary>
        /// Month and day criteria go through the filter object's MonthsAsText and DaysOfWeekAsText
        /// members on each get and set.
        /// </summary>
        public string FilterMonth
        {
            get
            {
                return mFilter.MonthsAsText;
            }
            set
            {
                mFilter.MonthsAsText = value;
            }
        }

        public string FilterDay
        {
            get
            {
                return mFilter.DaysOfWeekAsText;
            }
            set
            {
                mFilter.DaysOfWeekAsText = value;
            }
        }

        /// <summary>
        /// The hour getter and setter use different members, HourInDayText(false) and
        /// SetHoursFromText, so the text written and the text read back come from separate code.
        /// </summary>
        public string FilterHour
        {
            get
            {
                return mFilter.HourInDayText(false);
            }
            set
            {
                mFilter.SetHoursFromText(value);
            }
        }
    }
}
