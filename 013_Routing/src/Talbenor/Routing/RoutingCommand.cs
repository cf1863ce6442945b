namespace Talbenor.Routing
{
  /// <summary>
  /// Selects which dialog layout and which routing tabs SetUpRoutingTabCtrl shows.
  /// </summary>
  public enum RoutingCommand
  {
    Measure,
    MultiPoint,
    Isochrones,
    Itinerary,
    Directions,
    LinkPoints,
    MatchPoints,
    FindNearest,
    RiskModellerRouteCost,
    // The names that 012's and 010's dialogs pass for the same commands.
    MeasureSection = Measure,
    Isochrone = Isochrones,
    RouteDirections = Directions,
    LinkPoiints = LinkPoints,
    Match = MatchPoints,
    RoutingMapping = RiskModellerRouteCost
  }
}
