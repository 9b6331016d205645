/* Stand-in PBX for the native CTI libraries the drivers call (TSAPI csta32/attprv32, MiTAI libMitai,
   CTE CteApi): a small switch that keeps its stations and calls in memory, in the process that loads
   the library. Each API front-end (tsapi.c, mitai.c, cteapi.c) turns its requests into the
   operations below and reports the resulting call states in that API's own event layout.
   The stations come from a text file: PBX_STANDIN_CONF, else pbx-standin.conf in the working folder. */
#ifndef PBX_H
#define PBX_H
#include <pthread.h>

#define PBX_MAXDEV 64
#define PBX_MAXCALL 32
#define PBX_MAXPARTY 4

enum { P_NULL = 0, P_INITIATED = 1, P_ALERTING = 2, P_CONNECTED = 3, P_HELD = 4 };

typedef struct { char dn[32]; char name[32]; int group; int dnd; char fwd[32]; } pbx_device;
typedef struct { char dn[32]; int state; int external; int conn; } pbx_party; /* conn: the API's own id of this leg (mitai.c) */
typedef struct { int id; int n; pbx_party p[PBX_MAXPARTY]; } pbx_call;

extern pbx_device pbx_devices[PBX_MAXDEV];
extern int pbx_ndevices;
extern pbx_call pbx_calls[PBX_MAXCALL];
extern pthread_mutex_t pbx_lock;
extern char pbx_login_user[64], pbx_login_pass[64];

void pbx_load(void);                          /* reads the configuration once */
pbx_device *pbx_device_find(const char *dn);
pbx_call *pbx_call_new(void);
pbx_call *pbx_call_find(int id);
pbx_party *pbx_party_find(pbx_call *c, const char *dn);
pbx_party *pbx_party_add(pbx_call *c, const char *dn, int state);
void pbx_party_remove(pbx_call *c, const char *dn);
void pbx_call_free(pbx_call *c);
pbx_call *pbx_call_of(const char *dn, int state); /* first call where dn is in that state (-1: any) */
void pbx_trace(const char *fmt, ...);         /* one line to stderr, what the switch did */
#endif
