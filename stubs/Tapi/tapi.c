/* Stand-in for Windows TAPI under Mono: tapi32.dll (the line API that 017 calls) and the vendor
   TAPI service providers (the TSPI_* entry points that 006, 007, 030, 032 and 034 load), with the
   kernel32 calls those make to load a provider and to wait on TAPI's event. It is a small switch
   of its own: the lines are listed in TAPI_STANDIN_LINES ("201=Anna Berg,202,203"; default
   201-204), the provider name in TAPI_STANDIN_PROVIDER. Calls between the lines ring, connect,
   hold, transfer, forward and clear, and each change is reported to whoever opened the line, as
   TAPI reports it (TSPI: the line callback and the completion callback; tapi32: the messages of
   lineGetMessage). Handles are 32-bit values, as the VB declarations take them.
   A provider set up for one line only (TSPI_providerInit without TSPI_providerEnumDevices, like
   the Cisco CME provider) takes its line number from the setup the driver writes to the registry
   (Mono keeps HKLM in files and writes them about 3 s after a change, so it waits for that).
   Build: gcc -shared -fPIC -o bin/libtapi-standin.so stubs/Tapi/tapi.c -lpthread */
#define _GNU_SOURCE
#include <pthread.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/stat.h>
#include <time.h>
#include <unistd.h>
#include <dlfcn.h>

typedef int32_t I;
typedef void (*LINEEVENT)(I htLine, I htCall, I msg, I p1, I p2, I p3);
typedef void (*COMPLETION)(I req, I result);

enum { LINE_ADDRESSSTATE = 0, LINE_CALLINFO = 1, LINE_CALLSTATE = 2, LINE_LINEDEVSTATE = 8, LINE_REPLY = 12,
       LINE_NEWCALL = 500 };
enum { IDLE = 1, OFFERING = 2, DIALTONE = 8, DIALING = 0x10, RINGBACK = 0x20, BUSY = 0x40, CONNECTED = 0x100,
       PROCEEDING = 0x200, ONHOLD = 0x400, ONHOLDPENDTRANSFER = 0x2000, DISCONNECTED = 0x4000 };
#define ERR_BADDEVICEID ((I)0x80000002)
#define ERR_INVALCALLHANDLE ((I)0x80000018)
#define ERR_INVALCALLSTATE ((I)0x8000001C)
#define ERR_INVALLINEHANDLE ((I)0x8000002B)
#define ERR_INVALPOINTER ((I)0x80000035)
#define ERR_OPERATIONUNAVAIL ((I)0x80000049)
#define ERR_STRUCTURETOOSMALL ((I)0x8000004D)

/* The fixed parts of the structures as the drivers declare them (017 TapiCommon.vb). */
typedef struct { I total, needed, used, lineDeviceID, addressSize, addressOffset, f[38]; } ADDRESSCAPS;
typedef struct { I total, needed, used, providerInfoSize, providerInfoOffset, switchInfoSize, switchInfoOffset,
                 permanentLineID, lineNameSize, lineNameOffset, stringFormat, addressModes, numAddresses,
                 bearerModes, maxRate, mediaModes, f[43]; } DEVCAPS;
typedef struct { I total, needed, used, hLine, lineDeviceID, addressID, bearerMode, rate, mediaMode, appSpecific,
                 callID, relatedCallID, callParamFlags, callStates, monitorDigitModes, monitorMediaModes, dial[4],
                 origin, reason, completionID, numOwners, numMonitors, countryCode, trunk,
                 callerIDFlags, callerIDSize, callerIDOffset, callerIDNameSize, callerIDNameOffset,
                 calledIDFlags, calledIDSize, calledIDOffset, calledIDNameSize, calledIDNameOffset,
                 connectedIDFlags, connectedIDSize, connectedIDOffset, connectedIDNameSize, connectedIDNameOffset,
                 f[35]; } CALLINFO; /* 77 DWORDs */
typedef struct { I total, needed, used, callState, callStateMode, callPrivilege, callFeatures, devSpecificSize,
                 devSpecificOffset; } CALLSTATUS;
typedef struct { I total, needed, used, numInUse, numActiveCalls, numOnHoldCalls, numOnHoldPendCalls,
                 addressFeatures, numRingsNoAnswer, forwardNumEntries, forwardSize, forwardOffset, f[4],
                 forwardMode, callerAddressSize, callerAddressOffset, destCountryCode, destAddressSize,
                 destAddressOffset; } ADDRESSSTATUS;
typedef struct { I total, needed, used, numOpens, openMediaModes, numActiveCalls, numOnHoldCalls,
                 numOnHoldPendCalls, lineFeatures, numCallCompletions, ringMode, signalLevel, batteryLevel,
                 roamMode, devStatusFlags, f[7]; } DEVSTATUS;
typedef struct { I total, numEntries, forwardMode, callerAddressSize, callerAddressOffset, destCountryCode,
                 destAddressSize, destAddressOffset; } FORWARDLIST;
typedef struct { I total, needed, used, options, hEvent, completionKey; } INITEXPARAMS;
typedef struct { I hDevice, messageID, callbackInstance, p1, p2, p3; } LINEMESSAGE;

#define MAXLINES 64
#define MAXCALLS 512
#define MAXMSG 1024
typedef struct {
    char number[32], name[64], fwd[32];
    int fwdOn;
    int tspiOpen; I htLine; LINEEVENT proc;   /* opened through TSPI_lineOpen */
    int appOpen; I instance;                  /* opened through lineOpen; hLine is index + 1 */
} LINE;
typedef struct {
    int used, line, state, peer, callId;
    I ht;                                     /* the TSPI client's handle of the call */
    int origin, reason, consultOf;
    char caller[32], callerName[64], called[32], calledName[64], connected[32], connectedName[64];
} CALL;                                       /* the handle of call i is i */

static pthread_mutex_t mx = PTHREAD_MUTEX_INITIALIZER;
static pthread_cond_t cv = PTHREAD_COND_INITIALIZER;
static LINE lines[MAXLINES];
static int nLines = -1;
static CALL calls[MAXCALLS];
static int nextCallId = 1;
static char provider[128] = "TAPI stand-in";
static COMPLETION completion;
static int providerLines = -1;                /* a one-line provider: its line, else -1 */
static int enumerated;
static LINEMESSAGE msgs[MAXMSG];
static int msgHead, msgTail, appOn;
static I nextRequest = 1;

/* Events wait in a queue that one thread delivers, a little apart, as a PBX's would come. */
typedef struct { int kind; void *fn; I a[6]; } EVENT;
static EVENT events[MAXMSG];
static int evHead, evTail, worker;

static void *deliver(void *unused) {
    for (;;) {
        pthread_mutex_lock(&mx);
        while (evHead == evTail) pthread_cond_wait(&cv, &mx);
        EVENT e = events[evHead];
        evHead = (evHead + 1) % MAXMSG;
        pthread_mutex_unlock(&mx);
        if (e.kind == 0) ((LINEEVENT)e.fn)(e.a[0], e.a[1], e.a[2], e.a[3], e.a[4], e.a[5]);
        else ((COMPLETION)e.fn)(e.a[0], e.a[1]);
        usleep(40000);
    }
    return unused;
}

static void queueEvent(int kind, void *fn, I a0, I a1, I a2, I a3, I a4, I a5) {
    if (!fn) return;
    if (!worker) { pthread_t t; pthread_create(&t, NULL, deliver, NULL); pthread_detach(t); worker = 1; }
    EVENT *e = &events[evTail];
    e->kind = kind; e->fn = fn;
    e->a[0] = a0; e->a[1] = a1; e->a[2] = a2; e->a[3] = a3; e->a[4] = a4; e->a[5] = a5;
    evTail = (evTail + 1) % MAXMSG;
    pthread_cond_broadcast(&cv);
}

static void queueMessage(I hDevice, I msg, I instance, I p1, I p2, I p3) {
    if (!appOn) return;
    LINEMESSAGE *m = &msgs[msgTail];
    m->hDevice = hDevice; m->messageID = msg; m->callbackInstance = instance; m->p1 = p1; m->p2 = p2; m->p3 = p3;
    msgTail = (msgTail + 1) % MAXMSG;
    pthread_cond_broadcast(&cv);
}

static void loadLines(void) {
    if (nLines >= 0) return;
    const char *s = getenv("TAPI_STANDIN_LINES"), *p = getenv("TAPI_STANDIN_PROVIDER");
    if (!s || !*s) s = "201,202,203,204";
    if (p && *p) snprintf(provider, sizeof provider, "%s", p);
    nLines = 0;
    char buf[2048]; snprintf(buf, sizeof buf, "%s", s);
    for (char *save, *tok = strtok_r(buf, ",", &save); tok && nLines < MAXLINES; tok = strtok_r(NULL, ",", &save)) {
        LINE *l = &lines[nLines++];
        char *eq = strchr(tok, '=');
        if (eq) *eq = 0;
        snprintf(l->number, sizeof l->number, "%s", tok);
        if (eq) snprintf(l->name, sizeof l->name, "%s", eq + 1);
        else snprintf(l->name, sizeof l->name, "Ext %s", tok);
    }
}

static int findLine(const char *number) {
    for (int i = 0; i < nLines; i++) if (!strcmp(lines[i].number, number)) return i;
    return -1;
}

/* Tells everyone who has the call's line open of the call's new state. */
static void report(int c, int msg, I p1, I p2) {
    LINE *l = &lines[calls[c].line];
    if (l->tspiOpen) {
        if (!calls[c].ht) {                   /* a call the client did not make: announced first */
            calls[c].ht = c;
            queueEvent(0, l->proc, l->htLine, 0, LINE_NEWCALL, c, 0, 0);
        }
        queueEvent(0, l->proc, l->htLine, calls[c].ht, msg, p1, p2, msg == LINE_CALLSTATE ? 4 : 0);
    }
    if (l->appOpen) queueMessage(c, msg, l->instance, p1, p2, msg == LINE_CALLSTATE ? 4 : 0);
}

static void setState(int c, int state, I mode) {
    calls[c].state = state;
    report(c, LINE_CALLSTATE, state, mode);
    if (state == IDLE) calls[c].peer = 0;
}

static int newCall(int line, int origin) {
    for (int i = 1; i < MAXCALLS; i++) {
        if (calls[i].used) continue;
        memset(&calls[i], 0, sizeof(CALL));
        calls[i].used = 1; calls[i].line = line; calls[i].origin = origin; calls[i].reason = 1;
        return i;
    }
    return 0;
}

static void copyParty(char *num, char *name, int line) {
    strcpy(num, lines[line].number); strcpy(name, lines[line].name);
}

/* Rings the line dialled from call c (forwarded as the line asks), or reports the outside
   number as ringing. */
static void ring(int c, const char *dest, int reason) {
    CALL *a = &calls[c];
    snprintf(a->called, sizeof a->called, "%s", dest);
    setState(c, DIALING, 0);
    int d = findLine(dest);
    if (d >= 0 && lines[d].fwdOn && !lines[d].fwd[0]) { setState(c, BUSY, 0); return; }
    if (d >= 0 && lines[d].fwdOn) { d = findLine(lines[d].fwd); reason = 8; }
    if (d < 0) { setState(c, PROCEEDING, 0); setState(c, RINGBACK, 0); return; }
    int b = newCall(d, 2);
    if (!b) return;
    a = &calls[c];
    calls[b].reason = reason; calls[b].peer = c; calls[b].callId = a->callId;
    if (a->origin == 1 || !a->peer) copyParty(calls[b].caller, calls[b].callerName, a->line);
    else { strcpy(calls[b].caller, a->caller); strcpy(calls[b].callerName, a->callerName); }
    copyParty(calls[b].called, calls[b].calledName, d);
    strcpy(a->calledName, calls[b].calledName);
    a->peer = b;
    setState(c, RINGBACK, 0);
    setState(b, OFFERING, 0);
}

static int makeCall(int line, const char *dest, I ht) {
    int c = newCall(line, 1);
    if (!c) return 0;
    calls[c].callId = nextCallId++; calls[c].ht = ht;
    copyParty(calls[c].caller, calls[c].callerName, line);
    setState(c, DIALTONE, 0);
    if (dest && *dest) ring(c, dest, 1);
    return c;
}

/* The far end hangs up too when its party goes: disconnected, then idle. */
static void dropCall(int c) {
    int p = calls[c].peer;
    setState(c, IDLE, 0);
    if (p && calls[p].used && calls[p].peer == c) { setState(p, DISCONNECTED, 1); setState(p, IDLE, 0); }
}

static void connectPair(int a, int b) {
    calls[a].peer = b; calls[b].peer = a;
    copyParty(calls[a].connected, calls[a].connectedName, calls[b].line);
    copyParty(calls[b].connected, calls[b].connectedName, calls[a].line);
}

static int validCall(I h) { return h > 0 && h < MAXCALLS && calls[h].used; }

static I answerCall(I h) {
    if (!validCall(h)) return ERR_INVALCALLHANDLE;
    if (calls[h].state != OFFERING) return ERR_INVALCALLSTATE;
    int p = calls[h].peer;
    setState(h, CONNECTED, 1);
    if (p) { connectPair(h, p); setState(p, CONNECTED, 1); report(p, LINE_CALLINFO, 0x20000, 0); }
    return 0;
}

static I holdCall(I h, int on) {
    if (!validCall(h)) return ERR_INVALCALLHANDLE;
    if (calls[h].state != (on ? CONNECTED : ONHOLD) && !(!on && calls[h].state == ONHOLDPENDTRANSFER))
        return ERR_INVALCALLSTATE;
    setState(h, on ? ONHOLD : CONNECTED, 1);
    return 0;
}

/* The party of call h is sent to dest, and call h ends. */
static I blindTransfer(I h, const char *dest) {
    if (!validCall(h)) return ERR_INVALCALLHANDLE;
    int p = calls[h].peer;
    if (!p) return ERR_INVALCALLSTATE;
    calls[h].peer = 0; calls[p].peer = 0;
    setState(h, IDLE, 0);
    ring(p, dest, 0x100);
    return 0;
}

static I redirectCall(I h, const char *dest) {
    if (!validCall(h)) return ERR_INVALCALLHANDLE;
    if (calls[h].state != OFFERING) return ERR_INVALCALLSTATE;
    int p = calls[h].peer;
    calls[h].peer = 0;
    setState(h, IDLE, 0);
    if (p) ring(p, dest, 0x40);
    return 0;
}

static I setupTransfer(I h, I *consult, I ht) {
    if (!validCall(h)) return ERR_INVALCALLHANDLE;
    setState(h, ONHOLDPENDTRANSFER, 0);
    int c = newCall(calls[h].line, 1);
    calls[c].callId = nextCallId++; calls[c].consultOf = h; calls[c].ht = ht;
    copyParty(calls[c].caller, calls[c].callerName, calls[c].line);
    if (consult) *consult = c;
    setState(c, DIALTONE, 0);
    return 0;
}

static I dial(I h, const char *dest) {
    if (!validCall(h)) return ERR_INVALCALLHANDLE;
    if (calls[h].state != DIALTONE) return ERR_INVALCALLSTATE;
    ring(h, dest, 1);
    return 0;
}

/* The parties of the held call and of the consultation are joined, and both calls end. */
static I completeTransfer(I h, I consult, I mode) {
    if (!validCall(h) || !validCall(consult)) return ERR_INVALCALLHANDLE;
    if (mode != 1) return ERR_OPERATIONUNAVAIL;
    int p = calls[h].peer, q = calls[consult].peer;
    calls[h].peer = 0; calls[consult].peer = 0;
    setState(h, IDLE, 0);
    setState(consult, IDLE, 0);
    if (p && q) {
        connectPair(p, q);
        int connected = calls[q].state != OFFERING;
        if (connected) { setState(p, CONNECTED, 1); report(p, LINE_CALLINFO, 0x20000, 0); report(q, LINE_CALLINFO, 0x20000, 0); }
        else { strcpy(calls[q].caller, lines[calls[p].line].number); strcpy(calls[q].callerName, lines[calls[p].line].name);
               setState(p, RINGBACK, 0); report(q, LINE_CALLINFO, 0x8000, 0); }
    } else if (p) { setState(p, DISCONNECTED, 1); setState(p, IDLE, 0); }
    return 0;
}

static void setForward(int line, int entries, const char *dest) {
    lines[line].fwdOn = entries > 0;
    snprintf(lines[line].fwd, sizeof lines[line].fwd, "%s", entries > 0 && dest ? dest : "");
    if (lines[line].tspiOpen) queueEvent(0, lines[line].proc, lines[line].htLine, 0, LINE_ADDRESSSTATE, 0, 0x40, 0);
    if (lines[line].appOpen) queueMessage(line + 1, LINE_ADDRESSSTATE, lines[line].instance, 0, 0x40, 0);
}

/* Writes s after the fixed part of a structure, one byte a character, or two when wide; the
   size counts the terminating NUL. Returns 0 when the structure has no room, and counts the
   need either way. */
static void putString(void *st, I *next, const char *s, int wide, I *size, I *offset) {
    I *hdr = (I *)st;
    int n = ((int)strlen(s) + 1) * (wide ? 2 : 1);
    *size = 0; *offset = 0;
    if (*next + n > hdr[0]) { hdr[1] = *next + n; return; }
    char *p = (char *)st + *next;
    memset(p, 0, n);
    for (int i = 0; s[i]; i++) p[wide ? 2 * i : i] = s[i];
    *size = n; *offset = *next;
    *next += n;
    if (hdr[1] < *next) hdr[1] = *next;
    hdr[2] = *next;
}

static I fillAddressCaps(int line, ADDRESSCAPS *c, int wide) {
    if (line < 0 || line >= nLines) return ERR_BADDEVICEID;
    if (!c || c->total < (I)sizeof(ADDRESSCAPS)) return ERR_STRUCTURETOOSMALL;
    I next = sizeof(ADDRESSCAPS);
    memset((char *)c + 4, 0, sizeof(ADDRESSCAPS) - 4);
    c->needed = c->used = next;
    c->lineDeviceID = line;
    putString(c, &next, lines[line].number, wide, &c->addressSize, &c->addressOffset);
    return 0;
}

static I fillDevCaps(int line, DEVCAPS *c, int wide) {
    if (line < 0 || line >= nLines) return ERR_BADDEVICEID;
    if (!c || c->total < (I)sizeof(DEVCAPS)) return ERR_STRUCTURETOOSMALL;
    I next = sizeof(DEVCAPS);
    memset((char *)c + 4, 0, sizeof(DEVCAPS) - 4);
    c->needed = c->used = next;
    c->permanentLineID = line; c->stringFormat = wide ? 3 : 1; c->addressModes = 1; c->numAddresses = 1;
    c->bearerModes = 1; c->mediaModes = 4;
    putString(c, &next, provider, wide, &c->providerInfoSize, &c->providerInfoOffset);
    putString(c, &next, "stand-in switch", wide, &c->switchInfoSize, &c->switchInfoOffset);
    putString(c, &next, lines[line].name, wide, &c->lineNameSize, &c->lineNameOffset);
    return 0;
}

static I fillCallInfo(I h, CALLINFO *c, int wide) {
    if (!validCall(h)) return ERR_INVALCALLHANDLE;
    if (!c || c->total < (I)sizeof(CALLINFO)) return ERR_STRUCTURETOOSMALL;
    CALL *k = &calls[h];
    I next = 324;                             /* the TAPI 2.0 fixed part */
    memset((char *)c + 4, 0, sizeof(CALLINFO) - 4);
    c->needed = c->used = next;
    c->hLine = k->line + 1; c->lineDeviceID = k->line; c->bearerMode = 1; c->mediaMode = 4;
    c->callID = k->callId; c->callStates = 0xFFFF; c->origin = k->origin; c->reason = k->reason;
    c->numOwners = 1; c->trunk = -1;
    putString(c, &next, k->caller, wide, &c->callerIDSize, &c->callerIDOffset);
    putString(c, &next, k->callerName, wide, &c->callerIDNameSize, &c->callerIDNameOffset);
    putString(c, &next, k->called, wide, &c->calledIDSize, &c->calledIDOffset);
    putString(c, &next, k->calledName, wide, &c->calledIDNameSize, &c->calledIDNameOffset);
    if (k->connected[0]) {
        putString(c, &next, k->connected, wide, &c->connectedIDSize, &c->connectedIDOffset);
        putString(c, &next, k->connectedName, wide, &c->connectedIDNameSize, &c->connectedIDNameOffset);
    }
    c->callerIDFlags = c->calledIDFlags = 0xC;
    if (k->connected[0]) c->connectedIDFlags = 0xC;
    return 0;
}

static I fillCallStatus(I h, CALLSTATUS *s) {
    if (!validCall(h)) return ERR_INVALCALLHANDLE;
    if (!s || s->total < (I)sizeof(CALLSTATUS)) return ERR_STRUCTURETOOSMALL;
    memset((char *)s + 4, 0, sizeof(CALLSTATUS) - 4);
    s->needed = s->used = sizeof(CALLSTATUS);
    s->callState = calls[h].state; s->callPrivilege = 4;
    switch (calls[h].state) {
        case OFFERING: s->callFeatures = 0x4 | 0x80 | 0x20000; break;           /* answer, drop, redirect */
        case CONNECTED: s->callFeatures = 0x8 | 0x80 | 0x200 | 0x800 | 0x2000000; break;
        case ONHOLD: case ONHOLDPENDTRANSFER: s->callFeatures = 0x80 | 0x8000000 | 0x20; break;
        case DIALTONE: s->callFeatures = 0x40 | 0x80; break;
        default: s->callFeatures = 0x80;
    }
    return 0;
}

static I fillAddressStatus(int line, ADDRESSSTATUS *a, int wide) {
    if (!a || a->total < 64) return ERR_STRUCTURETOOSMALL;
    memset((char *)a + 4, 0, (a->total < (I)sizeof(ADDRESSSTATUS) ? 64 : (I)sizeof(ADDRESSSTATUS)) - 4);
    a->needed = a->used = 64;
    for (int i = 1; i < MAXCALLS; i++) {
        if (!calls[i].used || calls[i].line != line || calls[i].state == IDLE) continue;
        a->numInUse = 1;
        if (calls[i].state == ONHOLD) a->numOnHoldCalls++;
        else if (calls[i].state == ONHOLDPENDTRANSFER) a->numOnHoldPendCalls++;
        else a->numActiveCalls++;
    }
    a->addressFeatures = 3;
    if (lines[line].fwdOn && a->total >= (I)sizeof(ADDRESSSTATUS)) {
        I next = sizeof(ADDRESSSTATUS);
        a->forwardNumEntries = 1; a->forwardSize = 24; a->forwardOffset = 64; a->forwardMode = 1;
        a->needed = a->used = next;
        if (lines[line].fwd[0]) putString(a, &next, lines[line].fwd, wide, &a->destAddressSize, &a->destAddressOffset);
    }
    return 0;
}

static I fillDevStatus(int line, DEVSTATUS *d) {
    if (!d || d->total < (I)sizeof(DEVSTATUS)) return ERR_STRUCTURETOOSMALL;
    memset((char *)d + 4, 0, sizeof(DEVSTATUS) - 4);
    d->needed = d->used = 88;
    d->numOpens = (lines[line].tspiOpen || lines[line].appOpen) ? 1 : 0; d->openMediaModes = 4;
    for (int i = 1; i < MAXCALLS; i++)
        if (calls[i].used && calls[i].line == line && calls[i].state != IDLE) {
            if (calls[i].state == ONHOLD) d->numOnHoldCalls++; else d->numActiveCalls++;
        }
    d->devStatusFlags = 1 | 4;                /* connected, in service */
    return 0;
}

static void forwardFrom(int line, FORWARDLIST *f, int wide) {
    char dest[32] = "";
    if (f && f->numEntries > 0 && f->destAddressSize > 0) {
        const char *p = (const char *)f + f->destAddressOffset;
        int n = 0;
        for (int i = 0; n < 31 && i < f->destAddressSize; i += wide ? 2 : 1) { if (!p[i]) break; dest[n++] = p[i]; }
        dest[n] = 0;
    }
    setForward(line, f ? f->numEntries : 0, dest);
}

static char *narrow(const uint16_t *w, char *buf, int n) {
    int i = 0;
    for (; w && w[i] && i < n - 1; i++) buf[i] = (char)w[i];
    buf[i] = 0;
    return buf;
}

/* ---- kernel32: the provider loader, and the wait on TAPI's event ---- */

typedef struct { char path[512]; struct timespec loaded; int line; } MODULE;
static MODULE modules[32];
static int nModules;
static int current = -1;                      /* the module whose entry points were last bound */

void *LoadLibrary(const char *path) {
    pthread_mutex_lock(&mx);
    int i;
    for (i = 0; i < nModules; i++) if (!strcmp(modules[i].path, path)) break;
    if (i == nModules && nModules < 32) {
        snprintf(modules[i].path, sizeof modules[i].path, "%s", path);
        modules[i].line = -1;
        nModules++;
    }
    clock_gettime(CLOCK_REALTIME, &modules[i].loaded);
    current = i;
    pthread_mutex_unlock(&mx);
    return (void *)(intptr_t)(i + 1);
}

/* Every provider is this library: its own exports are the entry points. */
void *GetProcAddress(void *module, const char *name) {
    static void *self;
    Dl_info info;
    if (!self && dladdr((void *)GetProcAddress, &info)) self = dlopen(info.dli_fname, RTLD_LAZY | RTLD_NOLOAD);
    current = (int)(intptr_t)module - 1;
    return self ? dlsym(self, name) : NULL;
}

int FreeLibrary(void *module) { return 1; }

I WaitForSingleObject(I handle, I ms) {
    pthread_mutex_lock(&mx);
    while (appOn && msgHead == msgTail) pthread_cond_wait(&cv, &mx);
    I r = appOn ? 0 : -1;
    pthread_mutex_unlock(&mx);
    return r;
}

/* The line of a one-line provider: Number1 of its setup, once Mono has written it. */
static int setupLine(void) {
    if (current < 0) return -1;
    if (modules[current].line >= 0) return modules[current].line;
    const char *root = getenv("MONO_REGISTRY_PATH");
    char path[768];
    snprintf(path, sizeof path, "%s/LocalMachine/software/cisco systems/cccmetsp/setupinfo/line1/configuration/values.xml",
             root && *root ? root : "/etc/mono/registry");
    struct stat st;
    struct timespec t = modules[current].loaded;
    for (int w = 0; w < 50 && (stat(path, &st) || st.st_mtim.tv_sec < t.tv_sec ||
                               (st.st_mtim.tv_sec == t.tv_sec && st.st_mtim.tv_nsec < t.tv_nsec)); w++) {
        pthread_mutex_unlock(&mx); usleep(100000); pthread_mutex_lock(&mx);
    }
    FILE *f = fopen(path, "r");
    if (!f) return -1;
    char buf[4096]; size_t n = fread(buf, 1, sizeof buf - 1, f); buf[n] = 0; fclose(f);
    char *p = strstr(buf, "\"Number1\"");
    if (!p || !(p = strchr(p, '>'))) return -1;
    char number[32]; int k = 0;
    for (p++; *p && *p != '<' && k < 31; p++) number[k++] = *p;
    number[k] = 0;
    modules[current].line = findLine(number);
    return modules[current].line;
}

/* ---- TSPI: the provider ---- */

#define TSPI_BEGIN pthread_mutex_lock(&mx); loadLines();
#define TSPI_END(r) do { I _r = (r); pthread_mutex_unlock(&mx); return _r; } while (0)
/* An asynchronous request: the outcome goes to the completion callback, the request id back. */
static I async(I req, I result) {
    if (result < 0) return result;
    queueEvent(1, completion, req, 0, 0, 0, 0, 0);
    return req;
}

I TSPI_lineNegotiateTSPIVersion(I dev, I low, I high, I *version) {
    if (version) *version = high < 0x20000 ? high : 0x20000;
    return 0;
}

I TSPI_providerEnumDevices(I id, I *numLines, I *numPhones, I hProvider, void *lineCreate, void *phoneCreate) {
    TSPI_BEGIN
    enumerated = 1;
    if (numLines) *numLines = nLines;
    if (numPhones) *numPhones = 0;
    TSPI_END(0);
}

I TSPI_providerInit(I version, I id, I lineBase, I phoneBase, I *numLines, I *numPhones, void *proc, I *options) {
    TSPI_BEGIN
    completion = (COMPLETION)proc;
    providerLines = enumerated ? -1 : setupLine();
    if (numLines && !enumerated) *numLines = providerLines >= 0 ? 1 : 0;
    TSPI_END(0);
}

I TSPI_providerShutdown(I version, I id) {
    TSPI_BEGIN
    for (int i = 0; i < nLines; i++) lines[i].tspiOpen = 0;
    enumerated = 0;
    TSPI_END(0);
}

I TSPI_providerCreateLineDevice(I tempId, I dev) { return 0; }

static int tspiLine(I dev) {
    if (!enumerated) { int l = setupLine(); return dev == 0 ? l : -1; }
    return dev >= 0 && dev < nLines ? dev : -1;
}

I TSPI_lineGetAddressCaps(I dev, I addr, I version, I ext, ADDRESSCAPS *c) {
    TSPI_BEGIN
    TSPI_END(fillAddressCaps(tspiLine(dev), c, 1));
}

I TSPI_lineGetDevCaps(I dev, I version, I ext, DEVCAPS *c) {
    TSPI_BEGIN
    TSPI_END(fillDevCaps(tspiLine(dev), c, 1));
}

I TSPI_lineOpen(I dev, I htLine, I *hdLine, I version, void *proc) {
    TSPI_BEGIN
    int l = tspiLine(dev);
    if (l < 0) TSPI_END(ERR_BADDEVICEID);
    lines[l].tspiOpen = 1; lines[l].htLine = htLine; lines[l].proc = (LINEEVENT)proc;
    if (hdLine) *hdLine = l + 1;
    TSPI_END(0);
}

#define LINEOF(hd) ((hd) > 0 && (hd) <= nLines ? (hd) - 1 : -1)

I TSPI_lineClose(I hd) {
    TSPI_BEGIN
    if (LINEOF(hd) < 0) TSPI_END(ERR_INVALLINEHANDLE);
    lines[LINEOF(hd)].tspiOpen = 0;
    TSPI_END(0);
}

I TSPI_lineSetStatusMessages(I hd, I lineStates, I addressStates) { return 0; }

I TSPI_lineGetAddressStatus(I hd, I addr, ADDRESSSTATUS *a) {
    TSPI_BEGIN
    if (LINEOF(hd) < 0) TSPI_END(ERR_INVALLINEHANDLE);
    TSPI_END(fillAddressStatus(LINEOF(hd), a, 1));
}

I TSPI_lineGetLineDevStatus(I hd, DEVSTATUS *d) {
    TSPI_BEGIN
    if (LINEOF(hd) < 0) TSPI_END(ERR_INVALLINEHANDLE);
    TSPI_END(fillDevStatus(LINEOF(hd), d));
}

I TSPI_lineGetCallInfo(I hd, CALLINFO *c) { TSPI_BEGIN TSPI_END(fillCallInfo(hd, c, 1)); }
I TSPI_lineGetCallStatus(I hd, CALLSTATUS *s) { TSPI_BEGIN TSPI_END(fillCallStatus(hd, s)); }

I TSPI_lineCloseCall(I hd) {
    TSPI_BEGIN
    if (validCall(hd) && calls[hd].state == IDLE) calls[hd].used = 0;
    TSPI_END(0);
}

I TSPI_lineMakeCall(I req, I hd, I htCall, I *hdCall, const uint16_t *dest, I country, void *params) {
    TSPI_BEGIN
    if (LINEOF(hd) < 0) TSPI_END(ERR_INVALLINEHANDLE);
    char d[32];
    int c = makeCall(LINEOF(hd), narrow(dest, d, sizeof d), htCall);
    if (!c) TSPI_END(ERR_OPERATIONUNAVAIL);
    if (hdCall) *hdCall = c;
    TSPI_END(async(req, 0));
}

I TSPI_lineDial(I req, I hd, const uint16_t *dest, I country) { char d[32]; TSPI_BEGIN TSPI_END(async(req, dial(hd, narrow(dest, d, sizeof d)))); }
I TSPI_lineAnswer(I req, I hd, const char *uui, I size) { TSPI_BEGIN TSPI_END(async(req, answerCall(hd))); }
I TSPI_lineHold(I req, I hd) { TSPI_BEGIN TSPI_END(async(req, holdCall(hd, 1))); }
I TSPI_lineUnhold(I req, I hd) { TSPI_BEGIN TSPI_END(async(req, holdCall(hd, 0))); }
I TSPI_lineBlindTransfer(I req, I hd, const uint16_t *dest, I country) { char d[32]; TSPI_BEGIN TSPI_END(async(req, blindTransfer(hd, narrow(dest, d, sizeof d)))); }
I TSPI_lineRedirect(I req, I hd, const uint16_t *dest, I country) { char d[32]; TSPI_BEGIN TSPI_END(async(req, redirectCall(hd, narrow(dest, d, sizeof d)))); }
I TSPI_lineCompleteTransfer(I req, I hd, I consult, I htConf, I *hdConf, I mode) { TSPI_BEGIN TSPI_END(async(req, completeTransfer(hd, consult, mode))); }
I TSPI_lineGenerateDigits(I hd, I endToEnd, I mode, const uint16_t *digits, I duration) { TSPI_BEGIN TSPI_END(validCall(hd) ? 0 : ERR_INVALCALLHANDLE); }

I TSPI_lineDrop(I req, I hd, const char *uui, I size) {
    TSPI_BEGIN
    if (!validCall(hd)) TSPI_END(ERR_INVALCALLHANDLE);
    dropCall(hd);
    TSPI_END(async(req, 0));
}

I TSPI_lineSetupTransfer(I req, I hd, I htConsult, I *hdConsult, void *params) {
    TSPI_BEGIN
    I consult = 0, r = setupTransfer(hd, &consult, htConsult);
    if (hdConsult) *hdConsult = consult;
    TSPI_END(async(req, r));
}

I TSPI_lineForward(I req, I hd, I all, I addr, FORWARDLIST *list, I rings, I htConsult, I *hdConsult, void *params) {
    TSPI_BEGIN
    if (LINEOF(hd) < 0) TSPI_END(ERR_INVALLINEHANDLE);
    forwardFrom(LINEOF(hd), list, 1);
    if (hdConsult) *hdConsult = 0;
    TSPI_END(async(req, 0));
}

I TSPI_lineDevSpecific(I req, I hd, I addr, I hdCall, void *params, I size) {
    TSPI_BEGIN
    TSPI_END(LINEOF(hd) < 0 ? ERR_INVALLINEHANDLE : async(req, 0));
}

I TSPI_linePark(I req, I hd, I mode, const uint16_t *dir, void *nondir) { return ERR_OPERATIONUNAVAIL; }
I TSPI_lineUnpark(I req, I hd, I addr, I htCall, I *hdCall, const uint16_t *dest) { return ERR_OPERATIONUNAVAIL; }
I TSPI_lineSetupConference(I req, I hd, I hdLine, I htConf, I *hdConf, I htConsult, I *hdConsult, I parties, void *p) { return ERR_OPERATIONUNAVAIL; }
I TSPI_lineCompleteCall(I req, I hd, I *id, I mode, I msg) { return ERR_OPERATIONUNAVAIL; }
I TSPI_lineSetCallData(I req, I hd, void *data, I size) { return async(req, 0); }

/* ---- tapi32: the line API ---- */

static I request(I result) {
    if (result < 0) return result;
    I r = nextRequest++;
    queueMessage(0, LINE_REPLY, 0, r, 0, 0);
    return r;
}
#define API_BEGIN pthread_mutex_lock(&mx); loadLines();
#define API_END(r) TSPI_END(r)
#define APPLINE(h) ((h) > 0 && (h) <= nLines && lines[(h) - 1].appOpen ? (h) - 1 : -1)

I lineInitializeEx(I *hLineApp, I hInstance, void *callback, const char *name, I *numDevs, I *apiVersion, INITEXPARAMS *p) {
    API_BEGIN
    appOn = 1; msgHead = msgTail = 0;
    if (hLineApp) *hLineApp = 1;
    if (numDevs) *numDevs = nLines;
    if (p) p->hEvent = 1;
    API_END(0);
}

I lineShutdown(I hLineApp) {
    API_BEGIN
    appOn = 0;
    for (int i = 0; i < nLines; i++) lines[i].appOpen = 0;
    pthread_cond_broadcast(&cv);
    API_END(0);
}

I lineGetMessage(I hLineApp, LINEMESSAGE *m, I timeout) {
    API_BEGIN
    if (!appOn || msgHead == msgTail) API_END(-1);
    *m = msgs[msgHead];
    msgHead = (msgHead + 1) % MAXMSG;
    API_END(0);
}

I lineGetAddressCaps(I app, I dev, I addr, I version, I ext, ADDRESSCAPS *c) { API_BEGIN API_END(fillAddressCaps(dev, c, 0)); }
I lineGetDevCaps(I app, I dev, I version, I ext, DEVCAPS *c) { API_BEGIN API_END(fillDevCaps(dev, c, 0)); }
I lineConfigDialog(I dev, I owner, const char *cls) { return ERR_OPERATIONUNAVAIL; }

I lineOpen(I app, I dev, I *hLine, I version, I ext, I instance, I privileges, I media, void *params) {
    API_BEGIN
    if (dev < 0 || dev >= nLines) API_END(ERR_BADDEVICEID);
    lines[dev].appOpen = 1; lines[dev].instance = instance;
    if (hLine) *hLine = dev + 1;
    API_END(0);
}

I lineClose(I h) {
    API_BEGIN
    if (APPLINE(h) < 0) API_END(ERR_INVALLINEHANDLE);
    lines[h - 1].appOpen = 0;
    API_END(0);
}

I lineSetStatusMessages(I h, I lineStates, I addressStates) { return 0; }
I lineGetAddressStatus(I h, I addr, ADDRESSSTATUS *a) { API_BEGIN API_END(APPLINE(h) < 0 ? ERR_INVALLINEHANDLE : fillAddressStatus(h - 1, a, 0)); }
I lineGetLineDevStatus(I h, DEVSTATUS *d) { API_BEGIN API_END(APPLINE(h) < 0 ? ERR_INVALLINEHANDLE : fillDevStatus(h - 1, d)); }

I lineForward(I h, I all, I addr, FORWARDLIST *list, I rings, I *consult, void *params) {
    API_BEGIN
    if (APPLINE(h) < 0) API_END(ERR_INVALLINEHANDLE);
    forwardFrom(h - 1, list, 0);
    if (consult) *consult = 0;
    API_END(request(0));
}

I lineMakeCall(I h, I *hCall, const char *dest, I country, void *params) {
    API_BEGIN
    if (APPLINE(h) < 0) API_END(ERR_INVALLINEHANDLE);
    int c = makeCall(h - 1, dest, 0);
    if (!c) API_END(ERR_OPERATIONUNAVAIL);
    if (hCall) *hCall = c;
    API_END(request(0));
}

I lineDial(I hc, const char *dest, I country) { API_BEGIN API_END(request(dial(hc, dest))); }
I lineAnswer(I hc, void *uui, I size) { API_BEGIN API_END(request(answerCall(hc))); }
I lineHold(I hc) { API_BEGIN API_END(request(holdCall(hc, 1))); }
I lineUnhold(I hc) { API_BEGIN API_END(request(holdCall(hc, 0))); }
I lineBlindTransfer(I hc, const char *dest, I country) { API_BEGIN API_END(request(blindTransfer(hc, dest))); }
I lineRedirect(I hc, const char *dest, I country) { API_BEGIN API_END(request(redirectCall(hc, dest))); }
I lineSetupTransfer(I hc, I *consult, void *params) { API_BEGIN API_END(request(setupTransfer(hc, consult, 0))); }
I lineCompleteTransfer(I hc, I consult, I *conf, I mode) { API_BEGIN API_END(request(completeTransfer(hc, consult, mode))); }
I lineGenerateDigits(I hc, I mode, const char *digits, I duration) { API_BEGIN API_END(validCall(hc) ? 0 : ERR_INVALCALLHANDLE); }
I lineSetCallPrivilege(I hc, I privilege) { API_BEGIN API_END(validCall(hc) ? 0 : ERR_INVALCALLHANDLE); }
I lineSetCallData(I hc, const char *data, I size) { API_BEGIN API_END(validCall(hc) ? request(0) : ERR_INVALCALLHANDLE); }
I lineGetCallInfo(I hc, CALLINFO *c) { API_BEGIN API_END(fillCallInfo(hc, c, 0)); }
I lineGetCallStatus(I hc, CALLSTATUS *s) { API_BEGIN API_END(fillCallStatus(hc, s)); }

I lineDrop(I hc, void *uui, I size) {
    API_BEGIN
    if (!validCall(hc)) API_END(ERR_INVALCALLHANDLE);
    dropCall(hc);
    API_END(request(0));
}

I lineDeallocateCall(I hc) {
    API_BEGIN
    if (validCall(hc) && calls[hc].state == IDLE) calls[hc].used = 0;
    API_END(0);
}
