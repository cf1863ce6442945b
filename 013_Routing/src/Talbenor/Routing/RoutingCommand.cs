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
    RiskModellerRouteCost
  }
}
