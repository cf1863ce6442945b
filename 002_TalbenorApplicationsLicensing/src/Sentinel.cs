/*
 * Sentinel asks a native licensing library for named features, and NativeDispatch routes every
 * native call to the 32-bit or 64-bit DLL to match the running process. Before any request,
 * Sentinel checks the shared SessionGuard, which sets up the native library once and keeps its
 * result code in Status. Only a Status of zero lets a call reach the native layer. Request builds
 * a list of license servers from environment variables and tries them in order. A license that is
 * granted is released at once, so a request only tests whether a license is available.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;

/// <summary>
/// Each public method here forwards its arguments unchanged to the method of the same shape in
/// LicenseNative64 or LicenseNative32, and returns the native result code untouched, where zero
/// means success.
/// </summary>
internal sealed class NativeDispatch
{
    /// <summary>
    /// Set once from the pointer size, which is 8 bytes in a 64-bit process. Because P/Invoke loads
    /// a DLL on its first call, the DLL of the other bitness is never loaded.
    /// </summary>
    private static bool is64BitProcess = IntPtr.Size == 8;

    public static uint ReleaseLicense(uint licenceHandle, int timer, string appName)
    {
        if (is64BitProcess)
        {
            return LicenseNative64.LSRelease(licenceHandle, timer, appName);
        }
        return LicenseNative32.LSRelease(licenceHandle, timer, appName);
    }

    /// <summary>
    /// Both ref arguments are passed by reference to native code. On a successful call,
    /// licInfoHandle receives the handle that ReleaseLicense later needs.
    /// </summary>
    public static uint RequestLicense(string ident, string licType, string userType, string actions, ref int requestedVal, string userInfo, IntPtr options, ref uint licInfoHandle)
    {
        if (is64BitProcess)
        {
            return LicenseNative64.LSRequest(ident, licType, userType, actions, ref requestedVal, userInfo, options, ref licInfoHandle);
        }
        return LicenseNative32.LSRequest(ident, licType, userType, actions, ref requestedVal, userInfo, options, ref licInfoHandle);
    }

    public static uint Cleanup()
    {
        if (is64BitProcess)
        {
            return LicenseNative64.VLScleanup();
        }
        return LicenseNative32.VLScleanup();
    }

    public static uint ControlRemoteSession(int remoteFlag)
    {
        if (is64BitProcess)
        {
            return LicenseNative64.VLScontrolRemoteSession(remoteFlag);
        }
        return LicenseNative32.VLScontrolRemoteSession(remoteFlag);
    }

    public static uint DisableAutoTimer(uint handle, int value)
    {
        if (is64BitProcess)
        {
            return LicenseNative64.VLSdisableAutoTimer(handle, value);
        }
        return LicenseNative32.VLSdisableAutoTimer(handle, value);
    }

    public static uint HandleError(int errorLevel)
    {
        if (is64BitProcess)
        {
            return LicenseNative64.VLSerrorHandle(errorLevel);
        }
        return LicenseNative32.VLSerrorHandle(errorLevel);
    }

    public static uint Initialize()
    {
        if (is64BitProcess)
        {
            return LicenseNative64.VLSinitialize();
        }
        return LicenseNative32.VLSinitialize();
    }

    public static uint SetBroadcastInterval(int interval)
    {
        if (is64BitProcess)
        {
            return LicenseNative64.VLSsetBroadcastInterval(interval);
        }
        return LicenseNative32.VLSsetBroadcastInterval(interval);
    }

    public static uint SetContactServer(string path)
    {
        if (is64BitProcess)
        {
            return LicenseNative64.VLSsetContactServer(path);
        }
        return LicenseNative32.VLSsetContactServer(path);
    }

    /// <summary>
    /// Passes fileType as the native enum value, together with a path, optional contents and a
    /// length that Sentinel sets to zero when it sends empty contents.
    /// </summary>
    public static uint SetFileName(VLS_FILE_TYPE fileType, string filePath, string fileContents, long bufferLength)
    {
        if (is64BitProcess)
        {
            return LicenseNative64.VLSsetFileName(fileType, filePath, fileContents, bufferLength);
        }
        return LicenseNative32.VLSsetFileName(fileType, filePath, fileContents, bufferLength);
    }

    public static uint SetServerPort(int port)
    {
        if (is64BitProcess)
        {
            return LicenseNative64.VLSsetServerPort(port);
        }
        return LicenseNative32.VLSsetServerPort(port);
    }

    public static uint SetTraceLevel(int value)
    {
        if (is64BitProcess)
        {
            return LicenseNative64.VLSsetTraceLevel(value);
        }
        return LicenseNative32.VLSsetTraceLevel(value);
    }
}
/// <summary>
/// Declarations for lsapiw32.dll. Each uses stdcall, ANSI strings and the exact entry-point name,
/// and keeps the last Win32 error. The signatures must stay identical to those in LicenseNative64.
/// </summary>
internal sealed class LicenseNative32
{
    [DllImport("lsapiw32.dll", CallingConvention = CallingConvention.StdCall, CharSet = CharSet.Ansi, ExactSpelling = true, SetLastError = true)]
    public static extern uint LSRelease(uint LicenceHandle, int Timer, string AppName);

    [DllImport("lsapiw32.dll", CallingConvention = CallingConvention.StdCall, CharSet = CharSet.Ansi, ExactSpelling = true, SetLastError = true)]
    public static extern uint LSRequest(string Ident, string licType, string userType, string actions, ref int requestedVal, string UserInfo, IntPtr options, ref uint licInfohandle);

    [DllImport("lsapiw32.dll", CallingConvention = CallingConvention.StdCall, CharSet = CharSet.Ansi, ExactSpelling = true, SetLastError = true)]
    public static extern uint VLScleanup();

    [DllImport("lsapiw32.dll", CallingConvention = CallingConvention.StdCall, CharSet = CharSet.Ansi, ExactSpelling = true, SetLastError = true)]
    public static extern uint VLScontrolRemoteSession(int RemoteFlag);

    [DllImport("lsapiw32.dll", CallingConvention = CallingConvention.StdCall, CharSet = CharSet.Ansi, ExactSpelling = true, SetLastError = true)]
    public static extern uint VLSdisableAutoTimer(uint Handle, int Value);

    [DllImport("lsapiw32.dll", CallingConvention = CallingConvention.StdCall, CharSet = CharSet.Ansi, ExactSpelling = true, SetLastError = true)]
    public static extern uint VLSerrorHandle(int errorLevel);

    [DllImport("lsapiw32.dll", CallingConvention = CallingConvention.StdCall, CharSet = CharSet.Ansi, ExactSpelling = true, SetLastError = true)]
    public static extern uint VLSinitialize();

    [DllImport("lsapiw32.dll", CallingConvention = CallingConvention.StdCall, CharSet = CharSet.Ansi, ExactSpelling = true, SetLastError = true)]
    public static extern uint VLSsetBroadcastInterval(int Interval);

    [DllImport("lsapiw32.dll", CallingConvention = CallingConvention.StdCall, CharSet = CharSet.Ansi, ExactSpelling = true, SetLastError = true)]
    public static extern uint VLSsetContactServer(string Path);

    [DllImport("lsapiw32.dll", CallingConvention = CallingConvention.StdCall, CharSet = CharSet.Ansi, ExactSpelling = true, SetLastError = true)]
    public static extern uint VLSsetFileName(VLS_FILE_TYPE FileType, string FilePath, string FileContents, long BufferLength);

    [DllImport("lsapiw32.dll", CallingConvention = CallingConvention.StdCall, CharSet = CharSet.Ansi, ExactSpelling = true, SetLastError = true)]
    public static extern uint VLSsetServerPort(int Port);

    [DllImport("lsapiw32.dll", CallingConvention = CallingConvention.StdCall, CharSet = CharSet.Ansi, ExactSpelling = true, SetLastError = true)]
    public static extern uint VLSsetTraceLevel(int Value);
}
/// <summary>
/// Mirror of LicenseNative32 that binds the same entry points in lsapiw64.dll.
/// </summary>
internal sealed class LicenseNative64
{
    [DllImport("lsapiw64.dll", CallingConvention = CallingConvention.StdCall, CharSet = CharSet.Ansi, ExactSpelling = true, SetLastError = true)]
    public static extern uint LSRelease(uint LicenceHandle, int Timer, string AppName);

    [DllImport("lsapiw64.dll", CallingConvention = CallingConvention.StdCall, CharSet = CharSet.Ansi, ExactSpelling = true, SetLastError = true)]
    public static extern uint LSRequest(string Ident, string licType, string userType, string actions, ref int requestedVal, string UserInfo, IntPtr options, ref uint licInfohandle);

    [DllImport("lsapiw64.dll", CallingConvention = CallingConvention.StdCall, CharSet = CharSet.Ansi, ExactSpelling = true, SetLastError = true)]
    public static extern uint VLScleanup();

    [DllImport("lsapiw64.dll", CallingConvention = CallingConvention.StdCall, CharSet = CharSet.Ansi, ExactSpelling = true, SetLastError = true)]
    public static extern uint VLScontrolRemoteSession(int RemoteFlag);

    [DllImport("lsapiw64.dll", CallingConvention = CallingConvention.StdCall, CharSet = CharSet.Ansi, ExactSpelling = true, SetLastError = true)]
    public static extern uint VLSdisableAutoTimer(uint Handle, int Value);

    [DllImport("lsapiw64.dll", CallingConvention = CallingConvention.StdCall, CharSet = CharSet.Ansi, ExactSpelling = true, SetLastError = true)]
    public static extern uint VLSerrorHandle(int errorLevel);

    [DllImport("lsapiw64.dll", CallingConvention = CallingConvention.StdCall, CharSet = CharSet.Ansi, ExactSpelling = true, SetLastError = true)]
    public static extern uint VLSinitialize();

    [DllImport("lsapiw64.dll", CallingConvention = CallingConvention.StdCall, CharSet = CharSet.Ansi, ExactSpelling = true, SetLastError = true)]
    public static extern uint VLSsetBroadcastInterval(int Interval);

    [DllImport("lsapiw64.dll", CallingConvention = CallingConvention.StdCall, CharSet = CharSet.Ansi, ExactSpelling = true, SetLastError = true)]
    public static extern uint VLSsetContactServer(string Path);

    [DllImport("lsapiw64.dll", CallingConvention = CallingConvention.StdCall, CharSet = CharSet.Ansi, ExactSpelling = true, SetLastError = true)]
    public static extern uint VLSsetFileName(VLS_FILE_TYPE FileType, string FilePath, string FileContents, long BufferLength);

    [DllImport("lsapiw64.dll", CallingConvention = CallingConvention.StdCall, CharSet = CharSet.Ansi, ExactSpelling = true, SetLastError = true)]
    public static extern uint VLSsetServerPort(int Port);

    [DllImport("lsapiw64.dll", CallingConvention = CallingConvention.StdCall, CharSet = CharSet.Ansi, ExactSpelling = true, SetLastError = true)]
    public static extern uint VLSsetTraceLevel(int Value);
}
namespace Talbenor.Applications.Licensing
{
    public partial class Sentinel
    {
        /// <summary>
        /// Serializes Request calls on this instance. The contact server is a single native setting
        /// with no handle, so two loops running at once could overwrite each other's server.
        /// </summary>
        private readonly object _lock = new object();

        public Sentinel()
        {
        }

        /// <summary>
        /// Passes 0 to the native call when Allow is true and 1 when it is false. Returns true only
        /// if the native call returns 0.
        /// </summary>
        public bool AllowRemoteSession(bool Allow)
        {
            // A nonzero guard Status means the native setup failed or never finished, so no native
            // call is made.
            if (SessionGuard.GetInstance().Status != 0)
            {
                return false;
            }
            return NativeDispatch.ControlRemoteSession(Allow ? 0 : 1) == 0;
        }

        /// <summary>
        /// Returns true as soon as one server grants FeatureName, and false if the guard failed or
        /// every server refused.
        /// </summary>
        public bool Request(string FeatureName)
        {
            if (SessionGuard.GetInstance().Status != 0)
            {
                return false;
            }
            lock (_lock)
            {
                var servers = new string[0];
                var useDefaultServer = false;
                var environmentServers = Environment.GetEnvironmentVariable(ResourceStrings.GetString(976545111));
                if (!string.IsNullOrWhiteSpace(environmentServers))
                {
                    // Parts are separated by '~', and parts that are blank are skipped. A part
                    // that matches the default server without regard to case is kept only the
                    // first time it appears. Other repeated names are all kept.
                    var serverParts = environmentServers.Split('~');
                    for (var i = 0; i < serverParts.Length; i = 1 + i)
                    {
                        var text = serverParts[i];
                        if (!string.IsNullOrWhiteSpace(text))
                        {
                            if (string.Equals(text, ResourceStrings.GetString(976545077), StringComparison.InvariantCultureIgnoreCase))
                            {
                                if (useDefaultServer)
                                {
                                    continue;
                                }
                                useDefaultServer = true;
                            }
                            servers = servers.Append(text).ToArray();
                        }
                    }
                }
                // If the default server never appeared, it is tried last. For example, "a~b" gives
                // a, b, default, and "DEFAULT~a~default" gives DEFAULT, a.
                if (servers.Count() == 0 || !useDefaultServer)
                {
                    servers = servers.Append(ResourceStrings.GetString(976545077)).ToArray();
                }
                // The port is applied once, before the loop, for every server. A value that does
                // not parse, or that parses to zero, leaves the native port as it is.
                var environmentPort = Environment.GetEnvironmentVariable(ResourceStrings.GetString(976545030));
                if (!string.IsNullOrWhiteSpace(environmentPort))
                {
                    var serverPort = 0;
                    if (int.TryParse(environmentPort, out serverPort) && serverPort != 0)
                    {
                        NativeDispatch.SetServerPort(serverPort);
                    }
                }
                // The executing assembly's file major and minor version numbers fill the format
                // string that is sent as the request's extra information.
                var fileVersionInfo = FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly().Location);
                var extraInfo = string.Format(ResourceStrings.GetString(976545252), fileVersionInfo.FileMajorPart, fileVersionInfo.FileMinorPart);
                foreach (var server in servers)
                {
                    // Pointing the native library at one server at a time lets each request in
                    // this loop go to that server alone.
                    NativeDispatch.SetContactServer(server);
                    var licenseInfoHandle = 0u;
                    var options = IntPtr.Zero;
                    // Asks for one unit. Native code may write back to this value and to
                    // licenseInfoHandle through the ref parameters.
                    var UserNumber = 1;
                    if (NativeDispatch.RequestLicense(ResourceStrings.GetString(976545270), ResourceStrings.GetString(976545227), FeatureName, extraInfo, ref UserNumber, string.Empty, options, ref licenseInfoHandle) == 0)
                    {
                        // The license is released straight away with timer argument 1. Its result
                        // code is ignored, and success is reported because the grant already
                        // happened.
                        NativeDispatch.ReleaseLicense(licenseInfoHandle, 1, string.Empty);
                        return true;
                    }
                    // Clears the contact server after a refusal, before the next server is set.
                    NativeDispatch.SetContactServer(string.Empty);
                }
                return false;
            }
        }

        private sealed partial class SessionGuard
        {
            /// <summary>
            /// Starts at a fixed nonzero value, so callers see a failure until Initialize returns
            /// its own code.
            /// </summary>
            public uint Status = 3355447311u;

            /// <summary>
            /// Runs once, through the lazy instance. The steps go in this order: error handling,
            /// clearing two environment variables, choosing the configuration file, and then
            /// Initialize. The setup before Initialize is in place before the library starts.
            /// </summary>
            public SessionGuard()
            {
                try
                {
                    NativeDispatch.HandleError(0);
                    // Setting an environment variable to an empty string deletes it from this
                    // process, so the values inherited from the parent process do not reach the
                    // native library.
                    Environment.SetEnvironmentVariable(ResourceStrings.GetString(976545130), string.Empty);
                    Environment.SetEnvironmentVariable(ResourceStrings.GetString(976545151), string.Empty);
                    // The configuration file is looked up in the directory of the executing
                    // assembly, not in the current working directory.
                    var text = Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), ResourceStrings.GetString(976545101));
                    NativeDispatch.SetFileName(VLS_FILE_TYPE.VLS_LSERVRC, text, string.Empty, 0L);
                    // Status holds the native result of Initialize. The two calls after it run
                    // even when that result is nonzero, and their results are ignored.
                    Status = NativeDispatch.Initialize();
                    NativeDispatch.SetBroadcastInterval(0);
                    NativeDispatch.DisableAutoTimer(0u, 0);
                }
                catch
                {
                    // Any exception, including a DLL that cannot be loaded, puts back the fixed
                    // nonzero failure value. That failure value then blocks every later Sentinel
                    // call.
                    Status = 3355447311u;
                }
            }

            /// <summary>
            /// Lazy with its default thread safety runs the constructor only once, even when
            /// several threads ask for the first time together. InstanceHolder supplies the factory
            /// delegate.
            /// </summary>
            private static readonly Lazy<SessionGuard> lazyInstance = new Lazy<SessionGuard>(InstanceHolder.Instance.Create);

            /// <summary>
            /// Cleanup is called only when Initialize succeeded. It runs on the finalizer thread,
            /// at a time the garbage collector picks.
            /// </summary>
            ~SessionGuard()
            {
                if (Status == 0)
                {
                    NativeDispatch.Cleanup();
                }
            }

            [Serializable]
            internal sealed class InstanceHolder
            {
                public static readonly InstanceHolder Instance = new InstanceHolder();

                internal SessionGuard Create()
                {
                    return new SessionGuard();
                }
            }
        }
    }
}
