/*
 * Forwards the Sentinel RMS client calls to one of two native libraries, picked once from the
 * process bitness, and returns the client's status code unchanged. Each public wrapper reads the
 * cached bitness flag and calls the entry point of the same name in Native64 or Native32 with the
 * same arguments. The two native classes declare identical signatures, so a new call must be added
 * to both and to a wrapper. GetCustomLock stands apart: it derives a machine-specific number in
 * managed code and calls nothing native.
 */
using System;
using System.Runtime.InteropServices;

/// <summary>
/// Licence file kinds for VLSsetFileName.
/// </summary>
internal enum VLS_FILE_TYPE
{
	/// <summary>
	/// As the first member it has the value 0, and that integer is what the native VLSsetFileName
	/// receives as its file type.
	/// </summary>
	VLS_LSERVRC
}

namespace Talbenor.Licencing
{
	/// <summary>
	/// The Sentinel RMS client calls SentinelLicence makes, sent to the native library that
	/// matches the process bitness. Each returns the client's status code; 0 is success.
	/// </summary>
	internal static class SentinelLicenceAPI
	{
		/// <summary>
		/// Set once by the static initializer, so every wrapper picks the same library for the life
		/// of the process.
		/// </summary>
		static readonly bool is64Bit = SentinelLicence.is64BitProcess();

		/// <summary>
		/// P/Invoke loads a library only on its first call, so the library for the other bitness is
		/// never loaded and need not be deployed.
		/// </summary>
		public static uint VLSerrorHandle(int flag) { return is64Bit ? Native64.VLSerrorHandle(flag) : Native32.VLSerrorHandle(flag); }
		public static uint VLSsetFileName(VLS_FILE_TYPE fileType, string path, string contents, long length) { return is64Bit ? Native64.VLSsetFileName(fileType, path, contents, length) : Native32.VLSsetFileName(fileType, path, contents, length); }
		public static uint VLSinitialize() { return is64Bit ? Native64.VLSinitialize() : Native32.VLSinitialize(); }
		public static uint VLScleanup() { return is64Bit ? Native64.VLScleanup() : Native32.VLScleanup(); }
		public static uint VLSsetBroadcastInterval(int interval) { return is64Bit ? Native64.VLSsetBroadcastInterval(interval) : Native32.VLSsetBroadcastInterval(interval); }
		public static uint VLSsetHostIdFunc(IntPtr hostIdFunc) { return is64Bit ? Native64.VLSsetHostIdFunc(hostIdFunc) : Native32.VLSsetHostIdFunc(hostIdFunc); }
		public static uint VLScontrolRemoteSession(int flag) { return is64Bit ? Native64.VLScontrolRemoteSession(flag) : Native32.VLScontrolRemoteSession(flag); }
		public static uint VLSsetContactServer(string server) { return is64Bit ? Native64.VLSsetContactServer(server) : Native32.VLSsetContactServer(server); }
		/// <summary>
		/// Units and handle go by reference, so the native call can write its values back into the
		/// caller's variables.
		/// </summary>
		public static uint LSRequest(string licenceSystem, string publisher, string feature, string version, ref int units, string logComment, IntPtr challenge, ref int handle) { return is64Bit ? Native64.LSRequest(licenceSystem, publisher, feature, version, ref units, logComment, challenge, ref handle) : Native32.LSRequest(licenceSystem, publisher, feature, version, ref units, logComment, challenge, ref handle); }
		public static uint LSRelease(int handle, int units, string logComment) { return is64Bit ? Native64.LSRelease(handle, units, logComment) : Native32.LSRelease(handle, units, logComment); }

		/// <summary>
		/// The custom host id (lock code) the client asks for through VLSsetHostIdFunc: a 32-bit
		/// FNV-1a hash of the upper-case machine name, the same on every call on this machine.
		/// </summary>
		public static uint GetCustomLock()
		{
			uint hash = 2166136261;
			// Upper-casing with the invariant culture keeps the result the same whatever the
			// name's casing or the current culture. The hash runs over UTF-16 chars rather than
			// bytes.
			foreach (char c in Environment.MachineName.ToUpperInvariant())
			{
				// The multiply wraps modulo 2^32 in the default unchecked context. For a name of
				// just "A" (65), 2166136261 ^ 65 = 0x811C9D84, and multiplying by 16777619 gives
				// 0xC40BF6CC (3289118412).
				hash = (hash ^ c) * 16777619;
			}
			return hash;
		}

		/// <summary>
		/// With ExactSpelling the runtime looks for the plain export name and never an A or W
		/// suffixed one, and CharSet.Ansi passes each string as a narrow char pointer.
		/// </summary>
		static class Native32
		{
			const string Dll = "lsapiw32.dll";
			[DllImport(Dll, CharSet = CharSet.Ansi, ExactSpelling = true)] public static extern uint VLSerrorHandle(int flag);
			[DllImport(Dll, CharSet = CharSet.Ansi, ExactSpelling = true)] public static extern uint VLSsetFileName(VLS_FILE_TYPE fileType, string path, string contents, long length);
			[DllImport(Dll, CharSet = CharSet.Ansi, ExactSpelling = true)] public static extern uint VLSinitialize();
			[DllImport(Dll, CharSet = CharSet.Ansi, ExactSpelling = true)] public static extern uint VLScleanup();
			[DllImport(Dll, CharSet = CharSet.Ansi, ExactSpelling = true)] public static extern uint VLSsetBroadcastInterval(int interval);
			[DllImport(Dll, CharSet = CharSet.Ansi, ExactSpelling = true)] public static extern uint VLSsetHostIdFunc(IntPtr hostIdFunc);
			[DllImport(Dll, CharSet = CharSet.Ansi, ExactSpelling = true)] public static extern uint VLScontrolRemoteSession(int flag);
			[DllImport(Dll, CharSet = CharSet.Ansi, ExactSpelling = true)] public static extern uint VLSsetContactServer(string server);
			[DllImport(Dll, CharSet = CharSet.Ansi, ExactSpelling = true)] public static extern uint LSRequest(string licenceSystem, string publisher, string feature, string version, ref int units, string logComment, IntPtr challenge, ref int handle);
			[DllImport(Dll, CharSet = CharSet.Ansi, ExactSpelling = true)] public static extern uint LSRelease(int handle, int units, string logComment);
		}

		/// <summary>
		/// Must stay in step with Native32, entry for entry, since the wrappers call both with the
		/// same arguments.
		/// </summary>
		static class Native64
		{
			const string Dll = "lsapiw64.dll";
			[DllImport(Dll, CharSet = CharSet.Ansi, ExactSpelling = true)] public static extern uint VLSerrorHandle(int flag);
			[DllImport(Dll, CharSet = CharSet.Ansi, ExactSpelling = true)] public static extern uint VLSsetFileName(VLS_FILE_TYPE fileType, string path, string contents, long length);
			[DllImport(Dll, CharSet = CharSet.Ansi, ExactSpelling = true)] public static extern uint VLSinitialize();
			[DllImport(Dll, CharSet = CharSet.Ansi, ExactSpelling = true)] public static extern uint VLScleanup();
			[DllImport(Dll, CharSet = CharSet.Ansi, ExactSpelling = true)] public static extern uint VLSsetBroadcastInterval(int interval);
			[DllImport(Dll, CharSet = CharSet.Ansi, ExactSpelling = true)] public static extern uint VLSsetHostIdFunc(IntPtr hostIdFunc);
			[DllImport(Dll, CharSet = CharSet.Ansi, ExactSpelling = true)] public static extern uint VLScontrolRemoteSession(int flag);
			[DllImport(Dll, CharSet = CharSet.Ansi, ExactSpelling = true)] public static extern uint VLSsetContactServer(string server);
			[DllImport(Dll, CharSet = CharSet.Ansi, ExactSpelling = true)] public static extern uint LSRequest(string licenceSystem, string publisher, string feature, string version, ref int units, string logComment, IntPtr challenge, ref int handle);
			[DllImport(Dll, CharSet = CharSet.Ansi, ExactSpelling = true)] public static extern uint LSRelease(int handle, int units, string logComment);
		}
	}
}
