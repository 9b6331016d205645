/* Stand-in for the TSAPI client libraries csta32.dll and attprv32.dll (and the telephony server
   behind them), as 012_torviniaAvaya's Tsapi module declares them. Requests act on the stand-in
   PBX (pbx.c); confirmations and monitor events are queued and handed out by acsGetEventPoll in
   the byte layout the driver reads: header (handle, class, type, invoke id or monitor id) and the
   event from byte 12; connections are 72 bytes (call id, 64-byte device, type). */
#include "pbx.h"
#include <string.h>
#include <stdio.h>

typedef struct { int callID; char deviceID[64]; int devIDType; } conn_t;
typedef struct { unsigned char buf[2048]; int len; unsigned char priv[256]; int privlen; } event_t;

#define QMAX 256
static event_t queue[QMAX];
static int qhead, qtail, stream_open;
static struct { int xref; char dn[32]; } mons[PBX_MAXDEV];
static int next_xref = 1000;

enum { ACSCONF = 2, CSTAUNSOL = 4, CSTACONF = 5 };

static void put32(unsigned char *b, int off, int v) { for (int i = 0; i < 4; i++) b[off + i] = (v >> (8 * i)) & 0xFF; }
static void putstr(unsigned char *b, int off, const char *s, int max) { strncpy((char *)b + off, s ? s : "", max); }
static void putconn(unsigned char *b, int off, int call, const char *dn) { put32(b, off, call); putstr(b, off + 4, dn, 63); }

static event_t *ev_new(int cls, int type, int id)
{
    event_t *e = &queue[qtail % QMAX];
    memset(e, 0, sizeof *e);
    put32(e->buf, 0, 1);
    e->buf[4] = cls; e->buf[6] = type;
    put32(e->buf, 8, id);
    e->len = 600;
    qtail++;
    if (qtail - qhead > QMAX) qhead = qtail - QMAX;
    return e;
}
static void conf(int type, int invoke) { ev_new(CSTACONF, type, invoke); }
static void failure(int invoke, int cause) { event_t *e = ev_new(CSTACONF, 53, invoke); put32(e->buf, 12, cause); }

/* private data of a confirmation: tag-length-value fields from byte 40 (6 bytes after the header) */
static void priv_tlv(event_t *e, int tag, const char *v, int n)
{
    if (!e->privlen) { memcpy(e->priv, "ECS", 3); e->privlen = 40; }
    e->priv[e->privlen] = tag; e->priv[e->privlen + 1] = n;
    memcpy(e->priv + e->privlen + 2, v, n);
    e->privlen += 2 + n;
    e->priv[32] = (e->privlen - 34) & 0xFF;
}

static int local_state(pbx_call *c, const char *dn)
{
    pbx_party *p = pbx_party_find(c, dn);
    return p ? p->state : -1;
}

/* A call event to every monitor of the call's parties and of extra: a and b are connections, d1-d3
   devices, each at the offsets of that event type; the local state is the receiver's own. */
static void report(pbx_call *c, const char *extra, int type, int acall, const char *adev, int bcall,
                   const char *bdev, const char *d1, const char *d2, const char *d3)
{
    for (int m = 0; m < PBX_MAXDEV; m++) {
        if (!mons[m].xref) continue;
        const char *dn = mons[m].dn;
        if (!pbx_party_find(c, dn) && !(extra && !strcmp(extra, dn))) continue;
        event_t *e = ev_new(CSTAUNSOL, type, mons[m].xref);
        unsigned char *p = e->buf + 12;
        int local = local_state(c, dn), at = 72;
        putconn(p, 0, acall, adev);
        switch (type) {
        case 66: break;
        case 63: putstr(p, 72, d1, 63); putstr(p, 144, d2, 63); at = 216; break;
        case 57: case 59: putstr(p, 72, d1, 63); putstr(p, 144, d2, 63); putstr(p, 216, d3, 63); at = 360; break;
        case 56: case 61: case 65: putstr(p, 72, d1, 63); at = 144; break;
        case 62: putstr(p, 144, d2, 63); at = 216; break;
        case 55: case 67: putconn(p, 72, bcall, bdev); putstr(p, 144, d1, 63); putstr(p, 216, d2, 63); at = 584; break;
        }
        put32(p, at, local);
        put32(p, at + 4, -1);
    }
}

static pbx_party *party_of(const conn_t *cn, pbx_call **pc)
{
    *pc = pbx_call_find(cn->callID);
    return *pc ? pbx_party_find(*pc, cn->deviceID) : NULL;
}

/* The parties still in a call after one left: a lone party is cleared too. */
static void drop(pbx_call *c, const char *dn)
{
    pbx_party_remove(c, dn);
    report(c, dn, 56, c->id, dn, 0, 0, dn, 0, 0);
    if (c->n == 1) {
        char last[32];
        strcpy(last, c->p[0].dn);
        pbx_party_remove(c, last);
        report(c, last, 56, c->id, last, 0, 0, last, 0, 0);
    }
    if (c->n == 0) pbx_call_free(c);
}

/* A new call from a station: initiated, originated, then delivered to a station or out to the network. */
static pbx_call *originate(const char *from, const char *to)
{
    pbx_call *c = pbx_call_new();
    if (!c) return NULL;
    pbx_party_add(c, from, P_INITIATED);
    report(c, 0, 66, c->id, from, 0, 0, 0, 0, 0);
    pbx_party_find(c, from)->state = P_CONNECTED;
    report(c, 0, 63, c->id, from, 0, 0, from, to, 0);
    pbx_device *d = pbx_device_find(to);
    if (d && !d->group) {
        pbx_party_add(c, to, P_ALERTING);
        report(c, 0, 57, c->id, to, 0, 0, to, from, to);
    } else {
        pbx_party_add(c, to, P_CONNECTED);
        report(c, 0, 62, c->id, "T1", 0, 0, 0, to, 0);
    }
    pbx_trace("call %d: %s -> %s", c->id, from, to);
    return c;
}

int acsOpenStream(int *h, int idtype, int invoke, int stype, const char *server, const char *login, const char *pass,
                  const char *app, int level, const char *apiver, int a, int b, int c, int d, const char *priv)
{
    pthread_mutex_lock(&pbx_lock);
    pbx_load();
    int ok = login && pass && !strcmp(login, pbx_login_user) && !strcmp(pass, pbx_login_pass);
    pbx_trace("open stream %s for %s: %s", server ? server : "", login ? login : "", ok ? "accepted" : "refused");
    if (ok) {
        *h = 1;
        stream_open = 1;
        event_t *e = ev_new(ACSCONF, 2, invoke);
        putstr(e->buf, 12, apiver, 15);
        putstr(e->buf, 33, "stand-in", 15);
        putstr(e->buf, 54, "stand-in", 15);
        putstr(e->buf, 75, "stand-in", 15);
    }
    pthread_mutex_unlock(&pbx_lock);
    return ok ? 0 : -11;
}

int acsCloseStream(int h, int invoke, int priv)
{
    pthread_mutex_lock(&pbx_lock);
    stream_open = 0;
    memset(mons, 0, sizeof mons);
    qhead = qtail;
    pthread_mutex_unlock(&pbx_lock);
    return 0;
}

int acsGetEventPoll(int h, unsigned char *buf, int *size, unsigned char *priv, int *num)
{
    int rc = -8;
    pthread_mutex_lock(&pbx_lock);
    if (!stream_open || h != 1) rc = -10;
    else if (qhead < qtail) {
        event_t *e = &queue[qhead++ % QMAX];
        int n = e->len < *size ? e->len : *size;
        memcpy(buf, e->buf, n);
        *size = n;
        if (e->privlen) memcpy(priv, e->priv, e->privlen); else priv[32] = priv[33] = 0;
        *num = qtail - qhead;
        rc = 0;
    }
    pthread_mutex_unlock(&pbx_lock);
    return rc;
}

#define LOCKED(...) do { pthread_mutex_lock(&pbx_lock); pbx_load(); __VA_ARGS__; pthread_mutex_unlock(&pbx_lock); } while (0)

int cstaMonitorDevice(int h, int inv, const char *dn, const char *filter, int priv)
{
    LOCKED(
        if (!pbx_device_find(dn) && strcmp(dn, "T#")) failure(inv, 12);
        else for (int m = 0; m < PBX_MAXDEV; m++) if (!mons[m].xref) {
            mons[m].xref = next_xref++;
            snprintf(mons[m].dn, sizeof mons[m].dn, "%s", dn);
            event_t *e = ev_new(CSTACONF, 114, inv);
            put32(e->buf, 12, mons[m].xref);
            break;
        });
    return 0;
}

int cstaMonitorStop(int h, int inv, int xref, int priv)
{
    LOCKED(
        for (int m = 0; m < PBX_MAXDEV; m++) if (mons[m].xref == xref) mons[m].xref = 0;
        conf(118, inv));
    return 0;
}

int cstaQueryDeviceInfo(int h, int inv, const char *dn, int priv)
{
    LOCKED(
        pbx_device *d = pbx_device_find(dn);
        if (!d) failure(inv, 41);
        else { event_t *e = ev_new(CSTACONF, 38, inv); char cls = d->group ? 1 : 2; priv_tlv(e, 1, &cls, 1); priv_tlv(e, 2, dn, strlen(dn)); });
    return 0;
}

int cstaGetDeviceList(int h, int inv, int index, int level)
{
    LOCKED(
        event_t *e = ev_new(CSTACONF, 127, inv);
        e->buf[20] = e->buf[21] = 0xFF;
        e->buf[24] = pbx_ndevices;
        for (int i = 0; i < pbx_ndevices; i++) putstr(e->buf, 26 + 64 * i, pbx_devices[i].dn, 24);
        if (26 + 64 * pbx_ndevices > e->len) e->len = 26 + 64 * pbx_ndevices);
    return 0;
}

int cstaSetDoNotDisturb(int h, int inv, const char *dn, int on, int priv)
{
    LOCKED(
        pbx_device *d = pbx_device_find(dn);
        if (!d) failure(inv, 12); else { d->dnd = on != 0; event_t *e = ev_new(CSTACONF, 30, inv); put32(e->buf, 12, d->dnd); });
    return 0;
}

int cstaQueryDoNotDisturb(int h, int inv, const char *dn, int priv)
{
    LOCKED(
        pbx_device *d = pbx_device_find(dn);
        if (!d) failure(inv, 12); else { event_t *e = ev_new(CSTACONF, 30, inv); put32(e->buf, 12, d->dnd); });
    return 0;
}

int cstaSetForwarding(int h, int inv, const char *dn, int type, int on, const char *to, int priv)
{
    LOCKED(
        pbx_device *d = pbx_device_find(dn);
        if (!d) failure(inv, 12); else { snprintf(d->fwd, sizeof d->fwd, "%s", on && to ? to : ""); conf(32, inv); });
    return 0;
}

int cstaMakeCall(int h, int inv, const char *from, const char *to, int priv)
{
    LOCKED(
        pbx_device *d = pbx_device_find(from);
        if (!d || !to || !*to || pbx_call_of(from, -1)) failure(inv, d ? 22 : 12);
        else { conf(24, inv); originate(from, to); });
    return 0;
}

int cstaAnswerCall(int h, int inv, conn_t *cn, int priv)
{
    LOCKED(
        pbx_call *c; pbx_party *p = party_of(cn, &c);
        if (!p || p->state != P_ALERTING) failure(inv, 22);
        else {
            conf(24, inv);
            p->state = P_CONNECTED;
            report(c, 0, 59, c->id, p->dn, 0, 0, p->dn, c->p[0].dn, p->dn);
            pbx_trace("call %d: %s answered", c->id, p->dn);
        });
    return 0;
}

int cstaClearConnection(int h, int inv, conn_t *cn, int priv)
{
    LOCKED(
        pbx_call *c; pbx_party *p = party_of(cn, &c);
        if (!p) failure(inv, 13);
        else { conf(24, inv); pbx_trace("call %d: %s cleared", c->id, cn->deviceID); drop(c, cn->deviceID); });
    return 0;
}

static int hold(pbx_call *c, pbx_party *p)
{
    p->state = P_HELD;
    report(c, 0, 61, c->id, p->dn, 0, 0, p->dn, 0, 0);
    return 0;
}

int cstaHoldCall(int h, int inv, conn_t *cn, int reservation, int priv)
{
    LOCKED(
        pbx_call *c; pbx_party *p = party_of(cn, &c);
        if (!p || p->state != P_CONNECTED) failure(inv, 22); else { conf(24, inv); hold(c, p); });
    return 0;
}

static void retrieve(pbx_call *c, pbx_party *p)
{
    p->state = P_CONNECTED;
    report(c, 0, 65, c->id, p->dn, 0, 0, p->dn, 0, 0);
}

int cstaRetrieveCall(int h, int inv, conn_t *cn, int priv)
{
    LOCKED(
        pbx_call *c; pbx_party *p = party_of(cn, &c);
        if (!p || p->state != P_HELD) failure(inv, 22); else { conf(24, inv); retrieve(c, p); });
    return 0;
}

int cstaConsultationCall(int h, int inv, conn_t *cn, const char *to, int priv)
{
    LOCKED(
        pbx_call *c; pbx_party *p = party_of(cn, &c);
        if (!p || p->state != P_CONNECTED || !to || !*to) failure(inv, 22);
        else {
            event_t *e = ev_new(CSTACONF, 14, inv);
            hold(c, p);
            pbx_call *n = originate(cn->deviceID, to);
            putconn(e->buf, 12, n ? n->id : 0, cn->deviceID);
        });
    return 0;
}

/* Joins the held call into the active one: the merged call keeps the active call's id. */
static pbx_call *merge(conn_t *held, conn_t *active, pbx_call **old)
{
    pbx_call *c1, *c2;
    pbx_party *p1 = party_of(held, &c1), *p2 = party_of(active, &c2);
    if (!p1 || !p2 || c1 == c2) return NULL;
    for (int i = 0; i < c1->n; i++)
        if (strcmp(c1->p[i].dn, held->deviceID)) pbx_party_add(c2, c1->p[i].dn, c1->p[i].state == P_HELD ? P_CONNECTED : c1->p[i].state);
    *old = c1;
    return c2;
}

static const char *other(pbx_call *c, const char *dn)
{
    for (int i = c->n - 1; i >= 0; i--) if (strcmp(c->p[i].dn, dn)) return c->p[i].dn;
    return "";
}

/* The party reached by the consultation (the transferred-to or added party): the other end of the active call. */
static void consulted(const conn_t *active, char *dn)
{
    pbx_call *c;
    snprintf(dn, 32, "%s", party_of(active, &c) ? other(c, active->deviceID) : "");
}

int cstaTransferCall(int h, int inv, conn_t *held, conn_t *active, int priv)
{
    LOCKED(
        char to[32];
        consulted(active, to);
        pbx_call *old, *c = merge(held, active, &old);
        if (!c) failure(inv, 13);
        else {
            conf(24, inv);
            int oldid = old->id;
            pbx_call_free(old);
            pbx_party_remove(c, active->deviceID);
            report(c, active->deviceID, 67, oldid, held->deviceID, c->id, active->deviceID, active->deviceID, to, 0);
            pbx_trace("call %d: %s transferred to %s", c->id, active->deviceID, to);
        });
    return 0;
}

int cstaConferenceCall(int h, int inv, conn_t *held, conn_t *active, int priv)
{
    LOCKED(
        char added[32];
        consulted(active, added);
        pbx_call *old, *c = merge(held, active, &old);
        if (!c) failure(inv, 13);
        else {
            conf(24, inv);
            int oldid = old->id;
            pbx_call_free(old);
            report(c, 0, 55, oldid, held->deviceID, c->id, active->deviceID, active->deviceID, added, 0);
            pbx_trace("call %d: conference of %d parties", c->id, c->n);
        });
    return 0;
}

int cstaReconnectCall(int h, int inv, conn_t *active, conn_t *held, int priv)
{
    LOCKED(
        pbx_call *c1, *c2;
        pbx_party *p1 = party_of(active, &c1), *p2 = party_of(held, &c2);
        if (!p1 || !p2 || p2->state != P_HELD) failure(inv, 22);
        else { conf(24, inv); drop(c1, active->deviceID); retrieve(c2, p2); });
    return 0;
}

/* Requests the stand-in does not serve get a universal failure (invalid feature). */
#define REFUSED(name, ...) int name(int h, int inv, __VA_ARGS__) { LOCKED(failure(inv, 15)); return 0; }
REFUSED(cstaDeflectCall, conn_t *cn, const char *to, int priv)
REFUSED(cstaQueryAgentState, const char *dn, int priv)
REFUSED(cstaSetAgentState, const char *dn, int mode, const char *agent, const char *group, const char *pw, const char *priv)
REFUSED(cstaQueryForwarding, const char *dn, int priv)
REFUSED(cstaQueryMsgWaitingInd, const char *dn, int priv)

/* A device snapshot: its hook state at byte 12 (0 on hook) and, off hook, the connection of its call at byte 28. */
int cstaSnapshotDeviceReq(int h, int inv, const char *dn, int priv)
{
    LOCKED(
        pbx_call *c = pbx_call_of(dn, -1);
        event_t *e = ev_new(CSTACONF, 123, inv);
        put32(e->buf, 12, c != NULL);
        if (c) putconn(e->buf, 28, c->id, dn));
    return 0;
}

/* attprv32: private data for the escape service. Byte 34 names the service, its arguments follow. */
static void att_header(unsigned char *b, int service, int len)
{
    memset(b, 0, 40);
    memcpy(b, "ECS", 3);
    b[32] = len + 1;
    b[34] = service;
}

int attQueryDeviceName(unsigned char *b, const char *dn)
{
    att_header(b, 1, strlen(dn) + 1);
    strcpy((char *)b + 35, dn);
    return 0;
}

int attSendDTMFTone(unsigned char *b, conn_t *sender, void *receivers, const char *tones, int duration, int pause)
{
    att_header(b, 2, 4 + 64 + strlen(tones) + 1);
    put32(b, 35, sender->callID);
    putstr(b, 39, sender->deviceID, 63);
    strcpy((char *)b + 103, tones);
    return 0;
}

int attV6SetAgentState(unsigned char *b, int mode, int reason, int pending)
{
    att_header(b, 3, 8);
    put32(b, 35, mode);
    put32(b, 39, reason);
    return 0;
}

int cstaEscapeService(int h, int inv, unsigned char *b)
{
    LOCKED(
        if (b[34] == 1) {
            pbx_device *d = pbx_device_find((char *)b + 35);
            if (!d) failure(inv, 12);
            else { event_t *e = ev_new(CSTACONF, 90, inv); priv_tlv(e, 1, "", 0); priv_tlv(e, 2, d->dn, strlen(d->dn)); priv_tlv(e, 3, d->name, strlen(d->name)); }
        } else if (b[34] == 2) {
            conn_t cn; cn.callID = b[35] | b[36] << 8 | b[37] << 16 | b[38] << 24;
            snprintf(cn.deviceID, sizeof cn.deviceID, "%s", (char *)b + 39);
            pbx_call *c; pbx_party *p = party_of(&cn, &c);
            if (!p || p->state != P_CONNECTED) failure(inv, 13);
            else { conf(24, inv); pbx_trace("call %d: %s sent DTMF %s", c->id, cn.deviceID, (char *)b + 103); }
        } else failure(inv, 15));
    return 0;
}
