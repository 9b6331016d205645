/* Stand-in for the maintenance console of the Mitel call server that 011_zalraNor reads its directory
   from: a telnet-like text console (login, the menu with "6 Maintenance", then commands) and the LPR
   printer port that "formprint <form> /port lpr1" prints the form to; "/port lpr3" prints it on the
   console itself. The forms are made from the stand-in PBX's configuration (stubs/PbxApi: the file
   that PBX_STANDIN_CONF names, else pbx-standin.conf): "station" lines are the multiline IP sets,
   "agent" lines the agent ids, "login" the console's user and password. Each form ends with
   FORMPRINT REQUEST COMPLETED. Usage: mitel-console [console-port [lpr-port]] (23 and 1754), on
   127.0.0.1. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <unistd.h>
#include <poll.h>
#include <signal.h>
#include <stdarg.h>
#include <arpa/inet.h>
#include <sys/socket.h>

#define MAXCLIENT 8
static char user[64], password[64], stations[64][2][32], agents[64][2][32];
static int nstations, nagents;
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

int main(int argc, char **argv)
{
    int ports[2] = {argc > 1 ? atoi(argv[1]) : 23, argc > 2 ? atoi(argv[2]) : 1754}, fds[2];
    signal(SIGPIPE, SIG_IGN);
    load();
    for (int i = 0; i < 2; i++) fds[i] = listen_on(ports[i]);
    fprintf(stderr, "mitel-console: console on %d, printer on %d\n", ports[0], ports[1]);
    for (;;) {
        struct pollfd p[2 + MAXCLIENT];
        int map[2 + MAXCLIENT], n = 0;
        for (int i = 0; i < 2; i++) { p[n].fd = fds[i]; p[n].events = POLLIN; map[n++] = -1 - i; }
        for (int i = 0; i < MAXCLIENT; i++) if (clients[i].kind) { p[n].fd = clients[i].fd; p[n].events = POLLIN; map[n++] = i; }
        if (poll(p, n, -1) < 0) continue;
        for (int k = 0; k < n; k++) {
            if (!p[k].revents) continue;
            if (map[k] < 0) {
                int fd = accept(p[k].fd, NULL, NULL), c;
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
