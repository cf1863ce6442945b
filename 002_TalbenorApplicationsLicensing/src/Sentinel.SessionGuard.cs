namespace Talbenor.Applications.Licensing
{
    public partial class Sentinel
    {
        private sealed partial class SessionGuard
        {
            /// <summary>
            /// The one guard of this process, built on first use.
            /// </summary>
            public static SessionGuard GetInstance()
            {
                return lazyInstance.Value;
            }
        }
    }
}

/// <summary>
/// Licence file kinds for VLSsetFileName.
/// </summary>
internal enum VLS_FILE_TYPE
{
    VLS_LSERVRC
}
