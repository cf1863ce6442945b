/*
 * Stand-in for the Sentinel RMS licence client (lsapiw64.dll on Windows), which can't be had here.
 * Built by SentinelRMS.csproj with gcc into liblsapiw64.so; Mono finds it beside the assembly that
 * imports "lsapiw64.dll" (002 Talbenor.Applications.Licensing, 004 Talbenor.Licencing).
 * It holds the entry points those libraries call. Like a licence server that holds no licence, it
 * answers every LSRequest with VLS_NO_SUCH_FEATURE (18) and grants no handle; the set-up calls succeed.
 */
#include <stdint.h>

#define LS_SUCCESS 0u
#define VLS_NO_SUCH_FEATURE 18u

unsigned int LSRequest(const char *licenseSystem, const char *publisher, const char *feature,
                       const char *version, int *unitsReqd, const char *logComment,
                       void *challenge, unsigned int *handle)
{
    return VLS_NO_SUCH_FEATURE;
}

unsigned int LSRelease(unsigned int handle, int units, const char *logComment) { return LS_SUCCESS; }
unsigned int VLSinitialize(void) { return LS_SUCCESS; }
unsigned int VLScleanup(void) { return LS_SUCCESS; }
unsigned int VLSerrorHandle(int flag) { return LS_SUCCESS; }
unsigned int VLSsetFileName(int fileType, const char *path, const char *contents, int64_t length) { return LS_SUCCESS; }
unsigned int VLSsetContactServer(const char *server) { return LS_SUCCESS; }
unsigned int VLSsetServerPort(int port) { return LS_SUCCESS; }
unsigned int VLSsetBroadcastInterval(int interval) { return LS_SUCCESS; }
unsigned int VLSdisableAutoTimer(unsigned int handle, int state) { return LS_SUCCESS; }
unsigned int VLScontrolRemoteSession(int flag) { return LS_SUCCESS; }
unsigned int VLSsetHostIdFunc(void *hostIdFunc) { return LS_SUCCESS; }
