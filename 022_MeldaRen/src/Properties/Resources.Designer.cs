namespace MeldaRen.Properties
{
    /// <summary>
    /// The ribbon icons of Loader (Properties/Resources.resx), in the form Visual Studio's
    /// resource generator writes.
    /// </summary>
    internal class Resources
    {
        private static global::System.Resources.ResourceManager resourceMan;

        internal static global::System.Resources.ResourceManager ResourceManager
        {
            get
            {
                if (resourceMan == null)
                    resourceMan = new global::System.Resources.ResourceManager("MeldaRen.Properties.Resources", typeof(Resources).Assembly);
                return resourceMan;
            }
        }

        internal static global::System.Drawing.Icon gauge_add => (global::System.Drawing.Icon)ResourceManager.GetObject("gauge_add");

        internal static global::System.Drawing.Icon gauge_save => (global::System.Drawing.Icon)ResourceManager.GetObject("gauge_save");

        internal static global::System.Drawing.Icon Setup => (global::System.Drawing.Icon)ResourceManager.GetObject("Setup");
    }
}
