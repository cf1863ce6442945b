/*
 * Describes a named location with grid coordinates, an owning school name and a distance, and
 * sorts by that distance so nearer locations come first.
 */
using System;

namespace Talbenor.RoutesToSchool
{
    public class ClassLocation : IComparable<ClassLocation>
    {
        #region Properties

        private string locationRef = null;
        public string LocationReference
        {
            get {  return locationRef; }
            set { locationRef = value; }
        }
        private string locationName = null;
        public string LocationName
        {
            get { return locationName; }
            set { locationName = value; }
        }
        private double easting = 0;
        public double Easting
        {
            get { return easting; }
            set { easting = value; }
        }
        private double northing = 0;
        public double Northing
        {
            get { return northing; }
            set { northing = value; }
        }
        private string schoolName = null;
        public string OwningSchoolName
        {
            get { return schoolName; }
            set { schoolName = value; }
        }
        /// <summary>
        /// Distance is the only value CompareTo looks at; it is set from outside and stays 0 until
        /// then.
        /// </summary>
        private double distance = 0;
        public double Distance
        {
            get { return distance; }
            set { distance = value; }
        }
        
        #endregion

        #region Public Methods

        public ClassLocation()
        {
        }

        public ClassLocation(string locationRef, string locationName, double easting, double northing)
        {
            this.locationRef = locationRef;
            this.locationName = locationName;
            this.easting = easting;
            this.northing = northing;
        }

        /// <summary>
        /// Returns the name, so anything that shows items through ToString lists the location by
        /// its name.
        /// </summary>
        public override string ToString()
        {
            return this.locationName;
        }

        //  This method defines how the collection are to be sorted!
        public int CompareTo(ClassLocation that)
        {
            // Ascending order: a distance of 1.5 against 3.0 gives -1, so the nearer one sorts
            // first; a NaN distance on either side fails both tests and returns 1.
            if (this.Distance < that.Distance) return -1;
            else if (this.Distance == that.Distance) return 0;
            else return 1;

        }

        #endregion
    }
}
