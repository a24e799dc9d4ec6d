/* Stand-in for the OPC toolkit DLL OLEPCS and for winmm's timeGetTime (Windows DLLs, not to be
 * had here). It keeps the tags and the write callback, prints each call as an OPC client would
 * see it, and has one entry, ClientWrite, that plays an OPC client writing a tag. Its licence
 * call, Deactivate30MinTimer, always refuses. Built with gcc into libolepcs.so; Mono finds it
 * through the dllmap in OPCServerNet.exe.config. */
#include <stdio.h>
#include <string.h>
#include <time.h>

typedef struct { unsigned short vt, r1, r2, r3; union { double dblVal; long long llVal; int lVal; float fltVal; short iVal; unsigned short uiVal; void *p[2]; }; } VARIANT;
typedef void (*WriteCallback)(int handle, VARIANT *value, int *deviceError);
enum { VT_I2 = 2, VT_I4 = 3, VT_R4 = 4, VT_R8 = 5, VT_BOOL = 11, VT_UI2 = 18 };

#define MAXTAGS 1024
static char names[MAXTAGS][101];
static VARIANT values[MAXTAGS];
static int used[MAXTAGS], writable[MAXTAGS];
static WriteCallback writeCallback;

static void show(const char *call, int handle, VARIANT v) {
    printf("OLEPCS %s %d %s = ", call, handle, handle > 0 && handle < MAXTAGS ? names[handle] : "");
    switch (v.vt) {
    case VT_I2: case VT_BOOL: printf("%d (I2)\n", v.iVal); break;
    case VT_UI2: printf("%u (UI2)\n", v.uiVal); break;
    case VT_I4: printf("%d (I4)\n", v.lVal); break;
    case VT_R4: printf("%g (R4)\n", v.fltVal); break;
    case VT_R8: printf("%g (R8)\n", v.dblVal); break;
    default: printf("(vt %d)\n", v.vt);
    }
    fflush(stdout);
}

static int say(const char *call, int result) { printf("OLEPCS %s -> %d\n", call, result); fflush(stdout); return result; }

int SetVendorInfo(unsigned char *info) { return say("SetVendorInfo", 1); }
int InitWTOPCsvr(unsigned char *clsid, int rate) { return say("InitWTOPCsvr", 1); }
int ResetServerRate(int rate) { return say("ResetServerRate", 1); }
int UpdateRegistry(unsigned char *clsid, unsigned char *name, unsigned char *descr, unsigned char *path) { return say("UpdateRegistry", 1); }
int UnregisterServer(unsigned char *clsid, unsigned char *name) { return say("UnregisterServer", 1); }
int EnableWriteNotification(WriteCallback callback, int convertToNative) { writeCallback = callback; return say("EnableWriteNotification", 1); }
int EnableUnknownItemNotification(void *callback) { return say("EnableUnknownItemNotification", 1); }
int NumbrClientConnections(void) { return say("NumbrClientConnections", 0); }
void RequestDisconnect(void) { say("RequestDisconnect", 0); }
int Deactivate30MinTimer(const char *sn) { return say("Deactivate30MinTimer", 0); }

int CreateTag(unsigned char *name, VARIANT value, short quality, int isWritable) {
    int h;
    for (h = 1; h < MAXTAGS && used[h]; h++) ;
    if (h == MAXTAGS) return say("CreateTag", 0);
    used[h] = 1; writable[h] = isWritable != 0; values[h] = value;
    strncpy(names[h], (const char *)name, 100);
    show("CreateTag", h, value);
    return h;
}

int UpdateTag(int handle, VARIANT value, short quality) {
    if (handle <= 0 || handle >= MAXTAGS || !used[handle]) return say("UpdateTag", 0);
    values[handle] = value;
    show("UpdateTag", handle, value);
    return 1;
}

int RemoveTag(int handle) {
    if (handle <= 0 || handle >= MAXTAGS || !used[handle]) return say("RemoveTag", 0);
    used[handle] = 0;
    printf("OLEPCS RemoveTag %d %s\n", handle, names[handle]); fflush(stdout);
    return 1;
}

/* An OPC client writes a tag: the kept callback gets the value; returns the device error. */
int ClientWrite(int handle, double value) {
    VARIANT v = { VT_R8 };
    int deviceError = -1;
    v.dblVal = value;
    if (!writeCallback || handle <= 0 || handle >= MAXTAGS || !used[handle] || !writable[handle]) return say("ClientWrite refused", -1);
    writeCallback(handle, &v, &deviceError);
    return say("ClientWrite", deviceError);
}

/* winmm: milliseconds, counted from the first call. */
long long timeGetTime(void) {
    static struct timespec start;
    struct timespec now;
    if (!start.tv_sec) clock_gettime(CLOCK_MONOTONIC, &start);
    clock_gettime(CLOCK_MONOTONIC, &now);
    return (now.tv_sec - start.tv_sec) * 1000LL + (now.tv_nsec - start.tv_nsec) / 1000000;
}
