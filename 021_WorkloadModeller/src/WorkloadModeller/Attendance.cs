/*
 * Holds the options for one attendance-analysis batch entry as raw text, and moves them between
 * the desktop profile and a serializable BatchOperation. The Desktop constructor reads every
 * option from the profile, each with a default, and picks the workbook type from the calculation
 * and coalescence options. SetOptions writes the same keys back, adds the model name and output
 * path, and then sets the shared ModellerUtilities.SpareCounter and ScratchText. ToString builds a
 * one-line description. An instance made by the parameterless constructor or by deserialization
 * has no desktop until setSIS is called, and SetOptions needs one.
 */
using System;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Data;
using System.Windows.Forms;
using Talbenor.SIS.GisLink;
using Talbenor.WorkloadModeller.Database;
using Talbenor.WorkloadModeller.Utilities;

namespace WorkloadModeller
{
    /// <summary>
    /// BatchOperation lists this type in XmlInclude, so entries stored in ClassBatch.Models
    /// serialize as Attendance. XmlSerializer writes the public read/write properties below, not
    /// these private fields.
    /// </summary>
    public class Attendance : BatchOperation
    {
        /// <summary>
        /// This is private and has no property, so it is not serialized and stays null after
        /// deserialization until setSIS assigns it. SetOptions passes it to every profile write.
        /// </summary>
        private Talbenor.SIS.GisLink.Library.Desktop _sis;
        private string _modelName = string.Empty; //Model to run
        private string _calculationOption = string.Empty; //Calculate analysis
        private string _createOverlay = string.Empty; //Create overlay with results
        private string _analyseBrigade = string.Empty; //Analyse brigades
        private string _analyseStation = string.Empty; //Analyse stations
        private string _analyseVehicleClass = string.Empty; //Analyse vehicle classes
        private string _analysisAppliance = string.Empty; //Analyse appliance types
        private string _createOverlayKDE = string.Empty; //Create KDE overlay
        /// <summary>
        /// This option is kept as raw profile text like the others. Only the calculation and
        /// coalescence options are interpreted in this class; the rest are read and written back
        /// unchanged.
        /// </summary>
        private string _kdeOverlayCalcFail = string.Empty;
        private string _analysisCoalesce = string.Empty; //Apply attendance coalescence calculation
        private string _analysisCoalesceStart = string.Empty; //Coalescence start point
        private string _analysisIgnoreLag = string.Empty;
        /// <summary>
        /// Stored as text and never parsed here, so a non-numeric hour count goes back to the
        /// profile as it came.
        /// </summary>
        private string _analysisIgnoreLagHours = string.Empty;
        private string _filepath = string.Empty; //Output file
        private string _analyseDistrict = string.Empty; //Analyse by district
        private string _districtGroundOverlay = string.Empty;//Ground overlay id for district analysis
        private string _districtGroundProperty = string.Empty;//Ground overlay Property field name for district analysis
        private string _respondLimit = string.Empty;//Exceeds attendance time limit
        private string _respondLimitic = string.Empty;
        private string _respondLimitNumber = string.Empty;//Attendance time  

        /// <summary>
        /// XmlSerializer needs this constructor. It leaves every option empty, Operation empty and
        /// _sis null, so the values come from the serialized properties rather than the profile.
        /// </summary>
        public Attendance()
        { }

        public Attendance(Talbenor.SIS.GisLink.Library.Desktop sis, string modelName, string outputFile)
        {
            // Operation is set only by this constructor, so deserialized entries rely on the
            // serialized Operation property.
            Operation = EmbeddedStringLoader.GetString(942360768);

            _sis = sis;

            // The model name and output path come from the caller, not the profile, although
            // SetOptions later writes both back to it.
            _modelName = modelName;
            _filepath = outputFile;

            // Each option is read under its own profile key with a fallback default. SetOptions
            // writes under the same key ids, so a read followed by SetOptions round-trips the
            // values. Many on/off options share one default string.
            _calculationOption = DesktopBridge.GetProfileString(sis, EmbeddedStringLoader.GetString(942360785), EmbeddedStringLoader.GetString(942360714));
            _createOverlay = DesktopBridge.GetProfileString(sis, EmbeddedStringLoader.GetString(942360729), EmbeddedStringLoader.GetString(942360668));
            _analyseBrigade = DesktopBridge.GetProfileString(sis, EmbeddedStringLoader.GetString(942360677), EmbeddedStringLoader.GetString(942360601));
            _analyseStation = DesktopBridge.GetProfileString(sis, EmbeddedStringLoader.GetString(942360611), EmbeddedStringLoader.GetString(942360668));
            _analyseVehicleClass = DesktopBridge.GetProfileString(sis, EmbeddedStringLoader.GetString(942361063), EmbeddedStringLoader.GetString(942360668));
            _analysisAppliance = DesktopBridge.GetProfileString(sis, EmbeddedStringLoader.GetString(942360992), EmbeddedStringLoader.GetString(942360668));
            _createOverlayKDE = DesktopBridge.GetProfileString(sis, EmbeddedStringLoader.GetString(942360934), EmbeddedStringLoader.GetString(942360668));
            _kdeOverlayCalcFail = DesktopBridge.GetProfileString(sis, EmbeddedStringLoader.GetString(942360868), EmbeddedStringLoader.GetString(942360668));
            _analysisCoalesce = DesktopBridge.GetProfileString(sis, EmbeddedStringLoader.GetString(942361318), EmbeddedStringLoader.GetString(942360668));
            _analysisCoalesceStart = DesktopBridge.GetProfileString(sis, EmbeddedStringLoader.GetString(942361244), EmbeddedStringLoader.GetString(942361175));
            _analysisIgnoreLag = DesktopBridge.GetProfileString(sis, EmbeddedStringLoader.GetString(942361190), EmbeddedStringLoader.GetString(942360668));
            _analysisIgnoreLagHours = DesktopBridge.GetProfileString(sis, EmbeddedStringLoader.GetString(942361099), EmbeddedStringLoader.GetString(942361541));
            _analyseDistrict = DesktopBridge.GetProfileString(sis, EmbeddedStringLoader.GetString(942361549), EmbeddedStringLoader.GetString(942360668));
            // These two have an empty default, so with no profile entry the district overlay and
            // property name stay empty.
            _districtGroundOverlay = DesktopBridge.GetProfileString(sis, EmbeddedStringLoader.GetString(942361474), String.Empty);
            _districtGroundProperty = DesktopBridge.GetProfileString(sis, EmbeddedStringLoader.GetString(942361415), String.Empty);
            _respondLimit = DesktopBridge.GetProfileString(sis, EmbeddedStringLoader.GetString(942361349), EmbeddedStringLoader.GetString(942360668));
            _respondLimitic = DesktopBridge.GetProfileString(sis, EmbeddedStringLoader.GetString(942361401), EmbeddedStringLoader.GetString(942361735));
            _respondLimitNumber = DesktopBridge.GetProfileString(sis, EmbeddedStringLoader.GetString(942361743), EmbeddedStringLoader.GetString(942361672));

            // SetOptions and ToString recognise three calculation prefixes, but only two of them
            // set a workbook type here. Any other calculation option leaves the type at the enum's
            // default value held by BatchOperation.
            string calculationOptionUpper = _calculationOption.ToUpper();
            if (calculationOptionUpper.StartsWith(EmbeddedStringLoader.GetString(942361680))
            | calculationOptionUpper.StartsWith(EmbeddedStringLoader.GetString(942361689)))
            {
                // Within those two calculation options, the coalescence option chooses between the
                // coalesced-targets and plain-targets workbook. It is upper-cased before its
                // prefix test, just as the calculation option is.
                if (_analysisCoalesce.ToUpper().StartsWith(EmbeddedStringLoader.GetString(942361698)))
                {
                    setWorkbookType(wmWorkbookType.AnalysisAttendanceByCoalescedTargets);
                }
                else
                {
                    setWorkbookType(wmWorkbookType.AnalysisAttendanceByTargets);
                }
            }
        }

        /// <summary>
        /// Restores the desktop after deserialization, or replaces it. Nothing else changes, so
        /// options loaded from XML are kept.
        /// </summary>
        public override void setSIS(Talbenor.SIS.GisLink.Library.Desktop sis)
        {
            _sis = sis;
        }

        /// <summary>
        /// Writes every option back to the profile through _sis, so _sis must be set first. This
        /// includes the model name and output path, which go under keys the constructor never
        /// reads. Afterwards it updates shared ModellerUtilities values.
        /// </summary>
        public void SetOptions()
        {
            
            DesktopBridge.SetProfileString(_sis, EmbeddedStringLoader.GetString(942361706), _modelName);
            DesktopBridge.SetProfileString(_sis, EmbeddedStringLoader.GetString(942361639), _filepath);
            DesktopBridge.SetProfileString(_sis, EmbeddedStringLoader.GetString(942360785), _calculationOption);
            DesktopBridge.SetProfileString(_sis, EmbeddedStringLoader.GetString(942360729), _createOverlay);
            DesktopBridge.SetProfileString(_sis, EmbeddedStringLoader.GetString(942360677), _analyseBrigade);
            DesktopBridge.SetProfileString(_sis, EmbeddedStringLoader.GetString(942360611), _analyseStation);
            DesktopBridge.SetProfileString(_sis, EmbeddedStringLoader.GetString(942361063), _analyseVehicleClass);
            DesktopBridge.SetProfileString(_sis, EmbeddedStringLoader.GetString(942360992), _analysisAppliance);
            DesktopBridge.SetProfileString(_sis, EmbeddedStringLoader.GetString(942360934), _createOverlayKDE);
            DesktopBridge.SetProfileString(_sis, EmbeddedStringLoader.GetString(942360868), _kdeOverlayCalcFail);
            DesktopBridge.SetProfileString(_sis, EmbeddedStringLoader.GetString(942361318), _analysisCoalesce);
            DesktopBridge.SetProfileString(_sis, EmbeddedStringLoader.GetString(942361244), _analysisCoalesceStart);
            DesktopBridge.SetProfileString(_sis, EmbeddedStringLoader.GetString(942361190), _analysisIgnoreLag);
            DesktopBridge.SetProfileString(_sis, EmbeddedStringLoader.GetString(942361099), _analysisIgnoreLagHours);
            DesktopBridge.SetProfileString(_sis, EmbeddedStringLoader.GetString(942361549), _analyseDistrict);
            DesktopBridge.SetProfileString(_sis, EmbeddedStringLoader.GetString(942361474), _districtGroundOverlay);
            DesktopBridge.SetProfileString(_sis, EmbeddedStringLoader.GetString(942361415), _districtGroundProperty);
            DesktopBridge.SetProfileString(_sis, EmbeddedStringLoader.GetString(942361349), _respondLimit);
            DesktopBridge.SetProfileString(_sis, EmbeddedStringLoader.GetString(942361401), _respondLimitic);
            DesktopBridge.SetProfileString(_sis, EmbeddedStringLoader.GetString(942361743), _respondLimitNumber);

            // The prefixes are tested in the same order as in ToString, so both pick the same
            // branch for a given option. The first matching prefix wins, and an option that
            // matches none leaves SpareCounter as it was.
            string calculationOptionUpper = _calculationOption.ToUpper();
             if (calculationOptionUpper.StartsWith(EmbeddedStringLoader.GetString(942362073)))
             {
                 ModellerUtilities.SpareCounter = 3;
             }
             else if (calculationOptionUpper.StartsWith(EmbeddedStringLoader.GetString(942361680)))
             {
                 ModellerUtilities.SpareCounter = 5;
             }
             else if (calculationOptionUpper.StartsWith(EmbeddedStringLoader.GetString(942361689)))
             {
                 ModellerUtilities.SpareCounter = 4;
             }
            
            // The comparison uses the current culture and ignores case, kana type and width. A
            // match sets a fixed ScratchText; otherwise ScratchText is a loaded prefix followed by
            // the model name in its original case.
            if (CultureInfo.CurrentCulture.CompareInfo.Compare(_modelName.ToUpper(), EmbeddedStringLoader.GetString(942362082), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
            {
                ModellerUtilities.ScratchText = EmbeddedStringLoader.GetString(942362110);
            }
            else
            {
                ModellerUtilities.ScratchText = EmbeddedStringLoader.GetString(942362020) + _modelName.ToString();
            }
        }

        /// <summary>
        /// The description starts with a calculation-specific phrase when the option matches one of
        /// the three prefixes, and with nothing otherwise. A loaded format string then appends the
        /// model name and what Common.GetFileNameFromFullPath returns for the output path.
        /// </summary>
        public override string ToString()
        {
            System.Text.StringBuilder sbDescription = new System.Text.StringBuilder();
            string calculationOptionUpper = _calculationOption.ToUpper();
            if (calculationOptionUpper.StartsWith(EmbeddedStringLoader.GetString(942362073)))
            {
                sbDescription.Append(EmbeddedStringLoader.GetString(942362025));
            }
            else if (calculationOptionUpper.StartsWith(EmbeddedStringLoader.GetString(942361680)))
            {
                sbDescription.Append(EmbeddedStringLoader.GetString(942362042));
            }
            else if (calculationOptionUpper.StartsWith(EmbeddedStringLoader.GetString(942361689)))
            {
                sbDescription.Append(EmbeddedStringLoader.GetString(942361951));
            }

            sbDescription.AppendFormat(EmbeddedStringLoader.GetString(942361972), _modelName, Common.GetFileNameFromFullPath(_filepath));

            return sbDescription.ToString();
        }

        #region GenPub
        /// <summary>
        /// XmlSerializer saves these properties under their own names. Renaming one changes the
        /// saved element name, and values saved under the old name are then no longer loaded into
        /// it.
        /// </summary>
        public string AttendanceCalculation
        {
            get { return _calculationOption; }
            set { _calculationOption = value; }
        }

        public string AttendanceCreateOverlay
        {
            get { return _createOverlay; }
            set { _createOverlay = value; }
        }

        public string AttendanceAnalyseBrigade
        {
            get { return _analyseBrigade; }
            set { _analyseBrigade = value; }
        }

        public string AttendanceAnalyseStation
        {
            get { return _analyseStation; }
            set { _analyseStation = value; }
        }

        public string AttendanceAnalyseVehicleClass
        {
            get { return _analyseVehicleClass; }
            set { _analyseVehicleClass = value; }
        }

        public string AttendanceAnalyseAppliance
        {
            get { return _analysisAppliance; }
            set { _analysisAppliance = value; }
        }

        public string AttendanceCreateOverlayKde
        {
            get { return _createOverlayKDE; }
            set { _createOverlayKDE = value; }
        }

        /// <summary>
        /// The property name differs from its field _kdeOverlayCalcFail, and the property name is
        /// the one that appears in serialized output.
        /// </summary>
        public string AttendanceCreateOverlayKdeFail
        {
            get { return _kdeOverlayCalcFail; }
            set { _kdeOverlayCalcFail = value; }
        }

        public string AttendanceCoalesce
        {
            get { return _analysisCoalesce; }
            set { _analysisCoalesce = value; }
        }

        public string AttendanceCoalesceStart
        {
            get { return _analysisCoalesceStart; }
            set { _analysisCoalesceStart = value; }
        }

        public string AttendanceIgnoreLag
        {
            get { return _analysisIgnoreLag; }
            set { _analysisIgnoreLag = value; }
        }

        public string AttendanceIgnoreLagHours
        {
            get { return _analysisIgnoreLagHours; }
            set { _analysisIgnoreLagHours = value; }
        }

        /// <summary>
        /// SetOptions writes this value to the profile, and ToString shortens it to a file name.
        /// </summary>
        public string OutputFile
        {
            get { return _filepath; }
            set { _filepath = value; }
        }

        public string AttendanceAnalyseDistrict
        {
            get { return _analyseDistrict; }
            set { _analyseDistrict = value; }
        }

        public string AttendanceAnalyseDistrictOverlay
        {
            get { return _districtGroundOverlay; }
            set { _districtGroundOverlay = value; }
        }

        public string AttendanceAnalyseDistrictProperty
        {
            get { return _districtGroundProperty; }
            set { _districtGroundProperty = value; }
        }

        public string AttendanceLimit
        {
            get { return _respondLimit; }
            set { _respondLimit = value; }
        }

        public string AttendanceLimitMoreOrLess
        {
            get { return _respondLimitic; }
            set { _respondLimitic = value; }
        }

        public string AttendanceLimitNumber
        {
            get { return _respondLimitNumber; }
            set { _respondLimitNumber = value; }
        }

        /// <summary>
        /// ModelName feeds both ToString and the ScratchText choice in SetOptions, so changing it
        /// after construction changes both.
        /// </summary>
        public string ModelName
        {
            get { return _modelName; }
            set { _modelName = value; }
        }


        #endregion
    }

}
