/* Stand-in for the MiTAI client library and the call server behind it: libMitai.dll as
   011_zalraNor's MITAI module declares it, and libMitai2.dll as 044_elteMex's Mitai module declares
   it (the same exports, built a second time with -DMITAI2 for that version's event record and
   BSTR strings). Requests act on the stand-in PBX (pbx.c). The call and feature events go, from a
   thread of their own, to the callback that mtSetCallback registered for the monitor's PBX handle,
   as event records laid out as the drivers read them: a header (type, incident, time, monitor id),
   then data holding the leg's connection id at 0, its state at 4, the cause at 8 (its two low
   bits tell whose action it was: 1 another device's, 2 the monitored device's own), the party
   count at 22, the remote, other and local party blocks, and the call id. A device's legs keep one
   connection id, also on a consultation call it makes, and that call returns once its events are
   reported, as a call server's reply may come after them. Feature events (DND, make busy, forward,
   agent login) go to the monitors whose device features are on. */
#include "pbx.h"
#include <string.h>
#include <stdlib.h>
#include <stdio.h>
#include <stdint.h>
#include <time.h>

#ifdef MITAI2
enum { HDR = 80, DATA = 5000, OFF_MON = 16, B_OTHER = 696, B_LOCAL = 1364, OFF_CALLID = 2032 };
#else
enum { HDR = 68, DATA = 10000, OFF_MON = 12, B_OTHER = 708, B_LOCAL = 1388, OFF_CALLID = 2068 };
#endif
enum { B_REMOTE = 28 };

enum { E_NOT_INITIALIZED = 1103, E_SERVER_UNAVAILABLE = 1104, E_UNKNOWN_ATTRIBUTE = 1211, E_INVALID_DEVICE = 1221,
       E_INVALID_PBX_HANDLE = 1225, E_INVALID_MONITOR_HANDLE = 1227, E_INVALID_CALLED_DEVICE = 1229,
       E_UNABLE_TO_ORIGINATE_CALL = 1231, E_NO_CALL_TO_CLEAR = 1233, E_NO_ACTIVE_CALL = 1235, E_NO_HELD_CALL = 1237,
       E_NO_CALL_TO_HOLD = 1239, E_NO_CALL_TO_ANSWER = 1241, E_NO_CALL_TO_COMPLETE = 1243, E_NO_CALL_TO_DIVERT = 1247,
       E_AGENT_PRESENT = 1257, E_AGENT_ABSENT = 1259, E_CALLBACK_NOT_PRESENT = 1278, E_INVALID_ATTRIBUTE_VALUE = 1279,
       E_INVALID_DN = 1291 };
static const struct { int code; const char *name; } errors[] = {
    {0, "SX_OK"}, {E_NOT_INITIALIZED, "SXERR_NOT_INITIALIZED"}, {E_SERVER_UNAVAILABLE, "SXERR_SERVER_UNAVAILABLE"},
    {E_UNKNOWN_ATTRIBUTE, "SXERR_UNKNOWN_ATTRIBUTE"}, {E_INVALID_DEVICE, "SXERR_INVALID_DEVICE"},
    {E_INVALID_PBX_HANDLE, "SXERR_INVALID_PBX_HANDLE"}, {E_INVALID_MONITOR_HANDLE, "SXERR_INVALID_MONITOR_HANDLE"},
    {E_INVALID_CALLED_DEVICE, "SXERR_INVALID_CALLED_DEVICE"}, {E_UNABLE_TO_ORIGINATE_CALL, "SXERR_UNABLE_TO_ORIGINATE_CALL"},
    {E_NO_CALL_TO_CLEAR, "SXERR_NO_CALL_TO_CLEAR"}, {E_NO_ACTIVE_CALL, "SXERR_NO_ACTIVE_CALL"},
    {E_NO_HELD_CALL, "SXERR_NO_HELD_CALL"}, {E_NO_CALL_TO_HOLD, "SXERR_NO_CALL_TO_HOLD"},
    {E_NO_CALL_TO_ANSWER, "SXERR_NO_CALL_TO_ANSWER"}, {E_NO_CALL_TO_COMPLETE, "SXERR_NO_CALL_TO_COMPLETE"},
    {E_NO_CALL_TO_DIVERT, "SXERR_NO_CALL_TO_DIVERT"}, {E_AGENT_PRESENT, "SXERR_AGENT_PRESENT"},
    {E_AGENT_ABSENT, "SXERR_AGENT_ABSENT"}, {E_CALLBACK_NOT_PRESENT, "SXERR_CALLBACK_NOT_PRESENT"},
    {E_INVALID_ATTRIBUTE_VALUE, "SXERR_INVALID_ATTRIBUTE_VALUE"}, {E_INVALID_DN, "SXERR_INVALID_DN"}};

enum { EV_CLEARED = 3001, EV_CONFERENCED = 3002, EV_DELIVERED = 3003, EV_DIVERTED = 3004, EV_ESTABLISHED = 3005,
       EV_HELD = 3007, EV_ORIGINATED = 3008, EV_RECEIVED = 3010, EV_RETRIEVED = 3011, EV_TRANSFERRED = 3012,
       EV_MONITOR_SET = 3016, EV_PARTY_UPDATE = 3025, EV_FEATURE = 3027, EV_AGENT = 3028, EV_FORWARD = 3029 };
static const char *events[] = {"CallClearedEvent", "CallConferencedEvent", "CallDeliveredEvent", "CallDivertedEvent",
    "CallEstablishedEvent", "CallFailedEvent", "CallHeldEvent", "CallOriginatedEvent", "CallQueuedEvent",
    "CallReceivedEvent", "CallRetrievedEvent", "CallTransferredEvent", "DeviceDroppedEvent", "ExtensionInUseEvent",
    "InServiceEvent", "MonitorSetEvent", "OutOfServiceEvent", "WorkTimerExpiredEvent", "UserIdFeatureEvent",
    "ConferenceHeldEvent", "CmdResponseEvent", "AccountCodeSetEvent", "RoutingDeviceEvent", "ConferenceFeatureEvent",
    "RemotePartyUpdateEvent", "ResilientDeviceEvent", "ActivateFeatureEvent", "ACDAgentFeatureEvent",
    "ForwardFeatureEvent"};
enum { C_NEWCALL = 1, C_MAKECALL, C_ANSWER, C_ANSWERED, C_HOLD, C_RETRIEVE, C_CONSCALL, C_TRANSFER, C_CONFERENCE,
       C_CLEAR, C_OTHERCLEARED, C_REDIRECT, C_CANCELCONS };
static const char *causes[] = {"NoCause", "NewCall", "MakeCallInvoked", "AnswerInvoked", "Answered", "HoldInvoked",
    "RetrieveInvoked", "ConsCallInvoked", "TransferInvoked", "ConferenceInvoked", "ClearCallInvoked",
    "OtherDeviceCleared", "RedirectInvoked", "CancelConsInvoked"};
static const char *states[] = {"NullState", "InitiatedState", "AlertingState", "EstablishedState", "HeldState"};
enum { REL_OTHER = 1, REL_LOCAL = 2 };

typedef void (*callback_t)(unsigned char *rec, int unused);
#define MAXPBX 4
static struct { int open, active; callback_t cb; } pbxs[MAXPBX + 1];
enum { MON_DEVICE = 1, MON_FEATURE = 2 };
#define MAXMON 256
static struct { int id, pbx, kind, features; char dn[32]; } mons[MAXMON];
static int next_mon = 100, next_conn = 1, incident;
static char agents[PBX_MAXDEV][32], origins[PBX_MAXCALL][32], dialed[PBX_MAXCALL][32];
static int busy[PBX_MAXDEV];

typedef struct qitem { struct qitem *next; callback_t cb; unsigned char rec[HDR + DATA]; } qitem;
static qitem *qhead, *qtail;
static int started, delivering;
static pthread_t dispatcher;
static pthread_cond_t qcond = PTHREAD_COND_INITIALIZER, qidle = PTHREAD_COND_INITIALIZER;

#define LOCKED(...) do { pthread_mutex_lock(&pbx_lock); pbx_load(); __VA_ARGS__; pthread_mutex_unlock(&pbx_lock); } while (0)

static void *dispatch(void *arg)
{
    for (;;) {
        pthread_mutex_lock(&pbx_lock);
        while (!qhead) pthread_cond_wait(&qcond, &pbx_lock);
        qitem *q = qhead;
        if (!(qhead = q->next)) qtail = NULL;
        delivering = 1;
        pthread_mutex_unlock(&pbx_lock);
        q->cb(q->rec, 0);
        free(q);
        pthread_mutex_lock(&pbx_lock);
        delivering = 0;
        pthread_cond_broadcast(&qidle);
        pthread_mutex_unlock(&pbx_lock);
    }
    return NULL;
}

/* Events still queued for a closed handle's callback (NULL: for every callback) are not delivered. */
static void forget(callback_t cb)
{
    for (qitem **q = &qhead; *q; ) {
        if (cb && (*q)->cb != cb) { q = &(*q)->next; continue; }
        qitem *gone = *q;
        *q = gone->next;
        free(gone);
    }
    pthread_cond_broadcast(&qidle);
    for (qtail = qhead; qtail && qtail->next; qtail = qtail->next) ;
}

static void put32(unsigned char *b, int off, int v) { for (int i = 0; i < 4; i++) b[off + i] = (v >> (8 * i)) & 0xFF; }
static void putstr(unsigned char *b, int off, const char *s, int max) { strncpy((char *)b + off, s ? s : "", max); }

/* A new event record for the monitor, queued for its handle's callback; the data part is returned. */
static unsigned char *record(int m, int type)
{
    int h = mons[m].pbx;
    if (!pbxs[h].active || !pbxs[h].cb) return NULL;
    qitem *q = calloc(1, sizeof *q);
    q->cb = pbxs[h].cb;
    put32(q->rec, 0, type); put32(q->rec, 4, ++incident); put32(q->rec, 8, (int)time(NULL)); put32(q->rec, OFF_MON, mons[m].id);
    if (qtail) qtail->next = q; else qhead = q;
    qtail = q;
    pthread_cond_signal(&qcond);
    return q->rec + HDR;
}

/* A party block: number, device type at +32, name at +88, and for the call's originator what it dialed at +144. */
static void block(unsigned char *d, int off, pbx_call *c, const pbx_party *p)
{
    if (!p) return;
    pbx_device *dev = pbx_device_find(p->dn);
    int type = !dev ? 9207 : dev->group ? 9210 : 9212;
    putstr(d, off, p->dn, 30);
    d[off + 32] = type & 0xFF; d[off + 33] = type >> 8;
    putstr(d, off + 88, dev ? dev->name : "", 40);
    if (!strcmp(p->dn, origins[c - pbx_calls])) putstr(d, off + 144, dialed[c - pbx_calls], 30);
}

/* A call event for the party me (it may have left c already) to each monitor of its device. */
static void call_event(int type, pbx_call *c, const pbx_party *me, int cause, int rel)
{
    const pbx_party *far = NULL, *other = NULL;
    for (int i = 0; i < c->n; i++)
        if (strcmp(c->p[i].dn, me->dn)) { if (!far) far = &c->p[i]; else if (!other) other = &c->p[i]; }
    for (int m = 0; m < MAXMON; m++) {
        unsigned char *d;
        if (mons[m].kind != MON_DEVICE || strcmp(mons[m].dn, me->dn) || !(d = record(m, type))) continue;
        char id[32];
        put32(d, 0, me->conn); put32(d, 4, me->state);
        d[8] = ((cause << 2) | rel) & 0xFF; d[9] = (cause << 2) >> 8; d[22] = c->n;
        block(d, B_REMOTE, c, far); block(d, B_OTHER, c, other); block(d, B_LOCAL, c, me);
        snprintf(id, sizeof id, "%020d", c->id);
        memcpy(d + OFF_CALLID, id, 20);
    }
}

static void to_all(int type, pbx_call *c, const char *actor, int cause)
{
    for (int i = 0; i < c->n; i++) call_event(type, c, &c->p[i], cause, strcmp(c->p[i].dn, actor) ? REL_OTHER : REL_LOCAL);
}

/* A feature event to the device's feature monitors: DND, make busy and reason (3027), forward (3029), agent (3028). */
static void feature_event(const char *dn, int type, int mode, int feature, int value, const char *text)
{
    for (int m = 0; m < MAXMON; m++) {
        unsigned char *d;
        if (mons[m].kind != MON_DEVICE || !mons[m].features || strcmp(mons[m].dn, dn) || !(d = record(m, type))) continue;
        if (type == EV_AGENT) { put32(d, 0, mode); put32(d, 84, feature); putstr(d, 92, text, 30); continue; }
        d[0] = mode != 0;
        if (type == EV_FORWARD) { d[88] = 1200 & 0xFF; d[89] = 1200 >> 8; putstr(d, 92, text, 30); }
        else { put32(d, 88, feature); put32(d, 92, value); }
    }
}

/* The device's line state to a new monitor: on hook, ringing, held or off hook, with its number and name. */
static void monitor_set(int m)
{
    unsigned char *d = record(m, EV_MONITOR_SET);
    if (!d) return;
    pbx_device *dev = pbx_device_find(mons[m].dn);
    put32(d, 4, pbx_call_of(dev->dn, P_ALERTING) ? 9 : pbx_call_of(dev->dn, P_CONNECTED) ? 1 : pbx_call_of(dev->dn, P_HELD) ? 5 : 6);
    putstr(d, B_LOCAL, dev->dn, 30);
    putstr(d, B_LOCAL + 88, dev->name, 40);
}

static int new_monitor(int h, int kind, const char *dn)
{
    for (int m = 0; m < MAXMON; m++)
        if (!mons[m].id) {
            mons[m].id = next_mon++; mons[m].pbx = h; mons[m].kind = kind; mons[m].features = 0;
            snprintf(mons[m].dn, sizeof mons[m].dn, "%s", dn ? dn : "");
            return m;
        }
    return -1;
}
static int mon_of(int id) { for (int m = 0; m < MAXMON; m++) if (id && mons[m].id == id) return m; return -1; }
static const char *mon_dn(int id) { int m = mon_of(id); return m >= 0 && mons[m].kind == MON_DEVICE ? mons[m].dn : NULL; }
static int valid(int h) { return h > 0 && h <= MAXPBX && pbxs[h].open; }
static pbx_device *station(const char *dn) { pbx_device *d = dn ? pbx_device_find(dn) : NULL; return d && !d->group ? d : NULL; }

/* The device's leg with that connection id (0: any) in that state; state -1: any, a held one last. */
static pbx_party *leg(const char *dn, int conn, int state, pbx_call **pc)
{
    for (int pass = 0; dn && pass < 2; pass++)
        for (int i = 0; i < PBX_MAXCALL; i++) {
            pbx_party *p = pbx_calls[i].id ? pbx_party_find(&pbx_calls[i], dn) : NULL;
            if (!p || (conn && p->conn != conn)) continue;
            if (state >= 0 ? p->state != state : (pass == 0) == (p->state == P_HELD)) continue;
            *pc = &pbx_calls[i];
            return p;
        }
    return NULL;
}

/* A call to dest, ringing when it is a station, answered at once otherwise (a group or an outside number). */
static void ring(pbx_call *c, const char *dest, int cause)
{
    pbx_party *p = pbx_party_add(c, dest, station(dest) ? P_ALERTING : P_CONNECTED);
    if (!p) return;
    p->conn = next_conn++;
    if (p->state == P_ALERTING) call_event(EV_RECEIVED, c, p, cause, REL_OTHER);
}

static void originate(pbx_call *c, const char *dn, const char *dest, int conn, int cause)
{
    snprintf(origins[c - pbx_calls], 32, "%s", dn);
    snprintf(dialed[c - pbx_calls], 32, "%s", dest);
    pbx_party *me = pbx_party_add(c, dn, P_CONNECTED);
    me->conn = conn;
    call_event(EV_ORIGINATED, c, me, cause, REL_LOCAL);
    ring(c, dest, C_NEWCALL);
    int alerting = pbx_party_find(c, dest)->state == P_ALERTING;
    call_event(alerting ? EV_DELIVERED : EV_ESTABLISHED, c, pbx_party_find(c, dn), alerting ? cause : C_ANSWERED, alerting ? REL_LOCAL : REL_OTHER);
    pbx_trace("call %d: %s -> %s", c->id, dn, dest);
}

/* dn leaves the call; a party left alone is cleared too. */
static void drop(pbx_call *c, const char *dn, int cause)
{
    pbx_party me = *pbx_party_find(c, dn);
    pbx_party_remove(c, dn);
    call_event(EV_CLEARED, c, &me, cause, REL_LOCAL);
    if (c->n == 1) {
        pbx_party last = c->p[0];
        pbx_party_remove(c, last.dn);
        call_event(EV_CLEARED, c, &last, C_OTHERCLEARED, REL_OTHER);
    } else
        for (int i = 0; i < c->n; i++) call_event(EV_PARTY_UPDATE, c, &c->p[i], cause, REL_OTHER);
    pbx_trace("call %d: %s cleared", c->id, dn);
    if (c->n == 0) pbx_call_free(c);
}

/* The strings the library hands back: char* in the first version, a BSTR in the second. */
static void *text(const char *s)
{
#ifdef MITAI2
    size_t n = strlen(s);
    uint32_t *b = malloc(4 + 2 * n + 2);
    uint16_t *w = (uint16_t *)(b + 1);
    b[0] = 2 * n;
    for (size_t i = 0; i <= n; i++) w[i] = (unsigned char)s[i];
    return w;
#else
    return strdup(s);
#endif
}

/* Writes s into a buffer the caller passed in, no longer than that buffer. */
static void fill(char **buf, const char *s) { if (buf && *buf) snprintf(*buf, strlen(*buf) + 1, "%s", s); }

void *mtVersion(void) { return text("MiTAI stand-in 1.0"); }

void *mtGetText(int type, int value)
{
    char s[64];
    snprintf(s, sizeof s, "%d", value);
    if (type == 2012) { for (size_t i = 0; i < sizeof errors / sizeof *errors; i++) if (errors[i].code == value) return text(errors[i].name); }
    else if (type == 2013 && value >= 3001 && value < 3001 + (int)(sizeof events / sizeof *events)) return text(events[value - 3001]);
    else if (type == 2017 && (value >> 2) < (int)(sizeof causes / sizeof *causes)) return text(causes[value >> 2]);
    else if (type == 2018 && value >= 0 && value <= P_HELD) return text(states[value]);
    return text(s);
}

int mtInit(const char *dir) { LOCKED(pbx_trace("MiTAI initialised in %s", dir ? dir : "")); return 0; }
int mtShutdown(void) { LOCKED(forget(NULL); memset(pbxs, 0, sizeof pbxs); memset(mons, 0, sizeof mons)); return 0; }
int mtCommsError(void) { return 0; }

/* The call server answers on this machine only. */
int mtOpenPBX(int *h, const char *ip, void *comms_error_proc)
{
    int rc = E_SERVER_UNAVAILABLE;
    LOCKED(
        pbx_trace("MiTAI open %s", ip ? ip : "");
        if (ip && (!strncmp(ip, "127.", 4) || !strcmp(ip, "localhost")))
            for (int i = 1; i <= MAXPBX; i++) if (!pbxs[i].open) { memset(&pbxs[i], 0, sizeof pbxs[i]); pbxs[i].open = 1; *h = i; rc = 0; break; });
    return rc;
}

int mtClosePBX(int h)
{
    int rc = E_INVALID_PBX_HANDLE;
    LOCKED(if (valid(h)) { rc = 0; if (pbxs[h].cb) forget(pbxs[h].cb); pbxs[h].open = pbxs[h].active = 0; for (int m = 0; m < MAXMON; m++) if (mons[m].pbx == h) mons[m].id = 0; });
    return rc;
}

int mtSetCallback(int h, callback_t cb)
{
    int rc = E_INVALID_PBX_HANDLE;
    LOCKED(
        if (valid(h)) { rc = 0; pbxs[h].cb = cb; }
        if (!started) { started = 1; pthread_create(&dispatcher, NULL, dispatch, NULL); pthread_detach(dispatcher); });
    return rc;
}

int mtActivateCallbacks(int h)
{
    int rc = E_INVALID_PBX_HANDLE;
    LOCKED(if (valid(h)) { rc = pbxs[h].cb ? 0 : E_CALLBACK_NOT_PRESENT; pbxs[h].active = !rc; });
    return rc;
}

/* The ACD (2006) and trunk (2007) feature monitors. */
int mtFeatureMonitor(int h, intptr_t *mon, int type)
{
    int rc = E_INVALID_PBX_HANDLE, m;
    LOCKED(if (valid(h)) { rc = type != 2006 && type != 2007 ? E_UNKNOWN_ATTRIBUTE : (m = new_monitor(h, MON_FEATURE, NULL)) < 0 ? E_INVALID_MONITOR_HANDLE : 0; if (!rc) *mon = mons[m].id; });
    return rc;
}

int mtMonitor(int h, intptr_t *mon, const char *dn)
{
    int rc = E_INVALID_PBX_HANDLE, m;
    LOCKED(
        if (valid(h)) {
            rc = !dn || !pbx_device_find(dn) ? E_INVALID_DEVICE : (m = new_monitor(h, MON_DEVICE, dn)) < 0 ? E_INVALID_MONITOR_HANDLE : 0;
            if (!rc) { *mon = mons[m].id; monitor_set(m); }
        });
    return rc;
}
int mtMonitorPeer(int h, intptr_t *mon, const char *dn) { return mtMonitor(h, mon, dn); }
/* The switch has no trunks, its groups no members and its sets one line each. */
int mtMonitorTrunk(int h, intptr_t *mon, int trunk) { return valid(h) ? E_INVALID_DEVICE : E_INVALID_PBX_HANDLE; }
int mtMonitorMember(int h, intptr_t *mon, const char *dn, int member) { return valid(h) ? E_INVALID_DEVICE : E_INVALID_PBX_HANDLE; }
int mtMonitorIntersect(int h, intptr_t *mon, const char *dn, const char *dn2) { return valid(h) ? E_INVALID_DEVICE : E_INVALID_PBX_HANDLE; }

int mtStopMonitor(int mon)
{
    int rc = E_INVALID_MONITOR_HANDLE;
    LOCKED(int m = mon_of(mon); if (m >= 0) { rc = 0; mons[m].id = 0; });
    return rc;
}

int mtMonitorDeviceFeatures(int h, int mon)
{
    int rc = E_INVALID_MONITOR_HANDLE;
    LOCKED(int m = mon_of(mon); if (m >= 0 && mons[m].kind == MON_DEVICE) { rc = 0; mons[m].features = 1; });
    return rc;
}

int mtStopMonitorDeviceFeatures(int mon)
{
    int rc = E_INVALID_MONITOR_HANDLE;
    LOCKED(int m = mon_of(mon); if (m >= 0) { rc = 0; mons[m].features = 0; });
    return rc;
}

int mtLineInformation(int h, const char *dn, int *type, int *members, char **name)
{
    int rc = E_INVALID_DN;
    LOCKED(pbx_device *d = dn ? pbx_device_find(dn) : NULL;
           if (d) { rc = 0; *type = d->group ? 9210 : 9212; *members = !d->group; fill(name, d->name); });
    return rc;
}

int mtTranslateAll(int h, const char *dn, int *lines, char **info)
{
    int rc = E_INVALID_DN;
    LOCKED(if (dn && pbx_device_find(dn)) { rc = 0; *lines = 1; fill(info, dn); });
    return rc;
}

/* The agent, make busy, DND and message state; a forward that is on as code 1 and the destination from the fifth character. */
int mtQueryDeviceFeature(int h, const char *dn, char **agent, int *mode, int *dnd, int *msg, char **forward)
{
    int rc = E_INVALID_DN;
    LOCKED(
        pbx_device *d = station(dn);
        if (d) {
            int i = d - pbx_devices;
            char s[64];
            rc = 0; *mode = busy[i]; *dnd = d->dnd; *msg = 0;
            fill(agent, agents[i]);
            snprintf(s, sizeof s, "\001   %s", d->fwd);
            if (d->fwd[0]) fill(forward, s);
        });
    return rc;
}

/* DND (2015) and make busy (2003) on or off. */
int mtAlterDeviceFeature(int h, const char *dn, int feature, int mode)
{
    int rc = E_INVALID_DN;
    LOCKED(
        pbx_device *d = station(dn);
        if (d && feature == 2015) { rc = 0; d->dnd = mode != 0; feature_event(dn, EV_FEATURE, mode, 1001, 0, NULL); }
        else if (d && feature == 2003) { rc = 0; busy[d - pbx_devices] = mode != 0; feature_event(dn, EV_FEATURE, mode, 1004, 0, NULL); }
        else if (d) rc = E_UNKNOWN_ATTRIBUTE);
    return rc;
}

/* The make busy reason code (2114). */
int mtAlterDeviceFeatureInteger(int h, const char *dn, int feature, int mode, int value)
{
    int rc = E_INVALID_DN;
    LOCKED(
        pbx_device *d = station(dn);
        if (d && feature == 2114) { rc = 0; busy[d - pbx_devices] = 1; feature_event(dn, EV_FEATURE, 1, 1010, value, NULL); }
        else if (d) rc = E_UNKNOWN_ATTRIBUTE);
    return rc;
}

/* Forward always (2090), agent login and logout (2031), make busy off (2003). */
int mtAlterDeviceFeatureString(int h, const char *dn, int feature, int mode, const char *s)
{
    int rc = E_INVALID_DN;
    LOCKED(
        pbx_device *d = station(dn);
        int i = d ? d - pbx_devices : 0;
        if (!d) ;
        else if (feature == 2090 && mode && !(s && *s)) rc = E_INVALID_ATTRIBUTE_VALUE;
        else if (feature == 2090) { rc = 0; snprintf(d->fwd, sizeof d->fwd, "%s", mode ? s : ""); feature_event(dn, EV_FORWARD, mode, 1200, 0, d->fwd); }
        else if (feature == 2031 && mode) {
            rc = s && *s ? 0 : E_INVALID_ATTRIBUTE_VALUE;
            for (int j = 0; j < PBX_MAXDEV; j++) if (!rc && !strcmp(agents[j], s)) rc = E_AGENT_PRESENT;
            if (!rc) { snprintf(agents[i], 32, "%s", s); feature_event(dn, EV_AGENT, 13, 2031, 0, s); pbx_trace("agent %s logged in at %s", s, dn); }
        } else if (feature == 2031) {
            rc = agents[i][0] ? 0 : E_AGENT_ABSENT;
            if (!rc) { feature_event(dn, EV_AGENT, 12, 2031, 0, agents[i]); pbx_trace("agent %s logged out at %s", agents[i], dn); agents[i][0] = 0; busy[i] = 0; }
        } else if (feature == 2003 && !mode) { rc = 0; busy[i] = 0; feature_event(dn, EV_FEATURE, 0, 1004, 0, NULL); }
        else rc = E_UNKNOWN_ATTRIBUTE);
    return rc;
}

int mtMakeCall(int h, const char *dn, const char *dest)
{
    int rc = E_INVALID_PBX_HANDLE;
    pbx_call *c;
    LOCKED(
        if (!valid(h)) ;
        else if (!station(dn)) rc = E_INVALID_DEVICE;
        else if (!dest || !*dest || !strcmp(dn, dest)) rc = E_INVALID_CALLED_DEVICE;
        else if (pbx_call_of(dn, P_CONNECTED) || !(c = pbx_call_new())) rc = E_UNABLE_TO_ORIGINATE_CALL;
        else { rc = 0; originate(c, dn, dest, next_conn++, C_MAKECALL); });
    return rc;
}

int mtAnswerCall(int mon, int conn, int *ref)
{
    int rc = E_NO_CALL_TO_ANSWER;
    pbx_call *c;
    LOCKED(
        const char *dn = mon_dn(mon);
        pbx_party *p = leg(dn, conn, P_ALERTING, &c);
        if (p) {
            rc = 0; p->state = P_CONNECTED;
            for (int i = 0; i < c->n; i++) call_event(EV_ESTABLISHED, c, &c->p[i], &c->p[i] == p ? C_ANSWER : C_ANSWERED, &c->p[i] == p ? REL_LOCAL : REL_OTHER);
            pbx_trace("call %d: %s answered", c->id, dn);
        });
    return rc;
}

int mtClearCall(int mon, int conn, int *ref)
{
    int rc = E_NO_CALL_TO_CLEAR;
    pbx_call *c;
    LOCKED(const char *dn = mon_dn(mon); if (leg(dn, conn, -1, &c)) { rc = 0; drop(c, dn, C_CLEAR); });
    return rc;
}

int mtHoldCall(int mon, int conn, int *ref)
{
    int rc = E_NO_CALL_TO_HOLD;
    pbx_call *c;
    LOCKED(const char *dn = mon_dn(mon); pbx_party *p = leg(dn, conn, P_CONNECTED, &c);
           if (p) { rc = 0; p->state = P_HELD; to_all(EV_HELD, c, dn, C_HOLD); pbx_trace("call %d: %s held", c->id, dn); });
    return rc;
}

int mtRetrieveCall(int mon, int conn, int *ref)
{
    int rc = E_NO_HELD_CALL;
    pbx_call *c;
    LOCKED(const char *dn = mon_dn(mon); pbx_party *p = leg(dn, conn, P_HELD, &c);
           if (p) { rc = 0; p->state = P_CONNECTED; to_all(EV_RETRIEVED, c, dn, C_RETRIEVE); pbx_trace("call %d: %s retrieved", c->id, dn); });
    return rc;
}

/* The active call is held and a consultation call to dest made under the same connection id. */
int mtConsultationCall(int mon, int conn, const char *dest, int *ref)
{
    int rc = E_NO_ACTIVE_CALL;
    pbx_call *h, *a;
    LOCKED(
        const char *dn = mon_dn(mon);
        pbx_party *p = leg(dn, conn, P_CONNECTED, &h);
        if (!p) ;
        else if (!dest || !*dest || !strcmp(dn, dest)) rc = E_INVALID_CALLED_DEVICE;
        else if (!(a = pbx_call_new())) rc = E_UNABLE_TO_ORIGINATE_CALL;
        else {
            rc = 0; p->state = P_HELD;
            for (int i = 0; i < h->n; i++) if (&h->p[i] != p) call_event(EV_HELD, h, &h->p[i], C_CONSCALL, REL_OTHER);
            originate(a, dn, dest, p->conn, C_CONSCALL);
        });
    pthread_mutex_lock(&pbx_lock);
    while (!rc && !pthread_equal(pthread_self(), dispatcher) && (qhead || delivering)) pthread_cond_wait(&qidle, &pbx_lock);
    pthread_mutex_unlock(&pbx_lock);
    return rc;
}

int mtCancelConsCall(int mon, int conn, int *ref)
{
    int rc = E_NO_HELD_CALL;
    pbx_call *h, *a;
    LOCKED(
        const char *dn = mon_dn(mon);
        pbx_party *pa = leg(dn, conn, P_CONNECTED, &a), *ph = leg(dn, 0, P_HELD, &h);
        if (pa && ph && a != h) { rc = 0; drop(a, dn, C_CANCELCONS); ph->state = P_CONNECTED; to_all(EV_RETRIEVED, h, dn, C_RETRIEVE); });
    return rc;
}

/* The consultation call's other parties join the held call, which dn leaves (transfer) or retrieves (conference). */
static int join(int mon, int conn, int conference)
{
    int rc = E_NO_CALL_TO_COMPLETE;
    pbx_call *h, *a;
    LOCKED(
        const char *dn = mon_dn(mon);
        pbx_party *pa = leg(dn, conn, P_CONNECTED, &a), *ph = leg(dn, 0, P_HELD, &h);
        if (pa && ph && a != h) {
            rc = 0;
            pbx_party me = *ph;
            for (int i = 0; i < a->n; i++)
                if (strcmp(a->p[i].dn, dn)) { pbx_party *np = pbx_party_add(h, a->p[i].dn, a->p[i].state); if (np) *np = a->p[i]; }
            pbx_call_free(a);
            if (conference) {
                pbx_party_find(h, dn)->state = P_CONNECTED;
                to_all(EV_CONFERENCED, h, dn, C_CONFERENCE);
                pbx_trace("call %d: conference of %d parties", h->id, h->n);
            } else {
                pbx_party_remove(h, dn);
                call_event(EV_TRANSFERRED, h, &me, C_TRANSFER, REL_LOCAL);
                int ringing = 0;
                for (int i = 0; i < h->n; i++) ringing |= h->p[i].state == P_ALERTING;
                for (int i = 0; i < h->n; i++)
                    call_event(h->p[i].state == P_ALERTING ? EV_RECEIVED : ringing ? EV_PARTY_UPDATE : EV_ESTABLISHED, h, &h->p[i], C_TRANSFER, REL_OTHER);
                pbx_trace("call %d: %s transferred", h->id, dn);
                if (h->n == 1) drop(h, h->p[0].dn, C_OTHERCLEARED);
            }
        });
    return rc;
}
int mtTransferCall(int mon, int conn, int *ref) { return join(mon, conn, 0); }
int mtConferenceCall(int mon, int conn, int *ref) { return join(mon, conn, 1); }

int mtRedirectCall(int mon, int conn, const char *dest, int *ref)
{
    int rc = E_NO_CALL_TO_DIVERT;
    pbx_call *c;
    LOCKED(
        const char *dn = mon_dn(mon);
        pbx_party *p = leg(dn, conn, P_ALERTING, &c);
        if (p && station(dest) && !pbx_party_find(c, dest)) {
            rc = 0;
            pbx_party me = *p;
            pbx_party_remove(c, dn);
            call_event(EV_DIVERTED, c, &me, C_REDIRECT, REL_LOCAL);
            ring(c, dest, C_REDIRECT);
            for (int i = 0; i < c->n; i++) if (strcmp(c->p[i].dn, dest)) call_event(EV_DELIVERED, c, &c->p[i], C_REDIRECT, REL_OTHER);
            pbx_trace("call %d: %s redirected to %s", c->id, dn, dest);
        });
    return rc;
}

int mtOutpulseDigits(int mon, int conn, const char *digits, int *ref)
{
    int rc = E_NO_ACTIVE_CALL;
    pbx_call *c;
    LOCKED(const char *dn = mon_dn(mon); if (leg(dn, conn, P_CONNECTED, &c)) { rc = 0; pbx_trace("call %d: %s sent DTMF %s", c->id, dn, digits); });
    return rc;
}

int mtSetAccountCode(int mon, int conn, const char *code, int *ref)
{
    int rc = E_NO_ACTIVE_CALL;
    pbx_call *c;
    LOCKED(const char *dn = mon_dn(mon); if (leg(dn, conn, -1, &c)) { rc = 0; pbx_trace("call %d: %s account code %s", c->id, dn, code); });
    return rc;
}
