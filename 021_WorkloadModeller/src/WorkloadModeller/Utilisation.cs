using System.Text;
using Talbenor.WorkloadModeller.Utilities;

namespace WorkloadModeller
{
    public class Utilisation : BatchOperation
    {
        #region "Constructors"
        public Utilisation() { }

        /// <summary>
        /// Unlike the other jobs, this one has no modelling options, so setSIS and SetOptions touch
        /// only this object's own settings.
        /// </summary>
        public Utilisation(Talbenor.SIS.GisLink.Library.Desktop sis, string modelName, string outputFile)
        {
            Operation = EmbeddedStringLoader.GetString(942369822);

            _sis = sis;
            _modelName = modelName;
            _outputFile = outputFile;

            // Each setting has its own default; only the day of interest defaults to empty.
            _calculation = DesktopBridge.GetProfileString(sis, EmbeddedStringLoader.GetString(942355057), EmbeddedStringLoader.GetString(942354993));
            _granularity = DesktopBridge.GetProfileString(sis, EmbeddedStringLoader.GetString(942355399), EmbeddedStringLoader.GetString(942355335));
            _graphCalculation = DesktopBridge.GetProfileString(sis, EmbeddedStringLoader.GetString(942355336), EmbeddedStringLoader.GetString(942355285));
            _safetyMargin = DesktopBridge.GetProfileString(sis, EmbeddedStringLoader.GetString(942355300), EmbeddedStringLoader.GetString(942361735));
            _createOverlay = DesktopBridge.GetProfileString(sis, EmbeddedStringLoader.GetString(942355237), EmbeddedStringLoader.GetString(942360668));
            _vehicleInfo = DesktopBridge.GetProfileString(sis, EmbeddedStringLoader.GetString(942355687), EmbeddedStringLoader.GetString(942360668));
            _dayOfInterest = DesktopBridge.GetProfileString(sis, EmbeddedStringLoader.GetString(942355623), string.Empty);
            _includeNotMobilised = DesktopBridge.GetProfileString(sis, EmbeddedStringLoader.GetString(942355553), EmbeddedStringLoader.GetString(942360668));

        }

        public override void setSIS(Talbenor.SIS.GisLink.Library.Desktop sis)
        {
            _sis = sis;
        }


        public void SetOptions()
        {
            // The model name and output file share profile keys with the prediction and turnout
            // jobs.
            DesktopBridge.SetProfileString(_sis, EmbeddedStringLoader.GetString(942361706), _modelName);
            DesktopBridge.SetProfileString(_sis, EmbeddedStringLoader.GetString(942361639), _outputFile);
            DesktopBridge.SetProfileString(_sis, EmbeddedStringLoader.GetString(942355057), _calculation);
            DesktopBridge.SetProfileString(_sis, EmbeddedStringLoader.GetString(942355399), _granularity);
            DesktopBridge.SetProfileString(_sis, EmbeddedStringLoader.GetString(942355336), _graphCalculation);
            DesktopBridge.SetProfileString(_sis, EmbeddedStringLoader.GetString(942355300), _safetyMargin);
            DesktopBridge.SetProfileString(_sis, EmbeddedStringLoader.GetString(942355237), _createOverlay);
            DesktopBridge.SetProfileString(_sis, EmbeddedStringLoader.GetString(942355687), _vehicleInfo);
            DesktopBridge.SetProfileString(_sis, EmbeddedStringLoader.GetString(942355623), _dayOfInterest);
            DesktopBridge.SetProfileString(_sis, EmbeddedStringLoader.GetString(942355553), _includeNotMobilised);
        }
        
        #endregion


        #region "Properties"

        /// <summary>
        /// Sets and returns the output file name
        /// </summary>
        /// <value> The File's name.</value>
        /// <returns>String</returns> 
        public string OutputFile { get { return _outputFile; } set { _outputFile = value; } }

        /// <summary>
        /// Sets and returns the name of the model from which to obtain the utilisation
        /// </summary>
        /// <value> The model's name.</value>
        /// <returns>String</returns> 
        public string ModelName { get { return _modelName; } set { _modelName = value; } }

        /// <summary>
        /// Sets and returns the method of calculation
        /// </summary>
        /// <value> Available options.</value>
        /// <returns>String</returns> 
        public string Calculation { get { return _calculation; } set { _calculation = value; } }

        /// <summary>
        /// Sets and returns the monitoring output window time granularity e.g seconds.
        /// </summary>
        ///  <returns>String</returns> 
        public string Granularity { get { return _granularity; } set { _granularity = value; } }

        /// <summary>
        /// Sets and returns the day integrals method.
        /// </summary>
        ///  <returns>String</returns> 
        public string GraphCalculation { get { return _graphCalculation; } set { _graphCalculation = value; } }

        /// <summary>
        /// Sets and returns the calculation mobilising is marginalised within.
        /// </summary>
        ///  <returns>String</returns> 
        public string SafetyMargin { get { return _safetyMargin; } set { _safetyMargin = value; } }

        /// <summary>
        /// Sets and returns whether or not an overlay of results is created
        /// </summary>
        ///  <returns>String</returns> 
        public string CreateOverlay { get { return _createOverlay; } set { _createOverlay = value; } }

        /// <summary>
        /// Sets and returns whether or not vehicle info is to be analysed
        /// </summary>
        ///  <returns>String</returns> 
        public string VehicleInfo { get { return _vehicleInfo; } set { _vehicleInfo = value; } }

        /// <summary>
        /// Sets and returns the day to analyse (if Day Integrals is enabled)
        /// </summary>
        ///  <returns>String</returns> 
        public string DayOfInterest { get { return _dayOfInterest; } set { _dayOfInterest = value; } }

        /// <summary>
        /// Sets and returns the whether or not not mobilised resources are to be included in the analysis.
        /// </summary>
        ///  <returns>String</returns> 
        public string IncludeNotMobilised { get { return _includeNotMobilised; } set { _includeNotMobilised = value; } }
        #endregion

        #region "Methods"
        /// <summary>
        /// Returns the name of the prediction
        /// </summary>
        /// <returns>string</returns>
        public override string ToString()
        {
            StringBuilder sb = new StringBuilder();
            // The calculation is upper-cased once, then tested by prefix. The first matching
            // prefix wins, so keep more specific prefixes earlier. An unmatched value adds no
            // label, and a null calculation throws here.
            string strCalculation = _calculation.ToUpper();
            if (strCalculation.StartsWith(EmbeddedStringLoader.GetString(942355497))) { sb.Append(EmbeddedStringLoader.GetString(942355506)); }
            else if (strCalculation.StartsWith(EmbeddedStringLoader.GetString(942362073))) { sb.Append(EmbeddedStringLoader.GetString(942355913)); }
            else if (strCalculation.StartsWith(EmbeddedStringLoader.GetString(942355936))) { sb.Append(EmbeddedStringLoader.GetString(942355945)); }

            // The model name and output file name are appended after any label.
            sb.AppendFormat(EmbeddedStringLoader.GetString(942361972), _modelName, 
                Common.GetFileNameFromFullPath(_outputFile));
            return sb.ToString();
        }
        #endregion
        #region "Member variables"

        private Talbenor.SIS.GisLink.Library.Desktop _sis;

        private string _outputFile = string.Empty;
        private string _modelName = string.Empty;
        private string _calculation = string.Empty;
        private string _granularity = string.Empty;
        private string _graphCalculation = string.Empty;
        private string _safetyMargin = string.Empty;
        private string _createOverlay = string.Empty;
        private string _vehicleInfo = string.Empty;
        private string _dayOfInterest = string.Empty;
        private string _includeNotMobilised = string.Empty;
        #endregion
        }
}
