/*
 * Checks whether named features are licensed through a native licensing library and caches each
 * result by feature key. The static SentinelLicence entry points validate their input and delegate
 * to one shared Implementation. That object initialises the library once, then requests and
 * releases one unit per feature from each configured server until one succeeds. Native calls are
 * serialised by a named mutex tied to the current process id, and a static lock object guards the
 * in-memory cache. Results go back into the caller's FeatureLicence array, either as cached copies
 * or as updates to the elements themselves.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Threading;
using System.Runtime.InteropServices;
using System.Security.Permissions;
using Microsoft.Win32;
using System.Reflection;
using Talbenor.Licencing;

namespace Talbenor.Licencing
{
	internal class SentinelLicence
	{
		/// <summary>
		/// All state lives in this one static instance, so every caller in the AppDomain shares one
		/// cache and one initialisation.
		/// </summary>
		static Implementation impl = new Implementation();

		private class Implementation
		{
			/// <summary>
			/// The path properties stay null until Initialise finds the matching file or folder.
			/// </summary>
			public string LicencePath
			{
				get
				{
					return strLicencePath;
				}
			}
			public string SISFolderPath
			{
				get
				{
					return strSISFolderPath;
				}
			}
			public string SISLicencePath
			{
				get
				{
					return strSISLicencePath;
				}
			}

			/// <summary>
			/// Runs VLScleanup only if VLSinitialize succeeded (init_status 0); any exception is
			/// swallowed, because an exception escaping a finalizer ends the process.
			/// </summary>
			~Implementation()
			{
				try 
				{
					if(init_status == 0)
					{
						uint status = SentinelLicenceAPI.VLScleanup();
					}
				}
				catch
				{
					return;
				}
			}

			public void CheckLicences(FeatureLicence[] features, string strLicencePath, string strLicenceServerList)
			{
				CheckLicences(features, strLicencePath, strLicenceServerList, false);
			} 

			/// <summary>
			/// Initialise runs first and must finish before the mutex below is taken, because
			/// Initialise itself takes LockObj and then this same mutex.
			/// </summary>
			public void CheckLicences(FeatureLicence[] features, string strLicencePath, string strLicenceServerList, bool forceReTest)
			{
				Initialise();

				// Without forceReTest, each cached feature replaces the caller's array element
				// with a fresh copy, and the native check is skipped only if every feature was
				// cached; if even one is missing, all features are requested again.
				if (!forceReTest)
				{
					lock (LockObj)
					{
						bool bAllLicencesAreCached = true;

						for (int i = 0; i < features.Length; ++i)
						{
							FeatureLicence pCachedLicence;
							if (licences.TryGetValue(features[i].Key, out pCachedLicence))
							{
								features[i] = pCachedLicence.Copy();
							}
							else
							{
								bAllLicencesAreCached = false;
							}
						}
						if (bAllLicencesAreCached)
							return;
					}
				}

				// The mutex name embeds the process id, so it serialises native calls only among
				// threads of this process; WaitOne comes before try, so ReleaseMutex runs only
				// after a wait that succeeded.
				Mutex procMutex = GetNamedMutex();
				procMutex.WaitOne();
				try
				{

					uint nStatus = LS_SUCCESS;
					String[] arrLicenceServerList = null;

					// Servers are separated by '~': "a~~b~" yields a, empty, b, empty, and the
					// empty entries are skipped below.
					if(!String.IsNullOrEmpty(strLicenceServerList))
					{
						arrLicenceServerList = strLicenceServerList.Split(new char[]{'~'});
					}
					else
					{
						arrLicenceServerList = new string[] {LicConst.VLS_STANDALONE};
					}

					foreach (FeatureLicence l in features)
					{
						// Validation happens inside the loop, so features before an invalid one
						// have already been requested and cached when the ArgumentException is
						// thrown.
						if (String.IsNullOrEmpty(l.Feature))
						{
							throw new ArgumentException("FeatureName not specified", "features");
						}
						if (String.IsNullOrEmpty(l.Version))
						{
							throw new ArgumentException("Version not specified", "features");
						}

						// Standalone entries, 'no-net' or 'no_net' in any letter case, are tried
						// at most once per feature even if the list repeats them.
						bool bLocalTested = false;

						foreach (String sLicenceServer in arrLicenceServerList)
						{
							if (String.IsNullOrEmpty(sLicenceServer))
							{
								continue;
							}
							if(String.Compare(sLicenceServer, LicConst.VLS_STANDALONE , true) == 0 || String.Compare(sLicenceServer, "no_net", true) == 0 )
							{
								if (bLocalTested)
								{
									continue;
								}
								bLocalTested = true;
							}
							// The contact server is library-wide state, so it is set again before
							// every request.
							nStatus = SentinelLicenceAPI.VLSsetContactServer(sLicenceServer);
							if (nStatus != LS_SUCCESS)
							{	
								throw new Exception(String.Format("VLSsetContactServer failed with code {0}", nStatus));
							}

							int nQuantity = 1;

							int nLicenceHandle = 0;

							nStatus = SentinelLicenceAPI.LSRequest(
								"LS_ANY", //strLicServ
								"Talbenor", //strProject,
								l.Feature,
								l.Version,			
								ref nQuantity,
								null,
								IntPtr.Zero,
								ref nLicenceHandle);

							// The status is stored even on success; ErrorString is written only in
							// the generic-failure branch, so in every other case it keeps its
							// earlier value.
							l.ErrorCode = nStatus;

							if(nStatus == LS_SUCCESS)
							{
								l.LicCheckResult = LicCheckResultEnum.eLicCheckResultSuccess;
							}
							else if (nStatus == LicConst.VLS_NO_SUCH_FEATURE)
							{
								l.LicCheckResult = LicCheckResultEnum.eLicCheckResulFailLicNotFound;
							}
							else if (nStatus == LicConst.LS_LICENSE_EXPIRED)
							{
								l.LicCheckResult = LicCheckResultEnum.eLicCheckResultFailLicExpired;
							}
							else if (nStatus == LicConst.VLS_TRIAL_LIC_EXHAUSTED)
							{
								l.LicCheckResult = LicCheckResultEnum.eLicCheckResultFailTrialLicExpired;
							}
							else
							{
								l.LicCheckResult = LicCheckResultEnum.eLicCheckResultFailOtherErr;
								l.ErrorString = String.Format("LSRequest(\"{0}\", \"{1}\") failed: error {2}", l.Feature, l.Version, nStatus);
							}

							// A cached success is never overwritten by a later failure, while a
							// cached failure is replaced by the newest result; storing copies
							// keeps later changes to the caller's object out of the cache.
							lock (LockObj)
							{
								if (licences.ContainsKey(l.Key))
								{
									if (licences[l.Key].LicCheckResult != LicCheckResultEnum.eLicCheckResultSuccess)
										licences[l.Key] = l.Copy();
								}
								else
									licences.Add(l.Key, l.Copy());
							}

							if (nLicenceHandle != 0) // shouldn't usually happen, but it can if err is VLS_NO_MORE_CLIENTS
							{
								// The unit is handed back at once, so the check holds no licence
								// afterwards; a release failure throws, and the finally block
								// still frees the mutex.
								nStatus = SentinelLicenceAPI.LSRelease(nLicenceHandle, 1, "");
								if (nStatus != LS_SUCCESS)
								{
									throw new Exception(String.Format("LSRelease failed with code {0}", nStatus));
								}
							}

							// On failure the next server is tried; if all of them fail, l keeps
							// the result from the last server tried.
							if (l.LicCheckResult == LicCheckResultEnum.eLicCheckResultSuccess) // if successful, can stop trying
								break;

						} // foreach server to try
					} // foreach feature

				}
				finally
				{
					procMutex.ReleaseMutex();
				}
			}

			public void ClearCache()
			{
				// After this, the next CheckLicences call without forceReTest queries the library
				// again.
				licences.Clear();
			}

			public void Initialise()
			{
				lock (LockObj)
				{
					// MaxValue means no attempt yet; init_status is set to LS_NO_SUCCESS before
					// any work, so a failed attempt is not retried and later calls skip this
					// block.
					if (init_status == UInt32.MaxValue)
					{
						init_status = LS_NO_SUCCESS; // default - should get overwritten if success

						// The lock order here is LockObj and then the mutex, the reverse of
						// CheckLicences; keep the Initialise call at the start of CheckLicences,
						// before its mutex, when changing either method.
						Mutex procMutex = GetNamedMutex();
						procMutex.WaitOne();
						try
						{
							UInt32 nStatus;

							// Check error handler:
							nStatus = SentinelLicenceAPI.VLSerrorHandle(LicConst.VLS_OFF);
							if (nStatus != 0)
							{
								throw new Exception(String.Format("VLSerrorHandle failed: error {0}", nStatus));
							}

							string strLicencePath = GetLicencePath();
							string strSISFolderPath = GetSISFolderPath();
							// A file beside this assembly takes priority; the installed folder is
							// used only without it, and its path from GetSISFolderPath already
							// ends in a backslash, so the plain concatenation below is valid.
							if (File.Exists(strLicencePath))
							{
								// Set file name for testing:
								nStatus = SentinelLicenceAPI.VLSsetFileName(VLS_FILE_TYPE.VLS_LSERVRC, strLicencePath, null, 0L);
								if (nStatus != LS_SUCCESS)
								{
									throw new Exception(String.Format("VLSsetFileName(\"{0}\") failed: error {1}", strLicencePath, nStatus));
								}
								this.strLicencePath = strLicencePath;
							}
							else if(Directory.Exists(strSISFolderPath)) 
							{
								strLicencePath = strSISFolderPath + @"Talbenor.lservrc";
								if (File.Exists(strLicencePath))
								{
									nStatus = SentinelLicenceAPI.VLSsetFileName(VLS_FILE_TYPE.VLS_LSERVRC, strLicencePath, null, 0L);
									if(nStatus != LS_SUCCESS)
									{
										throw new Exception(String.Format("VLSsetFileName(\"{0}\") failed: error {1}", strLicencePath, nStatus));
									}
								}
								// Both fields are set whenever the folder exists, even if the file
								// inside is absent and VLSsetFileName was skipped; IsLicenced
								// still tries that path.
								this.strSISFolderPath = strSISFolderPath;
								this.strSISLicencePath = strLicencePath;
							}

							// Initialise VLS:
							for (int ninitialisationAttempts = 0; ninitialisationAttempts < 4; ++ninitialisationAttempts)
							{
								// At most four attempts, with a 250 ms sleep after each failure,
								// so if all of them fail the wait before the exception is 4 × 250
								// = 1000 ms.
								init_status = SentinelLicenceAPI.VLSinitialize();
								if (init_status == LS_SUCCESS)
								{
									break;
								}
								Thread.Sleep(250);
							}
							if (init_status != LS_SUCCESS)
							{
								throw new Exception(String.Format("VLSinitialize failed: error {0}", init_status));
							}

							// Set broadcast interval:
							nStatus = SentinelLicenceAPI.VLSsetBroadcastInterval(0);
							if (nStatus != LS_SUCCESS)
							{
								throw new Exception(String.Format("VLSsetBroadcastInterval failed: error {0}", nStatus));
							}

							// Set lock function:
							CustomLockDel = SentinelLicenceAPI.GetCustomLock;
							IntPtr ip = Marshal.GetFunctionPointerForDelegate(CustomLockDel);
							nStatus = SentinelLicenceAPI.VLSsetHostIdFunc(ip);
							if (nStatus != LS_SUCCESS)
							{
								throw new Exception(String.Format("VLSsetHostIdFunc failed: error {0}", nStatus));
							}

							// Set remote session control:
							nStatus = SentinelLicenceAPI.VLScontrolRemoteSession(LicConst.VLS_OFF);
							if (nStatus != LS_SUCCESS)
							{
								throw new Exception(String.Format("VLScontrolRemoteSession failed: error {0}", nStatus));
							}
						}
						catch (Exception ex)
						{
							// Leaves the instance in the failed state, writes the message to debug
							// output and rethrows with the original stack.
							init_status = LS_NO_SUCCESS;
							Debug.Print(ex.Message);
							throw;
						}
						finally
						{
							procMutex.ReleaseMutex();
						}
					}
				}
			}

			private static string GetLicencePath()
			{
				// The local path of the file URI is absolute, with the platform's separators.
				string strFileName = new Uri(Assembly.GetExecutingAssembly().CodeBase).LocalPath;
				// Gives the assembly's own directory plus a fixed file name; Initialise checks
				// whether the file exists.
				return Path.Combine(Path.GetDirectoryName(strFileName), @"Talbenor.lservrc");
			}

			private static Mutex GetNamedMutex()
			{
				// Each call creates a new Mutex object, but all objects with this name open the
				// same OS mutex.
				string strProcessMutexName = String.Format("Talbenor.SentinelRMS.{0}", Process.GetCurrentProcess().Id);
				return new Mutex(false, strProcessMutexName);
			}

			private static string GetSISFolderPath()
			{
				// Install keys are read from newest to oldest, each first in the native location
				// and then under Wow6432Node; Registry.GetValue returns null for a missing key,
				// which the IsNullOrEmpty tests treat as not found.
				string strSISFolderPath = null;

				// Versions 9, 8 and 7 trial can be linked with the same trial licence file:
				strSISFolderPath = (string)Registry.GetValue("HKEY_LOCAL_MACHINE\\SOFTWARE\\Talbenor\\SisDesktop\\9.0\\InstallPath", 
					null, null);
				if (String.IsNullOrEmpty(strSISFolderPath))
				{
					strSISFolderPath = (string)Registry.GetValue("HKEY_LOCAL_MACHINE\\SOFTWARE\\Wow6432Node\\Talbenor\\SisDesktop\\9.0\\InstallPath", 
						null, null);

					if (String.IsNullOrEmpty(strSISFolderPath))
					{
						strSISFolderPath = (string)Registry.GetValue("HKEY_LOCAL_MACHINE\\SOFTWARE\\Talbenor\\SisDesktop\\8.0\\InstallPath", 
							null, null);

						if (String.IsNullOrEmpty(strSISFolderPath))
						{
							strSISFolderPath = (string)Registry.GetValue("HKEY_LOCAL_MACHINE\\SOFTWARE\\Wow6432Node\\Talbenor\\SisDesktop\\8.0\\InstallPath", 
								null, null);

							if (String.IsNullOrEmpty(strSISFolderPath))
							{
								strSISFolderPath = (string)Registry.GetValue("HKEY_LOCAL_MACHINE\\SOFTWARE\\Talbenor\\SisDesktop\\7.1\\InstallPath", 
									null, null);
								if (String.IsNullOrEmpty(strSISFolderPath))
								{
									strSISFolderPath = (string)Registry.GetValue("HKEY_LOCAL_MACHINE\\SOFTWARE\\Wow6432Node\\Talbenor\\SisDesktop\\7.1\\InstallPath", 
										null, null);

									if (String.IsNullOrEmpty(strSISFolderPath))
									{
										// The last fallback reads the open command of the document
										// file association and cuts it back to the program's
										// folder.
										strSISFolderPath = (string)Registry.GetValue("HKEY_CLASSES_ROOT\\Talbenor.Document\\shell\\open\\command", null, null);
										if (!String.IsNullOrEmpty(strSISFolderPath))
										{
											int nSlashIndex = strSISFolderPath.LastIndexOf('\\');
											if (nSlashIndex >= 0)
											{
												// Example: for "C:\A\b.exe" "%1" the last backslash
												// is at index 5, so Substring(0, 6) keeps "C:\A\ and
												// Substring(1) drops the quote, leaving C:\A\.
												if(strSISFolderPath[0] == '"')	// starts with a string e.g. C:\Program Files\Talbenor SIS Desktop 7 (trial)\sisw.exe" "%1"
												{
													strSISFolderPath = strSISFolderPath.Substring(0, nSlashIndex + 1);
													strSISFolderPath = strSISFolderPath.Substring(1);
												}
												else // no string - e.g. C:\Program Files\Talbenor SIS Desktop 9 (trial)\sisw.exe %1
												{
													// Example: for C:\A\b.exe %1 the last backslash is
													// at index 4, which gives C:\A; the trailing
													// backslash is added further down.
													strSISFolderPath = strSISFolderPath.Substring(0, nSlashIndex);
												}													
											}
											else
											{
												// A command with no backslash yields an empty
												// string, which Initialise then treats as no folder.
												strSISFolderPath = String.Empty;
											}
										}
									}
								}
							}
						}
					}
				}



				if (!String.IsNullOrEmpty(strSISFolderPath))
				{
					// A trailing backslash is added so that Initialise can append the file name
					// directly; null and empty values pass through unchanged.
					if (!strSISFolderPath.EndsWith(@"\"))
					{
						strSISFolderPath += @"\";
					}
				}

				return strSISFolderPath;
			}

			/// <summary>
			/// Keyed by FeatureLicence.Key; it holds copies, never the callers' own objects.
			/// </summary>
			Dictionary<string, FeatureLicence> licences = new Dictionary<string,FeatureLicence>();
			static readonly object LockObj = new Object();

			const UInt32 LS_SUCCESS = 0;
			const UInt32 LS_NO_SUCCESS = 0xC800100F;

			/// <summary>
			/// MaxValue means not attempted, LS_SUCCESS means the library is initialised, and any
			/// other value means an attempt failed.
			/// </summary>
			UInt32 init_status = UInt32.MaxValue;

			/// <summary>
			/// Set by Initialise: either the app-folder path or the installed-folder pair gets a
			/// value, never both.
			/// </summary>
			private string strLicencePath = null;
			private string strSISFolderPath = null;
			private string strSISLicencePath = null;

			private CustomLockFuncPtr CustomLockDel = null;

			private delegate uint CustomLockFuncPtr();

		}

		public static bool is64BitProcess()
		{
			// IntPtr is 8 bytes in a 64-bit process and 4 bytes in a 32-bit process.
			return (IntPtr.Size == 8);
		}

		public void ClearLicenceCache()
		{
			// This is an instance method, but it clears the cache shared by all callers, because
			// impl is static.
			impl.ClearCache();
		}

		public static void IsLicenced(FeatureLicence[] Features, string LicenceServer)
		{
			if (Features == null)
			{
				throw new ArgumentException("Features cannot be null", "Features");
			}
			
			if (Features.Length == 0)
			{
				throw new ArgumentException("Features cannot be empty", "Features");
			}
			
			if (String.IsNullOrEmpty(LicenceServer))
			{
				throw new ArgumentException("LicenceServer is null or empty", "LicenceServer");
			}

			// LicenceServer may be a single server or a '~'-separated list; cached results are
			// allowed, and the checks above throw before any library call.
			impl.CheckLicences(Features, null, LicenceServer);
		}

		/// <summary>
		/// Tries the application-folder file, then the installed product's file. Only if neither is
		/// present or succeeds, and the flag allows it, it tries TALBENOR_LICENCE_SERVER_LIST.
		/// </summary>
		public static void IsLicenced(FeatureLicence[] Features, bool DoNetworkLicCheckIfSISLicUnsuccessful)
		{
			if (Features == null)
			{
				throw new ArgumentException("Features cannot be null", "Features");
			}

			if (Features.Length == 0)
			{
				throw new ArgumentException("Features cannot be empty", "Features");
			}

			// Initialise must run before the three properties are read, because it is what fills
			// them.
			impl.Initialise();
			string strLocalLicenceFilePath = impl.LicencePath;
			string SISLicencePath = impl.SISLicencePath;
			string SISFolderPath = impl.SISFolderPath;

			if (!String.IsNullOrEmpty(strLocalLicenceFilePath))
			{
				// With an app-folder file, its result is final: the method returns whether or not
				// any feature succeeded.
				impl.CheckLicences(Features, strLocalLicenceFilePath, null);
				return;
			}

			if (!String.IsNullOrEmpty(SISLicencePath))
			{
				impl.CheckLicences(Features, SISLicencePath, null);

				// One successful feature is enough to return here, even if the others failed.
				foreach (FeatureLicence f in Features)
				{
					if (f.LicCheckResult == LicCheckResultEnum.eLicCheckResultSuccess)
					{
						return;
					}
				}
			}

			if (DoNetworkLicCheckIfSISLicUnsuccessful == false)
				return;

			string strLicenceServerList = Environment.GetEnvironmentVariable("TALBENOR_LICENCE_SERVER_LIST");
			if (String.IsNullOrEmpty(strLicenceServerList))
			{
				if (!String.IsNullOrEmpty(SISLicencePath))
					throw new Exception(String.Format("The licence check using the licence file \"{0}\" was unsuccessful, and the TALBENOR_LICENCE_SERVER_LIST environment variable was not set, so cannot fall-back to network licensing.", SISLicencePath));

				if (!String.IsNullOrEmpty(SISFolderPath))
					throw new Exception(String.Format("No local licence file was found (in this application folder), nor at \"{0}\", and the TALBENOR_LICENCE_SERVER_LIST environment variable was not set, so cannot use either local or network licensing.", SISFolderPath));

				throw new Exception("No local licence file was found (in this application folder), and the TALBENOR_LICENCE_SERVER_LIST environment variable was not set, so cannot use either local or network licensing.");
			}

			// If Fall-through code - try the TALBENOR_LICENCE_SERVER_LIST environment variable IP/host address list:
			if (String.Compare(strLicenceServerList, LicConst.VLS_STANDALONE, true) == 0 || String.Compare(strLicenceServerList, "no_net", true) == 0)
			{
				if (!String.IsNullOrEmpty(SISLicencePath))
					throw new Exception(String.Format("The licence check using the licence file \"{0}\" was unsuccessful, and the value of the TALBENOR_LICENCE_SERVER_LIST environment variable was 'no-net', so cannot fall-back to network licensing.", SISLicencePath));

				if (!String.IsNullOrEmpty(SISFolderPath))
					throw new Exception(String.Format("No local licence file was found (in this application folder), nor at \"{0}\", and the value of the TALBENOR_LICENCE_SERVER_LIST environment variable was 'no-net', so cannot use either local or network licensing.", SISFolderPath));

				throw new Exception("No local licence file was found (in this application folder), and the value of the TALBENOR_LICENCE_SERVER_LIST environment variable was 'no-net', so cannot use either local or network licensing.");
			}

			// forceReTest is needed because the file check above may already have cached every
			// feature, and a normal call would then return those cached failures without
			// contacting any server.
			impl.CheckLicences(Features, null, strLicenceServerList, true);
		}
	}
}
