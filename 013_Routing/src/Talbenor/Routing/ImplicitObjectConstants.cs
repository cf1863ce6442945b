namespace Talbenor.Routing
{
  /// <summary>
  /// Names of the routing objects kept in named object lists.
  /// </summary>
  public static class ImplicitObjectConstants
  {
    /// <summary>Start of the name of every routing expression that RoutingExpression.Save writes.</summary>
    public const string ROUTING = @"Shrtname\";
    /// <summary>NOL class of the spatial filters (no-go areas).</summary>
    public const string SPATIAL = "SpatialFilter";
    /// <summary>The spatial filter combo's entry for no filter.</summary>
    public const string NONE = "None";
    /// <summary>Start of a third-party engine's key, followed by the engine name, a colon and the expression name.</summary>
    public const string THIRD_PARTY = "3rd-party-";
    public const string COLON = ":";
  }
}
