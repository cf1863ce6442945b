namespace Talbenor.WorkloadModeller.UserInterface
{
    /// <summary>
    /// Route-cost database parameters of a calculation's network base: the file the bases are
    /// snapped against, and the field that names a base.
    /// </summary>
    public static class UniqueNetworkBaseParameters
    {
        public const string TmFresnel_Velocity = "NetworkFile";
        public const string TmFresnel_TriggerTime = Globals.DBLINE_HUBLAYERNAME;
    }

    /// <summary>
    /// The defaults of the network base parameters.
    /// </summary>
    public static class UniqueNetworkBaseVariables
    {
        public const string TmFresnel_Velocity = "";
    }
}
