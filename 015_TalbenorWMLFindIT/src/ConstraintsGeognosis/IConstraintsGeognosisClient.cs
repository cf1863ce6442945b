/*
 * Lists the overlay indices available for constraint searches and builds constraint search results
 * from chosen indices plus a GeoJSON geometry, SRID and bounding box.
 */
using Talbenor.WML.FindIT.ConstraintServiceDefinition.Results;
using System.Collections.Generic;

namespace Talbenor.WML.FindIT.ConstraintsGeognosis
{
    public interface IConstraintsGeognosisClient
    {
        IReadOnlyCollection<int> GetConstraintSearchOverlayIndices();
        ConstraintSearchResults GetConstraintsResultsFromOverlays(IReadOnlyCollection<int> overlayIndices, string geoJson, string srid, string bbox);
    }
}
