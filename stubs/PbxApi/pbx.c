/* Stand-in PBX core: see pbx.h. */
#define _GNU_SOURCE
#include "pbx.h"
#include <stdio.h>
#include <string.h>
#include <stdlib.h>
#include <stdarg.h>

pbx_device pbx_devices[PBX_MAXDEV];
int pbx_ndevices;
pbx_call pbx_calls[PBX_MAXCALL];
pthread_mutex_t pbx_lock = PTHREAD_RECURSIVE_MUTEX_INITIALIZER_NP;
char pbx_login_user[64], pbx_login_pass[64];
static int loaded, next_call = 1;

/* Lines: "station <dn> <name...>", "group <dn> <name...>", "login <user> <password>". */
void pbx_load(void)
{
    if (loaded) return;
    loaded = 1;
    const char *path = getenv("PBX_STANDIN_CONF");
    FILE *f = fopen(path && *path ? path : "pbx-standin.conf", "r");
    if (!f) { pbx_trace("no configuration: %s", path ? path : "pbx-standin.conf"); return; }
    char line[256], kind[16], a[64], b[128];
    while (fgets(line, sizeof line, f)) {
        b[0] = 0;
        if (sscanf(line, "%15s %63s %127[^\r\n]", kind, a, b) < 2 || kind[0] == '#') continue;
        if (!strcmp(kind, "login")) {
            snprintf(pbx_login_user, sizeof pbx_login_user, "%s", a);
            snprintf(pbx_login_pass, sizeof pbx_login_pass, "%s", b);
        } else if ((!strcmp(kind, "station") || !strcmp(kind, "group")) && pbx_ndevices < PBX_MAXDEV) {
            pbx_device *d = &pbx_devices[pbx_ndevices++];
            snprintf(d->dn, sizeof d->dn, "%s", a);
            snprintf(d->name, sizeof d->name, "%s", b);
            d->group = kind[0] == 'g';
        }
    }
    fclose(f);
}

pbx_device *pbx_device_find(const char *dn)
{
    for (int i = 0; i < pbx_ndevices; i++)
        if (!strcmp(pbx_devices[i].dn, dn)) return &pbx_devices[i];
    return NULL;
}

pbx_call *pbx_call_new(void)
{
    for (int i = 0; i < PBX_MAXCALL; i++)
        if (!pbx_calls[i].id) {
            memset(&pbx_calls[i], 0, sizeof pbx_calls[i]);
            pbx_calls[i].id = next_call++;
            return &pbx_calls[i];
        }
    return NULL;
}

pbx_call *pbx_call_find(int id)
{
    for (int i = 0; i < PBX_MAXCALL; i++)
        if (id && pbx_calls[i].id == id) return &pbx_calls[i];
    return NULL;
}

pbx_party *pbx_party_find(pbx_call *c, const char *dn)
{
    for (int i = 0; c && i < c->n; i++)
        if (!strcmp(c->p[i].dn, dn)) return &c->p[i];
    return NULL;
}

pbx_party *pbx_party_add(pbx_call *c, const char *dn, int state)
{
    if (c->n >= PBX_MAXPARTY) return NULL;
    pbx_party *p = &c->p[c->n++];
    snprintf(p->dn, sizeof p->dn, "%s", dn);
    p->state = state;
    p->conn = 0;
    p->external = pbx_device_find(dn) == NULL;
    return p;
}

void pbx_party_remove(pbx_call *c, const char *dn)
{
    for (int i = 0; i < c->n; i++)
        if (!strcmp(c->p[i].dn, dn)) {
            memmove(&c->p[i], &c->p[i + 1], (c->n - i - 1) * sizeof c->p[0]);
            c->n--;
            return;
        }
}

void pbx_call_free(pbx_call *c) { memset(c, 0, sizeof *c); }

pbx_call *pbx_call_of(const char *dn, int state)
{
    for (int i = 0; i < PBX_MAXCALL; i++) {
        pbx_party *p = pbx_party_find(&pbx_calls[i], dn);
        if (pbx_calls[i].id && p && (state < 0 || p->state == state)) return &pbx_calls[i];
    }
    return NULL;
}

void pbx_trace(const char *fmt, ...)
{
    va_list ap;
    va_start(ap, fmt);
    fputs("pbx-standin: ", stderr);
    vfprintf(stderr, fmt, ap);
    fputc('\n', stderr);
    va_end(ap);
}
