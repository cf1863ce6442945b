/*
 * Holds the allocation and limiting options used in modelling as raw profile text. The Desktop
 * constructor reads the allocation method first. Depending on whether it matches one of two named
 * methods or is empty, it reads only that case's settings: the station ground overlay and id, the
 * route-cost databases, or the breakline overlay. It then reads the shared flags and reads each
 * dependent value only when its flag matches. SetOptions writes back under the same keys with the
 * same branching, and setSIS must supply a desktop first on an instance built without one.
 */
using System.Globalization;
using Talbenor.SIS.GisLink.Library;

namespace WorkloadModeller
{
    [System.Serializable()]
    public class ClassModellingOptions
    {
        /// <summary>
        /// For an instance made by the parameterless constructor, the field initializers are the
        /// only defaults. The Desktop constructor replaces _allocationMethod with the profile
        /// value.
        /// </summary>
        private string _allocationMethod = EmbeddedStringLoader.GetString(942361912);

        /// <summary>
        /// This is replaced only when the allocation method read from the profile is empty;
        /// otherwise it keeps this initial value.
        /// </summary>
        private string _breaklineOverlay = EmbeddedStringLoader.GetString(942362318);

        //GIS Routing Options
        private string _routeCostDatabase = string.Empty;
        /// <summary>
        /// This field has no initializer, so it is null until the routing branch of the Desktop
        /// constructor reads it or the property is set.
        /// </summary>
        private string _routeCostDatabaseJson;
        private string _use2RouteCostdatabases = EmbeddedStringLoader.GetString(942362335);
        /// <summary>
        /// This value is read only when the two-database flag matches, so with a single database it
        /// stays null. SetOptions still writes it, together with its Json companion, whenever the
        /// routing method is active.
        /// </summary>
        private string _routeCostDatabase2;
        private string _routeCostDatabase2Json;


        //StationGround options
        private string _staionGroundOverlay = string.Empty;
        private string _stationGroundId = string.Empty;

        //Model allocation
        private string _createOverlayModelAllocations = string.Empty;
        /// <summary>
        /// This flag decides whether _nearestN is read or written; while the flag does not match,
        /// _nearestN stays empty.
        /// </summary>
        private string _limitNearestN = string.Empty;
        private string _nearestN = string.Empty;

        private string _limitVehicleTargetTime = string.Empty;
        private string _vehicleTargetTimeFactor = string.Empty;
        private string _limitIncidentTypeResponse = string.Empty;

        private string _limitLifeRiskResponse = string.Empty;

        private string _availabilityCheck = string.Empty;

        private string _useOwnSeed = string.Empty;

        private string _ownSeedValue = string.Empty;

        /// <summary>
        /// Only the Desktop constructor and setSIS assign this field, and it has no property. It
        /// must be set before SetOptions, which passes it to every write.
        /// </summary>
        Desktop _sis;


        /// <summary>
        /// Leaves every field at its initializer and _sis null, so setSIS is required before
        /// SetOptions.
        /// </summary>
        public ClassModellingOptions()
        { }



        public ClassModellingOptions(Desktop sis)
        {
            // The allocation method is read first because it decides which group of location
            // settings the chain below reads.
            _allocationMethod = DesktopBridge.GetProfileString(sis, EmbeddedStringLoader.GetString(942362339), EmbeddedStringLoader.GetString(942362272));
            // The matches are culture-aware and ignore case, kana type and width. The three
            // branches are exclusive. A method that matches neither name and is not empty reads
            // none of the three groups, which leaves their initial values in place.
            if (CultureInfo.CurrentCulture.CompareInfo.Compare(_allocationMethod, EmbeddedStringLoader.GetString(942362294), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
            {
                //StationGround link to get locations
                _staionGroundOverlay = DesktopBridge.GetProfileString(sis, EmbeddedStringLoader.GetString(942362178), string.Empty);
                _stationGroundId = DesktopBridge.GetProfileString(sis, EmbeddedStringLoader.GetString(942362235), string.Empty);
            }
            else if (CultureInfo.CurrentCulture.CompareInfo.Compare(_allocationMethod, EmbeddedStringLoader.GetString(942362173), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
            {
                //GIS Routing options
                _routeCostDatabase = DesktopBridge.GetProfileString(sis, EmbeddedStringLoader.GetString(942362563), string.Empty);
                _routeCostDatabaseJson = DesktopBridge.GetProfileString(sis, EmbeddedStringLoader.GetString(942362617), string.Empty);
                _use2RouteCostdatabases = DesktopBridge.GetProfileString(sis, EmbeddedStringLoader.GetString(942362557), EmbeddedStringLoader.GetString(942362335));
                // Unlike the other flag tests, this is an ordinal == on the upper-cased value. It
                // matches only when the loaded comparison string equals that upper-cased text
                // exactly.
                if (_use2RouteCostdatabases.ToUpper() == EmbeddedStringLoader.GetString(942362485))
                {
                    _routeCostDatabase2 = DesktopBridge.GetProfileString(sis, EmbeddedStringLoader.GetString(942362488), string.Empty);
                    _routeCostDatabase2Json = DesktopBridge.GetProfileString(sis, EmbeddedStringLoader.GetString(942362423), string.Empty);
                }
            }

            else if (string.IsNullOrEmpty( _allocationMethod))
            {
                _breaklineOverlay = DesktopBridge.GetProfileString(sis, EmbeddedStringLoader.GetString(942358772), string.Empty);
            }

            // The flags from here on are read whatever the allocation method is, and many share
            // one default string.
            _createOverlayModelAllocations = DesktopBridge.GetProfileString(sis, EmbeddedStringLoader.GetString(942358690), EmbeddedStringLoader.GetString(942360668));

            //Limit nearest N option and value 
            _limitNearestN = DesktopBridge.GetProfileString(sis, EmbeddedStringLoader.GetString(942358630), EmbeddedStringLoader.GetString(942360668));
            // The value is upper-cased and the comparison also ignores case. The nearest-N and
            // target-time flags both test against the same comparison string.
            if (CultureInfo.CurrentCulture.CompareInfo.Compare(_limitNearestN.ToUpper(), EmbeddedStringLoader.GetString(942358550), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
            {
                // This value is read only when the flag matches. With the flag off, _nearestN
                // keeps its empty initial value, and SetOptions then does not write it.
                _nearestN = DesktopBridge.GetProfileString(sis, EmbeddedStringLoader.GetString(942358552), EmbeddedStringLoader.GetString(942361541));
            }

            //Limit incidents by target time and factor value
            _limitVehicleTargetTime = DesktopBridge.GetProfileString(sis, EmbeddedStringLoader.GetString(942358988), EmbeddedStringLoader.GetString(942360668));
            if (CultureInfo.CurrentCulture.CompareInfo.Compare(_limitVehicleTargetTime.ToUpper(), EmbeddedStringLoader.GetString(942358550), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
            {
                _vehicleTargetTimeFactor = DesktopBridge.GetProfileString(sis, EmbeddedStringLoader.GetString(942359035), EmbeddedStringLoader.GetString(942358967));
            }

            //Limit incidents by incident type response
            _limitIncidentTypeResponse = DesktopBridge.GetProfileString(sis, EmbeddedStringLoader.GetString(942358975), EmbeddedStringLoader.GetString(942360668));

            _limitLifeRiskResponse = DesktopBridge.GetProfileString(sis, EmbeddedStringLoader.GetString(942358898), EmbeddedStringLoader.GetString(942360668));

            _availabilityCheck = DesktopBridge.GetProfileString(sis, EmbeddedStringLoader.GetString(942358824), EmbeddedStringLoader.GetString(942360668));

            _useOwnSeed = DesktopBridge.GetProfileString(sis, EmbeddedStringLoader.GetString(942359278), EmbeddedStringLoader.GetString(942360668));
            // The seed value defaults to empty and is read whether or not the own-seed flag is
            // set.
            _ownSeedValue = DesktopBridge.GetProfileString(sis, EmbeddedStringLoader.GetString(942359201), string.Empty);
            _sis = sis;
        }

        /// <summary>
        /// Supplies or swaps the desktop that SetOptions uses; no option is re-read.
        /// </summary>
        public void setSIS(Desktop sis)
        {
            _sis = sis;
        }

       

        /// <summary>
        /// Writes the allocation method first, then the same branch group and flags that the
        /// constructor reads, under the same keys, all through _sis.
        /// </summary>
        public void SetOptions()
        {
            DesktopBridge.SetProfileString(_sis, EmbeddedStringLoader.GetString(942362339), _allocationMethod);

            // This uses the same three-way branching as the constructor, so only the active
            // method's settings reach the profile. A method that matches neither name and is not
            // empty writes none of them.
            if (CultureInfo.CurrentCulture.CompareInfo.Compare(_allocationMethod, EmbeddedStringLoader.GetString(942362294), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
            {
                DesktopBridge.SetProfileString(_sis, EmbeddedStringLoader.GetString(942362178), _staionGroundOverlay);
                DesktopBridge.SetProfileString(_sis, EmbeddedStringLoader.GetString(942362235), _stationGroundId);
            }
            else if (CultureInfo.CurrentCulture.CompareInfo.Compare(_allocationMethod, EmbeddedStringLoader.GetString(942362173), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
            {
                DesktopBridge.SetProfileString(_sis, EmbeddedStringLoader.GetString(942362563), _routeCostDatabase);
                DesktopBridge.SetProfileString(_sis, EmbeddedStringLoader.GetString(942362617), _routeCostDatabaseJson);
                DesktopBridge.SetProfileString(_sis, EmbeddedStringLoader.GetString(942362557), _use2RouteCostdatabases);
                // Both second-database values are written even when the two-database flag does not
                // match, whereas the constructor reads them only when the flag is set.
                DesktopBridge.SetProfileString(_sis, EmbeddedStringLoader.GetString(942362488), _routeCostDatabase2);
                DesktopBridge.SetProfileString(_sis, EmbeddedStringLoader.GetString(942362423), _routeCostDatabase2Json);
            }
            else if (string.IsNullOrEmpty(_allocationMethod))
            {

                DesktopBridge.SetProfileString(_sis, EmbeddedStringLoader.GetString(942358772), _breaklineOverlay);
            }

            DesktopBridge.SetProfileString(_sis, EmbeddedStringLoader.GetString(942358690), _createOverlayModelAllocations);
            DesktopBridge.SetProfileString(_sis, EmbeddedStringLoader.GetString(942358630), _limitNearestN);

            if (CultureInfo.CurrentCulture.CompareInfo.Compare(_limitNearestN.ToUpper(), EmbeddedStringLoader.GetString(942358550), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
            {
                DesktopBridge.SetProfileString(_sis, EmbeddedStringLoader.GetString(942358552), _nearestN.ToString());
            }

            DesktopBridge.SetProfileString(_sis, EmbeddedStringLoader.GetString(942358988), _limitVehicleTargetTime);
            if (CultureInfo.CurrentCulture.CompareInfo.Compare(_limitVehicleTargetTime.ToUpper(), EmbeddedStringLoader.GetString(942358550), CompareOptions.IgnoreCase | CompareOptions.IgnoreKanaType | CompareOptions.IgnoreWidth) == 0)
            {
                // The factor passes through a loaded format string before it is written, while the
                // constructor stores the profile text as read. The stored text after a round trip
                // therefore depends on that format.
                DesktopBridge.SetProfileString(_sis, EmbeddedStringLoader.GetString(942359035), string.Format(EmbeddedStringLoader.GetString(942359134), _vehicleTargetTimeFactor));
            }

            DesktopBridge.SetProfileString(_sis, EmbeddedStringLoader.GetString(942358975), _limitIncidentTypeResponse);

            DesktopBridge.SetProfileString(_sis, EmbeddedStringLoader.GetString(942358898), _limitLifeRiskResponse);

            DesktopBridge.SetProfileString(_sis, EmbeddedStringLoader.GetString(942358824), _availabilityCheck);

            DesktopBridge.SetProfileString(_sis, EmbeddedStringLoader.GetString(942359278), _useOwnSeed);
            // The seed value is written even when the own-seed flag is off, matching the
            // constructor, which reads it unconditionally.
            DesktopBridge.SetProfileString(_sis, EmbeddedStringLoader.GetString(942359201), _ownSeedValue);
        }


        #region GenPub
        /// <summary>
        /// These public read/write pairs expose the raw text. Setting AllocationMethod changes
        /// which settings group SetOptions writes.
        /// </summary>
        public string AllocationMethod
        {
            get { return _allocationMethod; }
            set { _allocationMethod = value; }
        }

        public string BreakLineOverlay
        {
            get { return _breaklineOverlay; }
            set { _breaklineOverlay = value; }
        }

        public string RouteCostDatabase
        {
            get { return _routeCostDatabase; }
            set { _routeCostDatabase = value; }
        }

        public string RouteCostDatabaseJson
        {
            get { return _routeCostDatabaseJson; }
            set { _routeCostDatabaseJson = value; }
        }


        public string Use2RouteCostDatabases
        {
            get { return _use2RouteCostdatabases; }
            set { _use2RouteCostdatabases = value; }
        }

        public string RouteCostDatabase2
        {
            get { return _routeCostDatabase2; }
            set { _routeCostDatabase2 = value; }
        }
        public string RouteCostDatabase2Json
        {
            get { return _routeCostDatabase2Json; }
            set { _routeCostDatabase2Json = value; }
        }


        public string StationGroundOverlay
        {
            get { return _staionGroundOverlay; }
            set { _staionGroundOverlay = value; }
        }

        public string StationGroundId
        {
            get { return _stationGroundId; }
            set { _stationGroundId = value; }
        }

        public string CreateOverlayModelAllocations
        {
            get { return _createOverlayModelAllocations; }
            set { _createOverlayModelAllocations = value; }
        }

        public string LimitNearestN
        {
            get { return _limitNearestN; }
            set { _limitNearestN = value; }
        }

        public string NearestN
        {
            get { return _nearestN; }
            set { _nearestN = value; }
        }

        public string LimitVehicleTargetTime
        {
            get { return _limitVehicleTargetTime; }
            set { _limitVehicleTargetTime = value; }
        }

        public string VehicleTargetTimeFactor
        {
            get { return _vehicleTargetTimeFactor; }
            set { _vehicleTargetTimeFactor = value; }
        }

        public string LimitIncidentTypeResponse
        {
            get { return _limitIncidentTypeResponse; }
            set { _limitIncidentTypeResponse = value; }
        }

        public string LimitLifeRiskResponse
        {
            get { return _limitLifeRiskResponse; }
            set { _limitLifeRiskResponse = value; }
        }

        public string AvailabilityCheck
        {
            get { return _availabilityCheck; }
            set { _availabilityCheck = value; }
        }


        public string UseOwnSeed
        {
            get { return _useOwnSeed; }
            set { _useOwnSeed = value; }
        }

        public string OwnSeedValue
        {
            get { return _ownSeedValue; }
            set { _ownSeedValue = value; }
        }
        #endregion
    }

}
