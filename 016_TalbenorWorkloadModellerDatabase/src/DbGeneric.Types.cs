using System;
using System.Globalization;
using System.Linq;

namespace Talbenor.WorkloadModeller.Database
{
    public abstract partial class DbGeneric
    {
        /// <summary>
        /// A value as a SQL literal: null as NULL, text quoted with its quotes doubled, numbers in
        /// the invariant culture.
        /// </summary>
        internal static string SqlValue(object value)
        {
            if (value == null)
            {
                return "NULL";
            }
            if (value is string text)
            {
                return "'" + text.Replace("'", "''") + "'";
            }
            if (value is bool flag)
            {
                return flag ? "1" : "0";
            }
            return Convert.ToString(value, CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// A date and time written by the loaders as text: quoted for SQL Server, between '#' for
        /// an Access file; NULL when empty.
        /// </summary>
        internal static string SqlDate(string value, bool sqlServerMode)
        {
            if (string.IsNullOrWhiteSpace(value))
            {
                return "NULL";
            }
            return sqlServerMode ? SqlValue(value) : "#" + value + "#";
        }

        /// <summary>
        /// A response target of an attendance rule: category, position and target in minutes.
        /// </summary>
        public class ResponseTarget
        {
            public string Category = string.Empty;
            public string ResponseCategory = string.Empty;
            public int Position;
            public double Target;
            public string TargetType = string.Empty;
            public bool IsRelative;
            public int PrecedingAbsolutePosition;
        }

        /// <summary>
        /// One hour slot of a day for the prediction views: day 0 Sunday to 6 Saturday, times as
        /// "HH:mm".
        /// </summary>
        public class HourSlot
        {
            public int DayIndex;
            public string StartTime;
            public string EndTime;

            public HourSlot(int dayIndex, string startTime, string endTime)
            {
                DayIndex = dayIndex;
                StartTime = startTime;
                EndTime = endTime;
            }
        }

        /// <summary>
        /// A unit-utilisation time slot over a materialised view.
        /// </summary>
        public class UuSlot : HourSlot
        {
            public string MaterialisedViewName;

            public UuSlot(string materialisedViewName, int dayIndex, string startTime, string endTime)
                : base(dayIndex, startTime, endTime)
            {
                MaterialisedViewName = materialisedViewName;
            }
        }

        /// <summary>
        /// A row of the Bases table as edited in the grid; every value is the grid's text.
        /// </summary>
        public class Base_Parameters
        {
            public string BaseId;
            public string BaseName;
            public string OverBorder;
            public string MaxAppliances;
            public string StaffSystem;
            public string CoverSuppliedAfterMins;
            public string SelectionOrder;
        }

        /// <summary>
        /// An incident read by the incident loader, in the column order of the Incidents table.
        /// </summary>
        public class DI_Incident
        {
            public bool SqlServerMode;
            public int IncidentNo;
            public string OriginalIncidentNumber;
            public string Start;
            public string Stop;
            public double Easting;
            public double Northing;
            public string OwningStation;
            public string IncidentTypeOriginal;
            public string IncidentTypeActual;
            public string PropertyType;
            public string LifeRiskMainType;
            public string LifeRiskSubType;
            public string LifeRiskCategory;
            public string NumRescues;
            public string NumInjuries;
            public string NumDeaths;

            public override string ToString()
            {
                return string.Join(",", new[] { SqlValue(IncidentNo), SqlValue(OriginalIncidentNumber), SqlDate(Start, SqlServerMode), SqlDate(Stop, SqlServerMode),
                    SqlValue(Easting), SqlValue(Northing), SqlValue(OwningStation), SqlValue(IncidentTypeOriginal), SqlValue(IncidentTypeActual), SqlValue(PropertyType),
                    SqlValue(LifeRiskMainType), SqlValue(LifeRiskSubType), SqlValue(LifeRiskCategory), SqlValue(NumRescues), SqlValue(NumInjuries), SqlValue(NumDeaths) });
            }
        }

        /// <summary>
        /// A callout (one vehicle sent to an incident) read by the incident loader.
        /// </summary>
        public class DI_Callout : DI_Incident
        {
            public string VehicleId;
            public string Assigned;
            public string Mobilised;
            public string InAttendance;
            public string Released;

            public override string ToString()
            {
                return string.Join(",", new[] { base.ToString(), SqlValue(VehicleId), SqlDate(Assigned, SqlServerMode), SqlDate(Mobilised, SqlServerMode),
                    SqlDate(InAttendance, SqlServerMode), SqlDate(Released, SqlServerMode) });
            }
        }

        /// <summary>
        /// The original number of an incident renumbered by the modeller.
        /// </summary>
        public class DI_OriginalIncidentNumber
        {
            public string OriginalIncidentNumber;
            public int WmIncidentNo;

            public DI_OriginalIncidentNumber(string originalIncidentNumber, int wmIncidentNo)
            {
                OriginalIncidentNumber = originalIncidentNumber;
                WmIncidentNo = wmIncidentNo;
            }
        }

        /// <summary>
        /// One vehicle's part in a modelled incident; times are OLE automation dates.
        /// </summary>
        public class MO_Parameters
        {
            public int IncidentNo;
            public string VehicleId;
            public double Assigned;
            public double Mobilised;
            public double InAttendance;
            public double Released;
            public double WaitInMinutes;
            public string LifeRiskCategory;
            public string IncidentTypeOriginal;
            public double Distance;
            public int RecordId;
            public string DualStaffedBy;
            public string RepN;

            public MO_Parameters(double assigned, double released)
            {
                Assigned = assigned;
                Released = released;
            }

            public override string ToString()
            {
                return string.Join(",", new[] { SqlValue(IncidentNo), SqlValue(VehicleId), SqlValue(Assigned), SqlValue(Mobilised), SqlValue(InAttendance), SqlValue(Released),
                    SqlValue(WaitInMinutes), SqlValue(LifeRiskCategory), SqlValue(IncidentTypeOriginal), SqlValue(Distance), SqlValue(RecordId), SqlValue(DualStaffedBy), SqlValue(RepN) });
            }
        }

        /// <summary>
        /// A resource of a model run: vehicle, class, shift and base.
        /// </summary>
        public class MR_Parameters
        {
            public string VehicleId;
            public string VehicleClass;
            public int ShiftId;
            public string BaseId;

            public override string ToString()
            {
                return string.Join(",", new[] { SqlValue(VehicleId), SqlValue(VehicleClass), SqlValue(ShiftId), SqlValue(BaseId) });
            }
        }

        /// <summary>
        /// The tables and route-cost databases a model run used, kept with its output.
        /// </summary>
        public class Turnout_Parameters
        {
            public string tblMO_table;
            public string Calculated;
            public string tblRST_table;
            public string tblSST_table;
            public string tblART_table;
            public string RouteCostDatabase;
            public string RouteCostDatabase2;

            /// <summary>
            /// Calculated is already a SQL date literal (DbFormatDateTime).
            /// </summary>
            public override string ToString()
            {
                return string.Join(",", new[] { SqlValue(tblMO_table), Calculated ?? "NULL", SqlValue(tblRST_table), SqlValue(tblSST_table), SqlValue(tblART_table),
                    SqlValue(RouteCostDatabase), SqlValue(RouteCostDatabase2) });
            }
        }

        /// <summary>
        /// One attendance of an incident tested against its response target.
        /// </summary>
        public class AttendanceResponse_Parameters
        {
            public int IncidentNo;
            public int AppliancePosition;
            public double ActualResponse;
            public string VehicleId;
            public DateTime Assigned;
            public DateTime AssignedDate;
            public DateTime AssignedTime;
            public string AssignedDayOfWeek;
            public DateTime InAttendance;
            public ResponseTarget Target = new ResponseTarget();
        }

        /// <summary>
        /// An incident's coalesced test result; Assigned is an OLE automation date.
        /// </summary>
        public class AttendanceCoalesced_Parameters
        {
            public int IncidentNo;
            public string ResponseCategory;
            public double Assigned;
            public string TestResult;
            public string IncidentTypeOriginal;
            public string LifeRiskCategory;
        }
    }
}
