namespace Talbenor.WorkloadModeller.Utilities
{
    /// <summary>
    /// What the open database holds that the filtered views depend on: vehicles checked for
    /// out-of-turn availability, and incidents that carry their owning station.
    /// </summary>
    public class StaffingFlags
    {
        private bool ootCheckedVehiclesPresent;
        private bool incidentsHaveOwningStations;

        public void SetOotCheckedVehiclesPresent(bool value)
        {
            ootCheckedVehiclesPresent = value;
        }

        public void SetIncidentsHaveOwningStations(bool value)
        {
            incidentsHaveOwningStations = value;
        }

        /// <summary>Vehicles checked for out-of-turn availability are present.</summary>
        public bool OotCheckedVehiclesPresent()
        {
            return ootCheckedVehiclesPresent;
        }

        /// <summary>The incidents carry their owning station.</summary>
        public bool IncidentsHaveOwningStations()
        {
            return incidentsHaveOwningStations;
        }
    }
}
