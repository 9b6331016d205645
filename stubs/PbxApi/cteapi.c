/* Stand-in for the CTE client library CteApi.dll (and the switch behind it), as 037_ralsaRio's
   CteApi module declares it. Requests act on the stand-in PBX (pbx.c); the responses and call events
   go to the handler registered with mlOnEventMsg from a thread of their own, as 8-byte-header event
   messages whose data hold the structures at the offsets the driver marshals them from (responses
   6 bytes in, after the transaction id and the return code). Device ids are the monitor ids
   (1-64) for events and the acquire ids (101-164) for commands. */
#include "pbx.h"
#include <string.h>
#include <stdlib.h>
#include <stdio.h>

typedef struct { short len, client; unsigned char pkt, cls; short type; unsigned char data[2000]; } msg_t;
typedef void (*handler_t)(msg_t *m, unsigned app, unsigned data);

static handler_t handler;
static int app_id, addressed, registered;
static char mons[PBX_MAXDEV][32], acqs[PBX_MAXDEV][32];
#define QMAX 256
static msg_t queue[QMAX];
static int qhead, qtail, started;
static pthread_cond_t qcond = PTHREAD_COND_INITIALIZER;

enum { CP_CONFERENCE = 0, CP_CONNECTED = 2, CP_DISCONNECT = 5, CP_HOLD = 6, CP_OFFERED = 8, CP_CALL_INFO = 9,
       CP_ORIGINATED = 10, CP_TRANSFER_IMMED = 12, CP_UNHOLD = 13, CP_INITIATED = 16,
       ACQUIRE_RESP = 0x207, MONITOR_BEGIN_RESP = 0x21B, QUERY_CALL_RESP = 0x21F, QUERY_DEVICE_RESP = 0x220,
       DEVICE_FWD_ON = 0x500, DEVICE_FWD_OFF = 0x501, DEVICE_DND = 0x507 };

static void *dispatch(void *arg)
{
    for (;;) {
        pthread_mutex_lock(&pbx_lock);
        while (qhead == qtail) pthread_cond_wait(&qcond, &pbx_lock);
        msg_t m = queue[qhead++ % QMAX];
        handler_t h = handler;
        pthread_mutex_unlock(&pbx_lock);
        if (h) h(&m, app_id, 0);
    }
    return NULL;
}

static unsigned char *msg(int type, int resp)
{
    msg_t *m = &queue[qtail++ % QMAX];
    memset(m, 0, sizeof *m);
    m->len = sizeof *m; m->pkt = 3; m->type = type;
    pthread_cond_signal(&qcond);
    return m->data + (resp ? 6 : 0);
}
static void put16(unsigned char *b, int off, int v) { b[off] = v & 0xFF; b[off + 1] = (v >> 8) & 0xFF; }
static void putstr(unsigned char *b, int off, const char *s, int max) { strncpy((char *)b + off, s ? s : "", max); }

static int mon_of(const char *dn) { for (int i = 0; i < PBX_MAXDEV; i++) if (!strcmp(mons[i], dn)) return i + 1; return 0; }
static const char *acq_dn(int id) { return id > 100 && id <= 100 + PBX_MAXDEV && acqs[id - 101][0] ? acqs[id - 101] : NULL; }

/* A call-processing event to the monitor of dn: deviceId, callId, then a third short (reason or callId2). */
static unsigned char *cp(int type, const char *dn, int call, int third)
{
    int mon = mon_of(dn);
    static unsigned char sink[2000];
    if (!mon) return sink;
    unsigned char *d = msg(type, 0);
    put16(d, 0, mon); put16(d, 2, call); put16(d, 4, third);
    return d;
}

/* The call data of dn's leg: its own end, the far end, the kind (1 internal, 2 incoming). */
static void call_info(unsigned char *d, pbx_call *c, const char *dn)
{
    pbx_party *me = pbx_party_find(c, dn), *far = NULL;
    for (int i = 0; i < c->n; i++) if (strcmp(c->p[i].dn, dn)) { far = &c->p[i]; break; }
    pbx_device *md = pbx_device_find(dn), *fd = far ? pbx_device_find(far->dn) : NULL;
    putstr(d, 6, dn, 25); putstr(d, 32, md ? md->name : "", 25);
    if (far) { putstr(d, 92, far->dn, 25); putstr(d, 118, fd ? fd->name : "", 25); }
    put16(d, 258, (far && !far->external ? 1 : 0) | (c->p[0].dn[0] && strcmp(c->p[0].dn, dn) ? 2 : 0));
    put16(d, 260, me ? me->state : -1);
}

static void drop(pbx_call *c, const char *dn)
{
    pbx_party_remove(c, dn);
    cp(CP_DISCONNECT, dn, c->id, 0);
    if (c->n == 1) { char last[32]; strcpy(last, c->p[0].dn); pbx_party_remove(c, last); cp(CP_DISCONNECT, last, c->id, 0); }
    if (c->n == 0) pbx_call_free(c);
}

/* Originated and offered name the set's own line (callDn) at 10; the far end comes with the call info. */
static void offer(pbx_call *c, const char *to)
{
    pbx_party_add(c, to, P_ALERTING);
    putstr(cp(CP_OFFERED, to, c->id, 0), 10, to, 31);
    unsigned char *d = cp(CP_CALL_INFO, to, c->id, 0);
    if (mon_of(to)) { put16(d, 2, c->id); call_info(d, c, to); }
}

#define LOCKED(...) do { pthread_mutex_lock(&pbx_lock); pbx_load(); __VA_ARGS__; pthread_mutex_unlock(&pbx_lock); } while (0)
#define CALL_OF(dev, call) const char *dn = acq_dn(dev); pbx_call *c = pbx_call_find(call); pbx_party *p = dn ? pbx_party_find(c, dn) : NULL

/* The switch answers on this machine only: another address leaves the application unregistered. */
short mlSetIpcNetworkAddress(unsigned char *ip)
{
    LOCKED(addressed = ip && (!strncmp((char *)ip, "127.", 4) || !strcmp((char *)ip, "localhost")); pbx_trace("CTE address %s", ip));
    return 0;
}

short mlOnEventMsg(unsigned char cls, handler_t h)
{
    LOCKED(
        handler = h;
        if (!started) { pthread_t t; started = 1; pthread_create(&t, NULL, dispatch, NULL); pthread_detach(t); });
    return 0;
}

short mbRegisterApplication(int hwnd, char **name, int *appId)
{
    short rc = 0;
    LOCKED(if (!addressed) rc = 6; else { registered = 1; *appId = app_id = 7; });
    return rc;
}

short mbDeregisterApplication(int app) { LOCKED(registered = 0; memset(mons, 0, sizeof mons); memset(acqs, 0, sizeof acqs)); return 0; }
short mbRegisterService(short service) { return registered ? 0 : 6; }

short mbQueryServerVersion(char **buf, short size)
{
    char *s = malloc(32);
    strcpy(s, "CTE stand-in 1.0");
    *buf = s;
    return 0;
}

/* The directory: the stations as a comma list ("201,202,203"), and the groups as 18-byte entries
   (dn 8, name 8, number of extensions: a stand-in group rings every station). */
short mbGetDeviceListEx(char **list, short bitmap, short size)
{
    char *s = calloc(size > 0 ? size : 1, 1);
    LOCKED(
        for (int i = 0; i < pbx_ndevices; i++)
            if (!pbx_devices[i].group && strlen(s) + strlen(pbx_devices[i].dn) + 2 < (size_t)size)
                sprintf(s + strlen(s), "%s%s", *s ? "," : "", pbx_devices[i].dn));
    *list = s;
    return 0;
}

short mbGetHuntGroupList(short *n, unsigned char *list)
{
    LOCKED(
        int stations = 0;
        *n = 0;
        for (int i = 0; i < pbx_ndevices; i++) stations += !pbx_devices[i].group;
        for (int i = 0; i < pbx_ndevices && *n < 30; i++)
            if (pbx_devices[i].group) {
                unsigned char *e = list + 18 * (*n)++;
                strncpy((char *)e, pbx_devices[i].dn, 8); strncpy((char *)e + 8, pbx_devices[i].name, 8);
                put16(e, 16, stations);
            });
    return 0;
}

short mtMonitorDeviceBegin(char **dn, int *trans)
{
    LOCKED(
        pbx_device *d = pbx_device_find(*dn);
        int id = -1;
        for (int i = 0; d && i < PBX_MAXDEV; i++) if (!mons[i][0]) { snprintf(mons[i], 32, "%s", *dn); id = i + 1; break; }
        unsigned char *r = msg(MONITOR_BEGIN_RESP, 1);
        put16(r, 0, id); putstr(r, 2, *dn, 25));
    return 0;
}

short mtMonitorDeviceEnd(short dev, int *trans) { LOCKED(if (dev > 0 && dev <= PBX_MAXDEV) mons[dev - 1][0] = 0); return 0; }

short mtQueryDevice(short dev, short mask, int *trans)
{
    LOCKED(
        if (dev > 0 && dev <= PBX_MAXDEV && mons[dev - 1][0]) {
            pbx_device *d = pbx_device_find(mons[dev - 1]);
            pbx_call *c = pbx_call_of(mons[dev - 1], -1);
            unsigned char *r = msg(QUERY_DEVICE_RESP, 1);
            put16(r, 0, dev); putstr(r, 34, d->dn, 25); putstr(r, 60, d->name, 25);
            put16(r, 86, c ? c->id : -1); put16(r, 90, d->dnd ? 2 : 0);
        });
    return 0;
}

short mtQueryCall(short dev, short call, int *trans)
{
    LOCKED(
        pbx_call *c = pbx_call_find(call);
        const char *dn = dev > 0 && dev <= PBX_MAXDEV ? mons[dev - 1] : "";
        unsigned char *r = msg(QUERY_CALL_RESP, 1);
        put16(r, 0, dev);
        if (c && pbx_party_find(c, dn)) { put16(r, 2, call); call_info(r, c, dn); } else put16(r, 2, -1));
    return 0;
}

/* Handles are handed out in turn, as a switch issues fresh ones: a late release of an ended session
   (the driver releases 250 ms after its last command) then frees no newer session. */
short mtAcquire(char **dn, unsigned char prio, int *trans)
{
    static int next;
    LOCKED(
        if (pbx_device_find(*dn)) for (int k = 0, i; k < PBX_MAXDEV; k++) if (!acqs[i = (next + k) % PBX_MAXDEV][0]) {
            next = i + 1;
            snprintf(acqs[i], 32, "%s", *dn);
            unsigned char *r = msg(ACQUIRE_RESP, 1);
            put16(r, 0, 101 + i); putstr(r, 2, *dn, 25);
            break;
        });
    return 0;
}

short mtRelease(short dev, int *trans) { LOCKED(if (acq_dn(dev)) acqs[dev - 101][0] = 0); return 0; }

short mtMakeCall(short dev, char **dial, char **facility, int *trans)
{
    short rc = 33;
    LOCKED(
        const char *dn = acq_dn(dev);
        pbx_call *c;
        if (dn && *dial && **dial && !pbx_call_of(dn, P_CONNECTED) && (c = pbx_call_new())) {
            rc = 0;
            pbx_party_add(c, dn, P_INITIATED);
            putstr(cp(CP_INITIATED, dn, c->id, 0), 8, dn, 31);
            pbx_party_find(c, dn)->state = P_CONNECTED;
            putstr(cp(CP_ORIGINATED, dn, c->id, 0), 10, dn, 31);
            pbx_device *d = pbx_device_find(*dial);
            if (d && !d->group) offer(c, *dial); else pbx_party_add(c, *dial, P_CONNECTED);
            pbx_trace("call %d: %s -> %s", c->id, dn, *dial);
        });
    return rc;
}

short mtAnswerCall(short dev, short call, int *trans)
{
    short rc = 41;
    LOCKED(
        CALL_OF(dev, call);
        if (p && p->state == P_ALERTING) {
            rc = 0; p->state = P_CONNECTED;
            for (int i = 0; i < c->n; i++) cp(CP_CONNECTED, c->p[i].dn, c->id, 0);
            pbx_trace("call %d: %s answered", c->id, dn);
        });
    return rc;
}

static short disconnect(short dev, short call)
{
    short rc = 48;
    LOCKED(CALL_OF(dev, call); if (p) { rc = 0; pbx_trace("call %d: %s cleared", c->id, dn); drop(c, dn); });
    return rc;
}
short mtDisconnectCall(short dev, short call, int *trans) { return disconnect(dev, call); }
short mbDisconnectCall(short dev, short call) { return disconnect(dev, call); }

short mtHoldCall(short dev, short call, unsigned char type, int *trans)
{
    short rc = 46;
    LOCKED(CALL_OF(dev, call); if (p && p->state == P_CONNECTED) { rc = 0; p->state = P_HELD; cp(CP_HOLD, dn, c->id, 0); });
    return rc;
}

static short unhold(short dev, short call)
{
    short rc = 47;
    LOCKED(CALL_OF(dev, call); if (p && p->state == P_HELD) { rc = 0; p->state = P_CONNECTED; cp(CP_UNHOLD, dn, c->id, 0); });
    return rc;
}
short mtUnholdCall(short dev, short call, int *trans) { return unhold(dev, call); }
short mbUnholdCall(short dev, short call) { return unhold(dev, call); }

short mtRedirectCall(short dev, short call, char **to, int *trans)
{
    short rc = 36;
    LOCKED(
        CALL_OF(dev, call);
        if (p && p->state == P_ALERTING && pbx_device_find(*to)) {
            rc = 0;
            pbx_party_remove(c, dn); cp(CP_DISCONNECT, dn, c->id, 0);
            offer(c, *to);
            pbx_trace("call %d: %s redirected to %s", c->id, dn, *to);
        });
    return rc;
}

short mtTransferCall(short dev, short call, char **to, int *trans)
{
    short rc = 46;
    LOCKED(
        CALL_OF(dev, call);
        if (p && pbx_device_find(*to)) {
            rc = 0;
            pbx_party_remove(c, dn); cp(CP_TRANSFER_IMMED, dn, c->id, 0);
            offer(c, *to);
            pbx_trace("call %d: %s transferred to %s", c->id, dn, *to);
        });
    return rc;
}

/* The held call's other parties move to the consultation call; the controller leaves the held one. */
short mtConnectCalls(short dev, short held, short active, int *trans)
{
    short rc = 45;
    LOCKED(
        const char *dn = acq_dn(dev);
        pbx_call *c1 = pbx_call_find(held), *c2 = pbx_call_find(active);
        if (dn && c1 && c2 && c1 != c2 && pbx_party_find(c1, dn) && pbx_party_find(c2, dn)) {
            rc = 0;
            for (int i = 0; i < c1->n; i++) if (strcmp(c1->p[i].dn, dn)) {
                pbx_party_add(c2, c1->p[i].dn, P_CONNECTED);
                cp(CP_TRANSFER_IMMED, c1->p[i].dn, c1->id, c2->id);
            }
            cp(CP_DISCONNECT, dn, c1->id, 0);
            pbx_trace("call %d: joined into call %d", c1->id, c2->id);
            pbx_call_free(c1);
        });
    return rc;
}

/* A conference on the first call: the consultation call's parties join it. */
short mtJoinCalls(short dev, short first, short second, int *trans)
{
    short rc = 45;
    LOCKED(
        const char *dn = acq_dn(dev);
        pbx_call *c1 = pbx_call_find(first), *c2 = pbx_call_find(second);
        if (dn && c1 && c2 && c1 != c2 && pbx_party_find(c1, dn) && pbx_party_find(c2, dn)) {
            rc = 0;
            for (int i = 0; i < c1->n; i++) { if (strcmp(c1->p[i].dn, dn)) cp(CP_CONFERENCE, c1->p[i].dn, c1->id, 0); c1->p[i].state = P_CONNECTED; }
            for (int i = 0; i < c2->n; i++) if (strcmp(c2->p[i].dn, dn)) {
                pbx_party_add(c1, c2->p[i].dn, P_CONNECTED);
                cp(CP_CONFERENCE, c2->p[i].dn, c1->id, c2->id);
            }
            cp(CP_CONFERENCE, dn, c1->id, c2->id);
            cp(CP_DISCONNECT, dn, c2->id, 0);
            pbx_trace("call %d: conference of %d parties", c1->id, c1->n);
            pbx_call_free(c2);
        });
    return rc;
}

short mtSetDoNotDisturb(short dev, short status, int *trans)
{
    LOCKED(const char *dn = acq_dn(dev); pbx_device *d = dn ? pbx_device_find(dn) : NULL;
           if (d) { d->dnd = status != 0; put16(cp(DEVICE_DND, dn, 0, 0), 2, d->dnd); });
    return 0;
}

short mtEnableCallForward(short dev, char **to, int *trans)
{
    LOCKED(const char *dn = acq_dn(dev); pbx_device *d = dn ? pbx_device_find(dn) : NULL;
           if (d) { snprintf(d->fwd, 32, "%s", *to); putstr(cp(DEVICE_FWD_ON, dn, 0, 0), 2, d->fwd, 25); });
    return 0;
}

short mtDisableCallForward(short dev, char **to, int *trans)
{
    LOCKED(const char *dn = acq_dn(dev); pbx_device *d = dn ? pbx_device_find(dn) : NULL;
           if (d) { d->fwd[0] = 0; cp(DEVICE_FWD_OFF, dn, 0, 0); });
    return 0;
}

short mtTransmitDigits(short dev, short call, char **digits, int *trans)
{
    short rc = 50;
    LOCKED(CALL_OF(dev, call); if (p && p->state == P_CONNECTED) { rc = 0; pbx_trace("call %d: %s sent DTMF %s", c->id, dn, *digits); });
    return rc;
}
