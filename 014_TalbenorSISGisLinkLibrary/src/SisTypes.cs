namespace Talbenor.SIS.GisLink.Library
{
    /// <summary>
    /// Generic SisClickHandler as defined in the GisLink.Library namespace
    /// Use this to register a click handler
    /// </summary>
    /// <param name="sender">The object raising the event</param>
    /// <param name="args">Further event arguments</param>
    public delegate void SisClickHandler(object sender, SisClickArgs args);

    /// <summary>
    /// Generic SisTriggerHandler as defined in the GisLink.Library namespace
    /// Use this to register a trigger handler
    /// </summary>
    /// <param name="sender">The object raising the event</param>
    /// <param name="args">Further event arguments</param>
    public delegate void SisTriggerHandler(object sender, SisTriggerArgs args);

    /// <summary>
    /// Generic click handler
    /// </summary>
    /// <param name="inClickArgs">The click arguments</param>
    /// <exclude />
    internal delegate void OnClickDelegate(SisClickArgs inClickArgs);

    /// <summary>
    /// Generic object finalisation
    /// </summary>
    /// <param name="inProgram">The generic program object being finalised</param>
    /// <exclude />
    internal delegate void OnFinalConstruct(object inProgram);

    /// <summary>
    /// A ribbon control or menu item, as it is handed to the host when it is added, changed or removed.
    /// </summary>
    public interface ISisUIControl
    {
    }

    /// <summary>
    /// The type characters that end a user data field's name: string, integer, float, and a field
    /// read and written as an object.
    /// </summary>
    public static class UserData
    {
        public const string FIELD_TYPE_STRING = "$";
        public const string FIELD_TYPE_INTEGER = "&";
        public const string FIELD_TYPE_FLOAT = "#";
        public const string FIELD_TYPE_OBJECT = "*";
    }

    /// <summary>
    /// Object types of the Get/Set property calls: the map window's run-time environment and an
    /// overlay (by its position).
    /// </summary>
    public enum NolAttributeId
    {
        RuntimeEnv = 4,
        Dataset = 5
    }

    /// <summary>
    /// Object types of the Get/Set property calls, as constants: the map, which holds the overlays.
    /// </summary>
    public static class LibItem
    {
        public const int Overlay = 4;
    }

    /// <summary>
    /// The set operations of CombineLists: union and difference.
    /// </summary>
    public enum SetCombination
    {
        Add = 2,
        Difference = 4
    }
}
