/* Stand-in for the management side of the Mitel call server that the drivers read their directory
   from. 011_zalraNor uses a telnet-like text console (login, the menu with "6 Maintenance", then
   commands) and the LPR printer port that "formprint <form> /port lpr1" prints the form to ("/port
   lpr3" prints it on the console itself); each form ends with FORMPRINT REQUEST COMPLETED.
   044_elteMex uses the web interface over HTTPS (a self-signed certificate made at start): the
   login page sets the session cookies, and each form is exported as a CSV file. Both are made from
   the stand-in PBX's configuration (stubs/PbxApi: the file that PBX_STANDIN_CONF names, else
   pbx-standin.conf): "station" lines are the sets, "group" lines the hunt groups, "agent" lines
   the agent ids, "login" the user and password. Usage: mitel-console [console-port [lpr-port
   [web-port]]] (23, 1754 and 443), on 127.0.0.1. */
#define _GNU_SOURCE
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <unistd.h>
#include <poll.h>
#include <signal.h>
#include <stdarg.h>
#include <arpa/inet.h>
#include <sys/socket.h>
#include <sys/time.h>
#include <openssl/ssl.h>
#include <openssl/rand.h>

#define MAXCLIENT 8
static char user[64], password[64], stations[64][2][32], agents[64][2][32], groups[64][2][32];
static int nstations, nagents, ngroups;
/* kind 0 free, 1 console, 2 printer; console state 0 user, 1 password, 2 logged in, then esc: the next key is a menu choice */
static struct { int fd, kind, state, esc; char line[256], user[64]; int len; } clients[MAXCLIENT];

static void load(void)
{
    const char *path = getenv("PBX_STANDIN_CONF");
    FILE *f = fopen(path && *path ? path : "pbx-standin.conf", "r");
    char s[256], kind[16], a[64], b[128];
    if (!f) { fprintf(stderr, "mitel-console: no configuration\n"); exit(1); }
    while (fgets(s, sizeof s, f)) {
        b[0] = 0;
        if (sscanf(s, "%15s %63s %127[^\r\n]", kind, a, b) < 2) continue;
        if (!strcmp(kind, "login")) { snprintf(user, sizeof user, "%s", a); snprintf(password, sizeof password, "%s", b); }
        if (!strcmp(kind, "station") && nstations < 64) { snprintf(stations[nstations][0], 32, "%s", a); snprintf(stations[nstations++][1], 32, "%s", b); }
        if (!strcmp(kind, "agent") && nagents < 64) { snprintf(agents[nagents][0], 32, "%s", a); snprintf(agents[nagents++][1], 32, "%s", b); }
        if (!strcmp(kind, "group") && ngroups < 64) { snprintf(groups[ngroups][0], 32, "%s", a); snprintf(groups[ngroups++][1], 32, "%s", b); }
    }
    fclose(f);
}

static int listen_on(int port)
{
    struct sockaddr_in a = {0};
    int fd = socket(AF_INET, SOCK_STREAM, 0), on = 1;
    setsockopt(fd, SOL_SOCKET, SO_REUSEADDR, &on, sizeof on);
    a.sin_family = AF_INET; a.sin_port = htons(port); a.sin_addr.s_addr = htonl(INADDR_LOOPBACK);
    if (bind(fd, (struct sockaddr *)&a, sizeof a) || listen(fd, 4)) { perror("mitel-console"); exit(1); }
    return fd;
}

static void say(int fd, const char *s) { if (write(fd, s, strlen(s)) < 0) perror("mitel-console"); }

/* One form row, 60 columns wide: the texts placed at their columns, the row's first character being column 0. */
static void row(char *out, size_t size, int n, ...)
{
    char line[128];
    va_list ap;
    memset(line, ' ', sizeof line);
    va_start(ap, n);
    for (int i = 0; i < n; i++) {
        int col = va_arg(ap, int);
        const char *s = va_arg(ap, const char *);
        memcpy(line + col, s, strlen(s) < 60 - col ? strlen(s) : 60 - col);
    }
    va_end(ap);
    line[60] = 0;
    strncat(out, line, size - strlen(out) - 3);
    strcat(out, "\r\n");
}

/* The printed form, or an empty text for a form the console does not know. */
static void form(const char *name, char *out, size_t size)
{
    out[0] = 0;
    if (!strcmp(name, "agent id")) {
        strcat(out, "\r\nAGENT ID ASSIGNMENT\r\n");
        row(out, size, 4, 0, "|", 3, "Agent ID", 24, "|", 26, "Name");
        for (int i = 0; i < nagents; i++) row(out, size, 5, 0, "|", 3, agents[i][0], 13, "| ACD 2", 24, "|", 26, agents[i][1]);
    } else if (!strcmp(name, "single")) {
        strcat(out, "\r\nSINGLE LINE SET ASSIGNMENT\r\n");
        row(out, size, 3, 0, "|", 2, "Circuit", 45, "| Number");
    } else if (!strcmp(name, "multiline set assignment")) {
        strcat(out, "\r\nMULTILINE SET ASSIGNMENT\r\n");
        row(out, size, 4, 0, "|", 2, "Circuit", 16, "| Type", 27, "| Number");
        for (int i = 0; i < nstations; i++) {
            char plid[16];
            snprintf(plid, sizeof plid, "1 1 1 %d", i + 1);
            row(out, size, 6, 0, "|", 2, plid, 16, "| IP Line", 27, "|", 28, stations[i][0], 36, "|");
        }
    } else if (!strcmp(name, "trunk assignment")) {
        strcat(out, "\r\nTRUNK ASSIGNMENT\r\n");
        row(out, size, 4, 0, "|", 2, "Circuit", 16, "|Type", 35, "|Trunk");
    } else return;
    strcat(out, "\r\nFORMPRINT REQUEST COMPLETED\r\n");
}

static void command(int c, char *s)
{
    char name[128], port[16], text[16384];
    int fd = clients[c].fd;
    if (!strcmp(s, "logout")) { close(fd); clients[c].kind = 0; return; }
    if (!strncmp(s, "formprint ", 10) && sscanf(s + 10, "%127[^/] /port %15s", name, port) == 2) {
        while (*name && name[strlen(name) - 1] == ' ') name[strlen(name) - 1] = 0;
        form(name, text, sizeof text);
        fprintf(stderr, "mitel-console: formprint %s to %s\n", name, port);
        if (!text[0]) say(fd, "\r\nNo such form\r\n");
        else if (!strcmp(port, "lpr3")) say(fd, text);
        else if (!strcmp(port, "lpr1")) {
            int printed = 0;
            for (int i = 0; i < MAXCLIENT; i++) if (clients[i].kind == 2) { say(clients[i].fd, text); printed = 1; }
            say(fd, printed ? "\r\nFormprint request queued\r\n" : "\r\nPrinter not available\r\n");
        } else say(fd, "\r\nNo such port\r\n");
    } else if (strcmp(s, "enable print /non")) say(fd, "\r\nUnknown command\r\n");
    say(fd, "*** Enter command: ");
}

static void line(int c)
{
    char *s = clients[c].line;
    int fd = clients[c].fd;
    s[clients[c].len] = 0;
    clients[c].len = 0;
    if (!*s) return;
    if (clients[c].state == 0) { snprintf(clients[c].user, sizeof clients[c].user, "%s", s); clients[c].state = 1; say(fd, "Password: "); }
    else if (clients[c].state == 1) {
        if (!strcmp(clients[c].user, user) && !strcmp(s, password)) {
            clients[c].state = 2;
            say(fd, "\r\nMain menu\r\n1 Logout\r\n2 Customer Data Entry\r\n6 Maintenance\r\n\r\nSelect: ");
        } else { clients[c].state = 0; say(fd, "\r\nLogin incorrect\r\n\r\nlogin: "); }
    } else command(c, s);
}

static void input(int c, const char *b, int n)
{
    for (int i = 0; i < n; i++) {
        if (clients[c].esc) {
            clients[c].esc = 0;
            if (b[i] == '6') say(clients[c].fd, "\r\nMaintenance\r\n*** Enter command: ");
        } else if (b[i] == 27 && clients[c].state == 2) clients[c].esc = 1;
        else if (b[i] == 3) clients[c].len = 0;
        else if (b[i] == '\r' || b[i] == '\n') line(c);
        else if (clients[c].len < 255) clients[c].line[clients[c].len++] = b[i];
        if (!clients[c].kind) return;
    }
}

/* The web interface: its certificate, and the login's two session ids (parentsessionid, sessionid). */
static SSL_CTX *tls;
static char sessions[2][33];
static const char *exports[] = {"Telephone Directory Assignment", "Agent ID Assignment", "Hunt Group Assignment",
                                "Voice Mail Port Assignment", "Trunk Group Assignment"};

static SSL_CTX *certificate(void)
{
    SSL_CTX *ctx = SSL_CTX_new(TLS_server_method());
    EVP_PKEY *key = EVP_RSA_gen(2048);
    X509 *x = X509_new();
    X509_set_version(x, 2);
    ASN1_INTEGER_set(X509_get_serialNumber(x), 1);
    X509_gmtime_adj(X509_getm_notBefore(x), 0);
    X509_gmtime_adj(X509_getm_notAfter(x), 86400L * 365);
    X509_set_pubkey(x, key);
    X509_NAME_add_entry_by_txt(X509_get_subject_name(x), "CN", MBSTRING_ASC, (unsigned char *)"call server", -1, -1, 0);
    X509_set_issuer_name(x, X509_get_subject_name(x));
    X509_sign(x, key, EVP_sha256());
    SSL_CTX_use_certificate(ctx, x);
    SSL_CTX_use_PrivateKey(ctx, key);
    return ctx;
}

static void new_session(char *id)
{
    unsigned char b[16];
    RAND_bytes(b, sizeof b);
    for (int i = 0; i < 16; i++) sprintf(id + 2 * i, "%02x", b[i]);
}

/* A form field's value, "+" read as a space and %XX decoded. */
static void field(const char *body, const char *name, char *out, size_t size)
{
    char key[64];
    size_t n = 0;
    snprintf(key, sizeof key, "%s=", name);
    const char *p = strstr(body, key);
    for (p = p ? p + strlen(key) : ""; *p && *p != '&' && n < size - 1; p++) {
        unsigned c;
        if (*p == '%' && sscanf(p + 1, "%2x", &c) == 1) { out[n++] = c; p += 2; }
        else out[n++] = *p == '+' ? ' ' : *p;
    }
    out[n] = 0;
}

/* An exported form as CSV: its title, an empty line, the column line, the rows, then an empty line. */
static void export(int form, char *out, size_t size)
{
    char *o = out;
    o += sprintf(o, "%s\n\n", form >= 0 && form < 5 ? exports[form] : "");
    if (form == 0) { o += sprintf(o, "Name,Number,Privacy\n"); for (int i = 0; i < nstations; i++) o += sprintf(o, "\"%s\",%s,No\n", stations[i][1], stations[i][0]); }
    if (form == 1) { o += sprintf(o, "Agent ID,Type,Skill Group,Priority,Name\n"); for (int i = 0; i < nagents; i++) o += sprintf(o, "%s,ACD,,,\"%s\"\n", agents[i][0], agents[i][1]); }
    if (form == 2) { o += sprintf(o, "Number,Type,Mode,Name\n"); for (int i = 0; i < ngroups; i++) o += sprintf(o, "%s,Voice,Circular,\"%s\"\n", groups[i][0], groups[i][1]); }
    if (form == 3) o += sprintf(o, "Port,Number\n");
    if (form == 4) o += sprintf(o, "Trunk Group Number,Name,\n\nTrunk Group Number,Member,Trunk Number,\n");
    snprintf(o, size - (o - out), "\n");
}

static void answer(SSL *ssl, const char *req, const char *body)
{
    char method[8] = "", path[256] = "", out[16384] = "", a[128], b[128], head[256];
    const char *cookie = strcasestr(req, "\r\nCookie:");
    int status = 200, known = cookie && sessions[1][0] && strstr(cookie, sessions[1]);
    sscanf(req, "%7s %255s", method, path);
    if (!strcmp(path, "/esm_validate.asp")) {
        field(body, "hiddenUid", a, sizeof a); field(body, "hiddenPwd", b, sizeof b);
        if (strcmp(a, user) || strcmp(b, password)) strcpy(out, "<html>Login failed</html>");
        else { new_session(sessions[0]); sprintf(out, "document.cookie=\"isPasswordExpired=0\";document.cookie=\"parentsessionid=%s\";", sessions[0]); }
    } else if (!strncmp(path, "/esm_startTools.asp", 19) && cookie && sessions[0][0] && strstr(cookie, sessions[0])) {
        new_session(sessions[1]);
        sprintf(out, "<script>document.cookie = \"sessionid=%s\";</script>", sessions[1]);
    } else if (!strcmp(path, "/uwi/pe/uwi_DoPEAction.asp") && known) {
        int form = -1;
        field(body, "FunctionArgs", a, sizeof a);
        for (int i = 0; i < 5; i++) if (!strncmp(a, exports[i], strlen(exports[i]))) form = i;
        sprintf(out, "<script>Action_ID_Export_Exec('/export/%d.csv');</script>", form);
    } else if (!strncmp(path, "/export/", 8) && known) export(atoi(path + 8), out, sizeof out);
    else if (!strcmp(path, "/esm_LogOutAppSelTool.asp")) { sessions[0][0] = sessions[1][0] = 0; strcpy(out, "Logged out"); }
    else { status = 403; strcpy(out, "Forbidden"); }
    fprintf(stderr, "mitel-console: %s %s %d\n", method, path, status);
    snprintf(head, sizeof head, "HTTP/1.1 %d %s\r\nContent-Type: text/html\r\nContent-Length: %zu\r\nConnection: close\r\n\r\n", status, status == 200 ? "OK" : "Forbidden", strlen(out));
    SSL_write(ssl, head, strlen(head));
    SSL_write(ssl, out, strlen(out));
}

/* One request on one connection. */
static void web(int fd)
{
    struct timeval tv = {5, 0};
    char req[8192], *body = NULL;
    int n = 0, r, want = 0;
    setsockopt(fd, SOL_SOCKET, SO_RCVTIMEO, &tv, sizeof tv);
    SSL *ssl = SSL_new(tls);
    SSL_set_fd(ssl, fd);
    if (SSL_accept(ssl) == 1) {
        while (n < (int)sizeof req - 1 && (r = SSL_read(ssl, req + n, sizeof req - 1 - n)) > 0) {
            req[n += r] = 0;
            if (!body && (body = strstr(req, "\r\n\r\n"))) {
                const char *cl = strcasestr(req, "\r\nContent-Length:");
                body += 4;
                want = cl && cl < body ? atoi(cl + 17) : 0;
            }
            if (body && req + n - body >= want) break;
        }
        if (body) answer(ssl, req, body);
        SSL_shutdown(ssl);
    }
    SSL_free(ssl);
    close(fd);
}

int main(int argc, char **argv)
{
    int ports[3] = {argc > 1 ? atoi(argv[1]) : 23, argc > 2 ? atoi(argv[2]) : 1754, argc > 3 ? atoi(argv[3]) : 443}, fds[3];
    signal(SIGPIPE, SIG_IGN);
    load();
    tls = certificate();
    for (int i = 0; i < 3; i++) fds[i] = listen_on(ports[i]);
    fprintf(stderr, "mitel-console: console on %d, printer on %d, web on %d\n", ports[0], ports[1], ports[2]);
    for (;;) {
        struct pollfd p[3 + MAXCLIENT];
        int map[3 + MAXCLIENT], n = 0;
        for (int i = 0; i < 3; i++) { p[n].fd = fds[i]; p[n].events = POLLIN; map[n++] = -1 - i; }
        for (int i = 0; i < MAXCLIENT; i++) if (clients[i].kind) { p[n].fd = clients[i].fd; p[n].events = POLLIN; map[n++] = i; }
        if (poll(p, n, -1) < 0) continue;
        for (int k = 0; k < n; k++) {
            if (!p[k].revents) continue;
            if (map[k] < 0) {
                int fd = accept(p[k].fd, NULL, NULL), c;
                if (map[k] == -3) { web(fd); continue; }
                for (c = 0; c < MAXCLIENT && clients[c].kind; c++) ;
                if (c == MAXCLIENT) { close(fd); continue; }
                memset(&clients[c], 0, sizeof clients[c]);
                clients[c].fd = fd; clients[c].kind = map[k] == -1 ? 1 : 2;
                if (clients[c].kind == 1) say(fd, "\r\nCall server\r\n\r\nlogin: ");
                continue;
            }
            char b[512];
            int c = map[k], r = read(clients[c].fd, b, sizeof b);
            if (r <= 0) { close(clients[c].fd); clients[c].kind = 0; }
            else if (clients[c].kind == 1) input(c, b, r);
        }
    }
}
