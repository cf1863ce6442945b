namespace Talbenor.Routing
{
  /// <summary>
  /// Third-party routing engines whose expressions come from folders beside the application or from NOLs.
  /// </summary>
  public static class RoutingEngine
  {
    public const string OSRM = "OSRM";
    public const string Valhalla = "Valhalla";
    public const string THIRD_PART_OSRM = ImplicitObjectConstants.THIRD_PARTY + OSRM;
    public const string THIRD_PART_VALHALLA = ImplicitObjectConstants.THIRD_PARTY + Valhalla;
  }
}
