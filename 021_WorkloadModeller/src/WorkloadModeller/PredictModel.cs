namespace WorkloadModeller
{
    using System;
    using System.Globalization;
    using Talbenor.WorkloadModeller.Utilities;
    using Database = Talbenor.WorkloadModeller.Database;


	public class PredictModel : BatchOperation
	{

        #region "Constructors"

        public PredictModel() { }



        public PredictModel( Talbenor.SIS.GisLink.Library.Desktop sis, string calloutCbItem, string applianceSetCbItem, string stationSetCbItem, string outputFile)
        {
            Operation = EmbeddedStringLoader.GetString(942369914);
            // Each base name must be at least 7 characters long, because SetOptions and ToString
            // take the last 7 characters and would throw otherwise.
            _applianceSet = AppUtilities.GetTableBaseName(applianceSetCbItem, Database.TableType.Appliance);
            _calloutSet = AppUtilities.GetTableBaseName(calloutCbItem, Database.TableType.Callout);
            _stationSet = AppUtilities.GetTableBaseName(stationSetCbItem, Database.TableType.Station);

            ModellingOptions = new ClassModellingOptions(sis);


            // The same default is used for every flag setting read here. The stored values are
            // kept as strings and written back unchanged by SetOptions.
            _saveHourlyViews = DesktopBridge.GetProfileString(sis, EmbeddedStringLoader.GetString(942358102), EmbeddedStringLoader.GetString(942360668));

            // The view prefix is read only when the flag matches the comparison string. Otherwise
            // it stays empty, and SetOptions then skips writing it, so the stored prefix is kept
            // as it was.
            if (String.Compare(_saveHourlyViews.ToUpper(), EmbeddedStringLoader.GetString(942358550), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType |
                CompareOptions.IgnoreWidth) == 0) {_viewPrefix = DesktopBridge.GetProfileString(sis, EmbeddedStringLoader.GetString(942358019), string.Empty);}

            _recordAssignments = DesktopBridge.GetProfileString(sis, EmbeddedStringLoader.GetString(942358469), EmbeddedStringLoader.GetString(942360668));
            _createOverlayOfUnresourced = DesktopBridge.GetProfileString(sis, EmbeddedStringLoader.GetString(942358413), EmbeddedStringLoader.GetString(942360668));
            _first12HoursOnly = DesktopBridge.GetProfileString(sis, EmbeddedStringLoader.GetString(942358345), EmbeddedStringLoader.GetString(942360668));
            _outputFile = outputFile;

            _seedAppliances = DesktopBridge.GetProfileString(sis, EmbeddedStringLoader.GetString(942358273), EmbeddedStringLoader.GetString(942360668));
            // The seed threshold follows the same rule: it is read and written only when seeding
            // is enabled; otherwise it stays empty.
            if (String.Compare(_seedAppliances.ToUpper(), EmbeddedStringLoader.GetString(942358550), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType |
              CompareOptions.IgnoreWidth) == 0)
            { _seedThreshold = DesktopBridge.GetProfileString(sis, EmbeddedStringLoader.GetString(942358320), EmbeddedStringLoader.GetString(942346020)); }



            // The desktop is stored last, but the profile reads above use the sis parameter
            // directly, so the order does not matter for them.
            _sis = sis;

        }

        /// <summary>
        /// Replaces the desktop on this object and on its modelling options together so both write
        /// to the same session. This needs the full constructor, since ModellingOptions is null
        /// after the parameterless one.
        /// </summary>
        public override void setSIS(Talbenor.SIS.GisLink.Library.Desktop sis)
        {
            _sis = sis;
            ModellingOptions.setSIS(sis);
        }


        public void SetOptions()
        {
            // Only the last 7 characters of each set name are saved. For example, a 12-character
            // name keeps characters 5 to 11.
            DesktopBridge.SetProfileString(_sis, EmbeddedStringLoader.GetString(942354676), _applianceSet.Substring(_applianceSet.Length - 7));
            DesktopBridge.SetProfileString(_sis, EmbeddedStringLoader.GetString(942354604), _calloutSet.Substring(_calloutSet.Length - 7));
            DesktopBridge.SetProfileString(_sis, EmbeddedStringLoader.GetString(942354522), _stationSet.Substring(_stationSet.Length - 7));
            // The output file is written under two profile keys, here and again below.
            DesktopBridge.SetProfileString(_sis, EmbeddedStringLoader.GetString(942361639), _outputFile);

            DesktopBridge.SetProfileString(_sis, EmbeddedStringLoader.GetString(942358102), _saveHourlyViews);
            if (String.Compare(_saveHourlyViews.ToUpper(), EmbeddedStringLoader.GetString(942358550), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType |
                CompareOptions.IgnoreWidth) == 0) {
                DesktopBridge.SetProfileString(_sis, EmbeddedStringLoader.GetString(942358019), _viewPrefix);
            }

            DesktopBridge.SetProfileString(_sis, EmbeddedStringLoader.GetString(942358469), _recordAssignments);
            DesktopBridge.SetProfileString(_sis, EmbeddedStringLoader.GetString(942358413), _createOverlayOfUnresourced);
            DesktopBridge.SetProfileString(_sis, EmbeddedStringLoader.GetString(942358345), _first12HoursOnly);
            DesktopBridge.SetProfileString(_sis, EmbeddedStringLoader.GetString(942354448), _outputFile);

            DesktopBridge.SetProfileString(_sis, EmbeddedStringLoader.GetString(942358273), _seedAppliances);
            if (String.Compare(_seedAppliances.ToUpper(), EmbeddedStringLoader.GetString(942358550), CultureInfo.CurrentCulture, CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType |
              CompareOptions.IgnoreWidth) == 0)
            {DesktopBridge.SetProfileString(_sis, EmbeddedStringLoader.GetString(942358320), _seedThreshold); }

            // The modelling options are saved after this job's own settings.
            ModellingOptions.SetOptions();

        }
        #endregion

        #region "Properties"

        /// <summary>
        /// Sets and returns the Callout Set name
        /// </summary>
        /// <value> The Callout Set's name.</value>
        /// <returns>String</returns> 
        public string CalloutSet { get { return _calloutSet; } set { _calloutSet = value; } }


        /// <summary>
        /// Sets and returns the Appliance Set name
        /// </summary>
        /// <value> The Appliance Set's name.</value>
        /// <returns>String</returns>  
        public string ApplianceSet { get { return _applianceSet; } set { _applianceSet = value; } }


        /// <summary>
        /// Sets and returns the Station Set name
        /// </summary>
        /// <value> The Station Set's name.</value>
        /// <returns>String</returns> 
        public string StationSet { get { return _stationSet; } set { _stationSet = value; } }


        /// <summary>
        /// Sets or gets whether or not hourly views are to be saved
        /// </summary>
        /// <value> boolean.</value>
        /// <returns>boolean</returns>
        public string SaveHourlyViews { get { return _saveHourlyViews; } set { _saveHourlyViews = value; } }
	    
        /// <summary>
        /// Sets or gets the prefix used when creating views of hourly positions
        /// </summary>
        public string ViewPrefix { get { return _viewPrefix; } set { _viewPrefix = value; } }

        /// <summary>
        /// Sets or gets whether or not assignments   are to be recorded
        /// </summary>
        /// <value> boolean.</value>
        /// <returns>boolean</returns>
        public string RecordAssignments { get { return _recordAssignments; } set { _recordAssignments = value; } }
	    
        /// <summary>
        /// Sets or gets whether or not an overlay of incidents that were not given an appliance is to be created
        /// </summary>
        /// <value> boolean.</value>
        /// <returns>boolean</returns>
        public string CreateOverlayOfUnresourced { get { return _createOverlayOfUnresourced; } set { _createOverlayOfUnresourced = value; } }

        /// <summary>
        /// Sets or gets whether or not only the first 12 hours of data is to be modelled
        /// </summary>
        /// <value> boolean.</value>
        /// <returns>boolean</returns>
        public string First12HoursOnly { get { return _first12HoursOnly; } set { _first12HoursOnly = value; } }
	   
        /// <summary>
        /// Sets and returns the file to which the output will be saved
        /// </summary>
        /// <value> The path/name of the file.</value>
        /// <returns>String</returns>  
        public string OutputFile { get { return _outputFile; } set { _outputFile = value; } }

        /// <summary>
        /// Sets or gets whether or not appliances are to be seeded
        /// </summary>
        /// <value> boolean.</value>
        /// <returns>boolean</returns>
        public string SeedAppliances { get { return _seedAppliances; } set { _seedAppliances = value; } }

        /// <summary>
        /// Sets or gets the seed threshold
        /// </summary>
        public string SeedThreshold { get { return _seedThreshold; } set { _seedThreshold = value; } }
        #endregion

        /// <summary>
        /// Returns the name of the prediction
        /// </summary>
        /// <returns>string</returns>
		public override string ToString()
		{
			// Uses the same trailing 7 characters as SetOptions, so an empty set name (the field
			// default) throws here.
			return string.Format(EmbeddedStringLoader.GetString(942354894),
            Common.GetFileNameFromFullPath(_outputFile),
			_applianceSet.Substring(_applianceSet.Length - 7),
			_calloutSet.Substring(_calloutSet.Length - 7),
			_stationSet.Substring(_stationSet.Length - 7)) ;
		}


        #region " Variables"

        private Talbenor.SIS.GisLink.Library.Desktop _sis;

        private string _calloutSet = string.Empty;
        private string _applianceSet = string.Empty;
        private string _stationSet = string.Empty;

        private string _saveHourlyViews = string.Empty;
        private string _viewPrefix = string.Empty;
        private string _recordAssignments = string.Empty;
        private string _createOverlayOfUnresourced = string.Empty;
        private string _first12HoursOnly = string.Empty;
        private string _outputFile = string.Empty;
        
        private string _seedAppliances = string.Empty;
        private string _seedThreshold = string.Empty;

        public ClassModellingOptions ModellingOptions;

        #endregion
    }
}
