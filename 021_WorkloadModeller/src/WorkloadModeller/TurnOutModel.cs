using System;

namespace WorkloadModeller
{
    using Talbenor.WorkloadModeller.Utilities;
    using Database = Talbenor.WorkloadModeller.Database;


    public class TurnOutModel : BatchOperation
    {

        #region "Constructors"
        public TurnOutModel() { }


        public TurnOutModel(Talbenor.SIS.GisLink.Library.Desktop sis, string calloutCbItem, string applianceSetCbItem, string stationSetCbItem, string modelName)
        {
            Operation = EmbeddedStringLoader.GetString(942369800);
            // As in PredictModel, each base name needs at least 7 characters for the Substring
            // calls in SetOptions and ToString.
            _applianceSet = AppUtilities.GetTableBaseName(applianceSetCbItem, Database.TableType.Appliance);
            _calloutSet = AppUtilities.GetTableBaseName(calloutCbItem, Database.TableType.Callout);
            _stationSet = AppUtilities.GetTableBaseName(stationSetCbItem, Database.TableType.Station);

            ModellingOptions = new ClassModellingOptions(sis);


            _modelName =  modelName;
            _favourStation = DesktopBridge.GetProfileString(sis, EmbeddedStringLoader.GetString(942354717), EmbeddedStringLoader.GetString(942360668));
            _incudeReactionInClosest = DesktopBridge.GetProfileString(sis, EmbeddedStringLoader.GetString(942355158), EmbeddedStringLoader.GetString(942360668));
            // The saved deployment rules and the two incident-number settings default to empty,
            // while the flag settings share a common default.
            _savedDeploymentRules = DesktopBridge.GetProfileString(sis, EmbeddedStringLoader.GetString(942356726), string.Empty);
            _enforceDeploymentRules = DesktopBridge.GetProfileString(sis, EmbeddedStringLoader.GetString(942355081), EmbeddedStringLoader.GetString(942360668));
            _advancedLogForIncidents = DesktopBridge.GetProfileString(sis, EmbeddedStringLoader.GetString(942350063), EmbeddedStringLoader.GetString(942360668));
            _advancedLogForIncidentNumbers = DesktopBridge.GetProfileString(sis, EmbeddedStringLoader.GetString(942349981), string.Empty);  
            _advancedStopAfter = DesktopBridge.GetProfileString(sis, EmbeddedStringLoader.GetString(942349903), EmbeddedStringLoader.GetString(942360668));
            _advancedStopAfterIncidentNumber = DesktopBridge.GetProfileString(sis, EmbeddedStringLoader.GetString(942349949), string.Empty);
           





            _sis = sis;

        }

        /// <summary>
        /// ModellingOptions is null after the parameterless constructor, so this call and
        /// SetOptions need the full constructor first.
        /// </summary>
        public override void setSIS(Talbenor.SIS.GisLink.Library.Desktop sis)
        {
            _sis = sis;
            ModellingOptions.setSIS(sis);
        }


        public void SetOptions()
        {
            // Keys for the set names and the model name are shared with the other batch jobs, so
            // running this job overwrites their saved choices.
            DesktopBridge.SetProfileString(_sis, EmbeddedStringLoader.GetString(942354676), _applianceSet.Substring(_applianceSet.Length - 7));
            DesktopBridge.SetProfileString(_sis, EmbeddedStringLoader.GetString(942354604), _calloutSet.Substring(_calloutSet.Length - 7));
            DesktopBridge.SetProfileString(_sis, EmbeddedStringLoader.GetString(942354522), _stationSet.Substring(_stationSet.Length - 7));
            DesktopBridge.SetProfileString(_sis, EmbeddedStringLoader.GetString(942361706), _modelName);
        
          
            DesktopBridge.SetProfileString(_sis, EmbeddedStringLoader.GetString(942354717), _favourStation);
		    DesktopBridge.SetProfileString(_sis, EmbeddedStringLoader.GetString(942355158), _incudeReactionInClosest);
            DesktopBridge.SetProfileString(_sis, EmbeddedStringLoader.GetString(942356726), _savedDeploymentRules);
		    DesktopBridge.SetProfileString(_sis, EmbeddedStringLoader.GetString(942355081), _enforceDeploymentRules);

            // The advanced settings are written even when their flags are off, so the stored
            // incident numbers are kept between runs.
            DesktopBridge.SetProfileString(_sis, EmbeddedStringLoader.GetString(942350063), _advancedLogForIncidents);
            DesktopBridge.SetProfileString(_sis, EmbeddedStringLoader.GetString(942349981), _advancedLogForIncidentNumbers);
            DesktopBridge.SetProfileString(_sis, EmbeddedStringLoader.GetString(942349903), _advancedStopAfter);
            DesktopBridge.SetProfileString(_sis, EmbeddedStringLoader.GetString(942349949), _advancedStopAfterIncidentNumber);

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
        /// Sets and returns the model name
        /// </summary>
        /// <value> The model's name.</value>
        /// <returns>String</returns> 
        public string ModelName { get { return _modelName; } set { _modelName = value; } }

        /// <summary>
        /// Sets and returns the the user selection for Favour The Station With The Incident For Home Location
        /// </summary>
        /// <value> TRUE,FALSE.</value>
        /// <returns> String </returns> 
        public string FavourStation { get { return _favourStation; } set { _favourStation = value; } }


        /// <summary>
        /// Sets and returns the the user selection for IncludeReactionTimeInTheClosestIncident
        /// </summary>
        /// <value> TRUE,FALSE.</value>
        /// <returns> String </returns> 
        public string IncudeReactionInClosest { get { return _incudeReactionInClosest; } set { _incudeReactionInClosest = value; } }


        /// <summary>
        /// Sets and returns the the user selection for Use  saved deployment rules settings
        /// </summary>
        /// <value> TRUE,FALSE.</value>
        /// <returns> String </returns> 
        public string SavedDeploymentRules { get { return _savedDeploymentRules; } set { _savedDeploymentRules = value; } }



        /// <summary>
        /// Sets and returns the the user selection for Enforce deployment rules
        /// </summary>
        /// <value> TRUE,FALSE.</value>
        /// <returns> String </returns> 
        public string EnforceDeploymentRules { get { return _enforceDeploymentRules; } set { _enforceDeploymentRules = value; } }

        /// <summary>
        /// Sets and returns the the user selection for AdvancedLogForIncidents
        /// </summary>
        public string AdvancedLogForIncidents { get { return _advancedLogForIncidents; } set { _advancedLogForIncidents = value; } }


        /// <summary>
        /// Sets and returns the the user selection for AdvancedLogForIncidentNumbers
        /// </summary>
        public string AdvancedLogForIncidentNumbers { get { return _advancedLogForIncidentNumbers; } set { _advancedLogForIncidentNumbers = value; } }


        /// <summary>
        /// Sets and returns the the user selection for AdvancedStopAfter
        /// </summary>
        public string AdvancedStopAfter { get { return _advancedStopAfter; } set { _advancedStopAfter = value; } }


        /// <summary>
        /// Sets and returns the the user selection for AdvancedStopAfterIncidentNumber
        /// </summary>
        public string AdvancedStopAfterIncidentNumber { get { return _advancedStopAfterIncidentNumber; } set { _advancedStopAfterIncidentNumber = value; } }


        /// <summary>
        /// Returns the name of the  model
        /// </summary>
        /// <returns>string</returns>
        /// 
        public override string ToString()
        {
            // Shows the model name plus the trailing 7 characters of each set name; a set name
            // shorter than 7 characters throws.
            return string.Format(EmbeddedStringLoader.GetString(942355010),
             _modelName,
			_applianceSet.Substring(_applianceSet.Length - 7),
			_calloutSet.Substring(_calloutSet.Length - 7),
			_stationSet.Substring(_stationSet.Length - 7));
            
        }

        #region " Variables"

        private Talbenor.SIS.GisLink.Library.Desktop _sis;

        private string _calloutSet = string.Empty;
        private string _applianceSet = string.Empty;
        private string _stationSet = string.Empty;
        private string _modelName = string.Empty;

        public ClassModellingOptions ModellingOptions;

        private string _favourStation = string.Empty;
        private string _incudeReactionInClosest = string.Empty;
        private string _savedDeploymentRules = string.Empty;
        private string _enforceDeploymentRules = string.Empty;
       
        private string _advancedLogForIncidents = string.Empty;
        private string _advancedLogForIncidentNumbers = string.Empty;
        private string _advancedStopAfter = string.Empty;
        private string _advancedStopAfterIncidentNumber = string.Empty;
        #endregion

        #endregion
    }
}
