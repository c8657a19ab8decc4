/*
 * Stand-in for VoIPSIPDll.dll, the native SIP engine that SipSdkDll.cs imports and that this
 * project cannot have. It is not that engine: it is a small SIP user agent over UDP (and TCP)
 * on this machine, with G.711 RTP media and null sound devices, written from the wrapper's
 * calls. Built with gcc into libVoIPSIPDll.so, which Mono loads for DllImport("VoIPSIPDll.dll").
 */
#define _GNU_SOURCE
#include <arpa/inet.h>
#include <ctype.h>
#include <errno.h>
#include <fcntl.h>
#include <ifaddrs.h>
#include <math.h>
#include <netdb.h>
#include <netinet/in.h>
#include <poll.h>
#include <pthread.h>
#include <stdarg.h>
#include <stddef.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/socket.h>
#include <sys/time.h>
#include <time.h>
#include <unistd.h>

#define S_OK 0
#define E_POINTER ((int)0x80004003)
#define E_FAIL ((int)0x80004005)
#define E_INVALIDARG ((int)0x80070057)
#define E_INVALIDLICENSEKEY (-2022244350)
#define E_NOTINITIALIZED (-2022244345)

#define MAXSTR 512
#define SMALL 256

enum { CS_INBOUND, CS_OUTBOUND, CS_CONNECTED, CS_CONFERENCED, CS_LOCALHELD, CS_REMOTEHELD, CS_TRANSFERING, CS_FREE };
enum { CAUSE_UNKNOWN, CAUSE_COULDNOTCONNECT, CAUSE_NOTAUTHORIZED, CAUSE_TIMEOUT };

typedef void (*cb0_t)(void);
typedef void (*cb_s_t)(const char *);
typedef void (*cb_si_t)(const char *, int);
typedef void (*cb_ssi_t)(const char *, const char *, int);
typedef void (*cb_ssii_t)(const char *, const char *, int, int);
typedef void (*cb_sss_t)(const char *, const char *, const char *);
typedef void (*cb_ssis_t)(const char *, const char *, int, const char *);

enum {
    EV_STUN_OK, EV_STUN_FAIL, EV_REGISTERED, EV_UNREGISTERED, EV_REGISTER_FAILED, EV_ALERTING,
    EV_CONNECTING, EV_TERMINATED, EV_CONNECTED, EV_HOLD, EV_REMOTE_HOLD, EV_REDIRECT_OK,
    EV_REDIRECT_FAIL, EV_DTMF, EV_PLAYFILE_STOP, EV_PIM, EV_LOCAL_MEDIA_START, EV_LOCAL_MEDIA_STOP,
    EV_REMOTE_MEDIA_START, EV_REMOTE_MEDIA_STOP, EV_PAGER_RESULT, EV_OUT_REQ, EV_OUT_RESP,
    EV_IN_REQ, EV_IN_RESP, EV_COUNT
};

typedef struct event {
    int type;
    char *s1, *s2, *s3;
    int i1, i2;
    struct event *next;
} event_t;

typedef struct {
    char user[SMALL], login[SMALL], password[SMALL], display[SMALL], realm[SMALL];
    char regproxy[SMALL], outproxy[SMALL], identity[SMALL];
} account_t;

typedef struct { struct sockaddr_in sa; int tcp; } dest_t;

#define MAXHDR 64
typedef struct {
    int is_req, code;
    char method[32], ruri[MAXSTR], reason[SMALL];
    int nh;
    char *hname[MAXHDR], *hval[MAXHDR];
    char *body;
    int bodylen;
    char buf[16384];
} sipmsg_t;

typedef struct {
    int state;
    char remote[MAXSTR];
    int code;
    char text[SMALL];
    int codec; /* index into CODECS, -1 when no call */
    /* the dialog */
    char call_id[SMALL], local_tag[64], from_hdr[MAXSTR], to_hdr[MAXSTR], ruri[MAXSTR], target[MAXSTR];
    char routes[2048], invite_branch[64];
    int cseq, invite_cseq, refer_cseq, pending, redirected, answered, media_started;
    sipmsg_t *invite; /* an inbound INVITE, kept to answer it */
    dest_t invite_src;
    /* media */
    int rtp_fd, rtp_port, remote_pts[8], nremote_pts;
    struct sockaddr_in rtp_peer;
    unsigned short seq;
    unsigned int ts, ssrc;
    short rx[1600];
    int rx_len;
    short *play; /* a file playing on this line: into the call, or to the speaker */
    int play_len, play_pos, play_to_speaker;
    FILE *rec;
    int rec_samples;
} line_t;

enum { PEND_NONE, PEND_HOLD, PEND_UNHOLD };

typedef struct pager {
    char call_id[SMALL], uri[MAXSTR], *text;
    double sent;
    int sync, done, code;
    char reason[SMALL];
    struct pager *next;
} pager_t;

typedef struct { int fd; struct sockaddr_in sa; char buf[65536]; int len; } conn_t;
#define MAXCONN 16

static const struct { const char *name; int pt; } CODECS[] = { { "PCMU", 0 }, { "PCMA", 8 } };
#define NCODECS 2

typedef struct instance {
    pthread_mutex_t lock;
    char last_error[MAXSTR];
    account_t *accounts;
    int naccounts, active;
    line_t *lines;
    int max_lines, cur_line, max_lines_alloc;
    int udp_port, tcp_port, reg_expiration, nat_keepalive, rtp_port_start;
    char forward_uri[MAXSTR], ringtone[MAXSTR], accept_language[SMALL];
    int dnd, play_ringtone, agc, aec, noise_reduction, echo_tail;
    int spk_vol, mic_vol, spk_mute, mic_mute, log_enabled;
    int codec_order[NCODECS], codec_sel[NCODECS];
    int reg_code;
    char reg_text[SMALL];
    char stun_server[SMALL], turn_server[SMALL], turn_user[SMALL], turn_password[SMALL];
    int stun_port, turn_port, stun_enabled;
    void *cb[EV_COUNT];
    /* network */
    int initialized, stop;
    pthread_t thread;
    pthread_cond_t cond;
    int udp_fd, tcp_fd, wake[2];
    char listen_ip[64];
    conn_t conns[MAXCONN];
    event_t *ev_head, *ev_tail;
    /* registration */
    char reg_call_id[SMALL], reg_tag[64];
    int reg_cseq, reg_account, reg_expires, reg_auth_tried;
    double reg_sent, reg_refresh, keepalive_next, stun_sent;
    unsigned char stun_id[12];
    pager_t *pagers;
    /* media */
    double next_frame, spk_energy, mic_energy;
    short *ring;
    int ring_len, ring_pos;
} inst_t;

/* ---------- helpers ---------- */

static void copystr(char *dst, const char *src, size_t size)
{
    if (!src) src = "";
    snprintf(dst, size, "%s", src);
}

static int fail(inst_t *p, int code, const char *fmt, ...)
{
    va_list ap;
    va_start(ap, fmt);
    vsnprintf(p->last_error, sizeof p->last_error, fmt, ap);
    va_end(ap);
    return code;
}

static int out_str(char *out, const char *value)
{
    if (out) copystr(out, value, MAXSTR);
    return S_OK;
}

static account_t *acc(inst_t *p) { return &p->accounts[p->active]; }

static double now_s(void)
{
    struct timespec ts;
    clock_gettime(CLOCK_MONOTONIC, &ts);
    return ts.tv_sec + ts.tv_nsec / 1e9;
}

/* Queues a callback; the engine thread raises it with no lock held. */
static void post(inst_t *p, int type, const char *s1, const char *s2, const char *s3, int i1, int i2)
{
    if (!p->cb[type]) return;
    event_t *e = calloc(1, sizeof *e);
    e->type = type;
    e->s1 = strdup(s1 ? s1 : "");
    e->s2 = strdup(s2 ? s2 : "");
    e->s3 = strdup(s3 ? s3 : "");
    e->i1 = i1;
    e->i2 = i2;
    if (p->ev_tail) p->ev_tail->next = e; else p->ev_head = e;
    p->ev_tail = e;
    if (p->initialized) { char c = 1; if (write(p->wake[1], &c, 1) < 0) {} }
}

static void fire(inst_t *p, event_t *e)
{
    void *f = p->cb[e->type];
    if (!f) return;
    switch (e->type) {
    case EV_STUN_OK: case EV_STUN_FAIL: ((cb0_t)f)(); break;
    case EV_REGISTERED: case EV_UNREGISTERED: ((cb_s_t)f)(e->s1); break;
    case EV_REGISTER_FAILED: case EV_REDIRECT_OK: case EV_REDIRECT_FAIL: ((cb_si_t)f)(e->s1, e->i1); break;
    case EV_DTMF: ((cb_ssii_t)f)(e->s1, e->s2, e->i1, e->i2); break;
    case EV_PIM: ((cb_sss_t)f)(e->s1, e->s2, e->s3); break;
    case EV_PAGER_RESULT: ((cb_ssis_t)f)(e->s1, e->s2, e->i1, e->s3); break;
    case EV_OUT_REQ: case EV_OUT_RESP: case EV_IN_REQ: case EV_IN_RESP: ((cb_ssi_t)f)(e->s1, e->s2, e->i1); break;
    default: ((cb_ssi_t)f)(e->s1, e->s2, e->i1); break;
    }
}

/* Takes the queued events; called with the lock held. */
static event_t *take_events(inst_t *p)
{
    event_t *e = p->ev_head;
    p->ev_head = p->ev_tail = NULL;
    return e;
}

static void drop_events(inst_t *p)
{
    for (event_t *e = take_events(p), *n; e; e = n) { n = e->next; free(e->s1); free(e->s2); free(e->s3); free(e); }
}

static void fire_all(inst_t *p, event_t *e)
{
    while (e) {
        event_t *n = e->next;
        fire(p, e);
        free(e->s1); free(e->s2); free(e->s3); free(e);
        e = n;
    }
}

typedef struct { inst_t *p; event_t *ev; } batch_t;

static void *fire_batch(void *arg)
{
    batch_t *b = arg;
    fire_all(b->p, b->ev);
    return NULL;
}

/* Raises queued callbacks from a thread of the engine that ends after them: Mono waits at exit for
   every thread that has run a managed callback, so the long-lived engine thread never runs one. */
static void raise_events(inst_t *p, event_t *ev)
{
    pthread_t t;
    batch_t b = { p, ev };
    if (!ev) return;
    pthread_create(&t, NULL, fire_batch, &b);
    pthread_join(t, NULL);
}

/* ---------- URL helpers ---------- */

typedef struct { char display[SMALL], user[SMALL], host[SMALL]; int port; } url_t;

static int parse_url(const char *text, url_t *u)
{
    char buf[MAXSTR], *s, *lt, *end;
    memset(u, 0, sizeof *u);
    u->port = 5060;
    if (!text) return -1;
    copystr(buf, text, sizeof buf);
    s = buf;
    lt = strchr(s, '<');
    if (lt) {
        char *d = s, *de = lt;
        while (d < de && isspace((unsigned char)*d)) d++;
        while (de > d && isspace((unsigned char)de[-1])) de--;
        if (de > d && *d == '"') { d++; if (de > d && de[-1] == '"') de--; }
        snprintf(u->display, sizeof u->display, "%.*s", (int)(de - d), d);
        s = lt + 1;
        if ((end = strchr(s, '>'))) *end = 0;
    }
    while (isspace((unsigned char)*s)) s++;
    if (!strncasecmp(s, "sip:", 4)) s += 4;
    else if (!strncasecmp(s, "sips:", 5)) s += 5;
    s[strcspn(s, ";?> \t\r\n")] = 0;
    char *at = strchr(s, '@');
    if (at) {
        *at = 0;
        s[strcspn(s, ":")] = 0;
        copystr(u->user, s, sizeof u->user);
        s = at + 1;
    }
    char *colon = strchr(s, ':');
    if (colon) { *colon = 0; u->port = atoi(colon + 1); if (u->port <= 0) u->port = 5060; }
    copystr(u->host, s, sizeof u->host);
    return u->host[0] ? 0 : -1;
}

static void url_aor(const url_t *u, char *out, size_t size)
{
    if (u->user[0]) snprintf(out, size, "%s@%s", u->user, u->host);
    else snprintf(out, size, "%s", u->host);
}

static void local_uri(account_t *a, char *out, size_t size)
{
    snprintf(out, size, "sip:%s@%s", a->user, a->regproxy);
}

/* ---------- configuration ---------- */

#define INT_SETTINGS(X) X(MaxPhoneLines, max_lines) X(UDPPort, udp_port) X(TCPPort, tcp_port) \
    X(RegisterExpiration, reg_expiration) X(NATKeepAlive, nat_keepalive) X(RtpPortStart, rtp_port_start) \
    X(DndEnabled, dnd) X(PlayRingtone, play_ringtone) X(AGC, agc) X(AEC, aec) X(NoiseReduction, noise_reduction) \
    X(EchoTail, echo_tail) X(SpeakerVolume, spk_vol) X(MicrophoneVolume, mic_vol) X(SpeakerMuted, spk_mute) \
    X(MicrophoneMuted, mic_mute) X(LogEnabled, log_enabled)
#define STR_SETTINGS(X) X(ForwardURI, forward_uri) X(RingtoneFile, ringtone) X(AcceptLanguage, accept_language)
#define ACC_SETTINGS(X) X(UserID, user) X(LoginID, login) X(Password, password) X(DisplayName, display) \
    X(Realm, realm) X(RegistrationProxy, regproxy) X(OutboundProxy, outproxy) X(Identity, identity)

/* ---------- instance ---------- */

static void close_recording(line_t *l);

static void clear_line(line_t *l)
{
    if (l->rtp_fd > 0) close(l->rtp_fd);
    close_recording(l);
    free(l->play);
    free(l->invite);
    memset(l, 0, sizeof *l);
    l->state = CS_FREE;
    l->codec = -1;
    l->rtp_fd = -1;
}

static void free_lines(inst_t *p)
{
    for (int i = 0; p->lines && i < p->max_lines_alloc; i++) clear_line(&p->lines[i]);
    free(p->lines);
    p->lines = calloc(p->max_lines, sizeof(line_t));
    p->max_lines_alloc = p->max_lines;
    for (int i = 0; i < p->max_lines; i++) { p->lines[i].rtp_fd = -1; clear_line(&p->lines[i]); }
    p->cur_line = 0;
}

void *SIPSDK_Create(void *window)
{
    (void)window;
    inst_t *p = calloc(1, sizeof *p);
    pthread_mutex_init(&p->lock, NULL);
    pthread_cond_init(&p->cond, NULL);
    p->naccounts = 1;
    p->accounts = calloc(1, sizeof(account_t));
    p->max_lines = 4;
    free_lines(p);
    p->udp_port = 5060;
    p->tcp_port = -1;
    p->reg_expiration = 3600;
    p->rtp_port_start = 30000;
    p->spk_vol = p->mic_vol = 50;
    for (int i = 0; i < NCODECS; i++) { p->codec_order[i] = i; p->codec_sel[i] = 1; }
    p->udp_fd = p->tcp_fd = -1;
    p->wake[0] = p->wake[1] = -1;
    return p;
}

int SIPSDK_Shutdown(inst_t *p);

int SIPSDK_Destroy(inst_t *p)
{
    if (!p) return E_POINTER;
    SIPSDK_Shutdown(p);
    drop_events(p);
    free(p->accounts);
    free(p->lines);
    pthread_mutex_destroy(&p->lock);
    free(p);
    return S_OK;
}

int SIPSDK_GetLastError(inst_t *p, char *out)
{
    if (!p) return E_POINTER;
    return out_str(out, p->last_error);
}

int SIPSDK_SetLicenseKey(inst_t *p, const char *customer, const char *key)
{
    (void)customer; (void)key;
    if (!p) return E_POINTER;
    return fail(p, E_INVALIDLICENSEKEY, "The license key is not valid");
}

/* Getters and setters of plain values: each takes the lock. */
#define LOCKED(p, body) do { if (!(p)) return E_POINTER; pthread_mutex_lock(&(p)->lock); body; pthread_mutex_unlock(&(p)->lock); } while (0)

#define GET_INT(name, field) int SIPSDK_Get##name(inst_t *p, int *v) { LOCKED(p, if (v) *v = p->field); return S_OK; }
#define SET_BOOL(name, field) int SIPSDK_Set##name(inst_t *p, int v) { LOCKED(p, p->field = v != 0); return S_OK; }
#define SET_INT(name, field) int SIPSDK_Set##name(inst_t *p, int v) { LOCKED(p, p->field = v); return S_OK; }
#define GET_STR(name, field) int SIPSDK_Get##name(inst_t *p, char *v) { LOCKED(p, out_str(v, p->field)); return S_OK; }
#define SET_STR(name, field) int SIPSDK_Set##name(inst_t *p, const char *v) { LOCKED(p, copystr(p->field, v, sizeof p->field)); return S_OK; }
#define ACC_GET(name, field) int SIPSDK_Get##name(inst_t *p, char *v) { LOCKED(p, out_str(v, acc(p)->field)); return S_OK; }
#define ACC_SET(name, field) int SIPSDK_Set##name(inst_t *p, const char *v) { LOCKED(p, copystr(acc(p)->field, v, sizeof acc(p)->field)); return S_OK; }

GET_INT(RegisterExpiration, reg_expiration) SET_INT(RegisterExpiration, reg_expiration)
GET_INT(UDPPort, udp_port) SET_INT(UDPPort, udp_port)
GET_INT(TCPPort, tcp_port) SET_INT(TCPPort, tcp_port)
GET_INT(NATKeepAlive, nat_keepalive) SET_INT(NATKeepAlive, nat_keepalive)
GET_INT(RtpPortStart, rtp_port_start) SET_INT(RtpPortStart, rtp_port_start)
GET_INT(DndEnabled, dnd) SET_BOOL(DndEnabled, dnd)
GET_INT(PlayRingtone, play_ringtone) SET_BOOL(PlayRingtone, play_ringtone)
GET_INT(AGC, agc) SET_BOOL(AGC, agc)
GET_INT(AEC, aec) SET_BOOL(AEC, aec)
GET_INT(NoiseReduction, noise_reduction) SET_BOOL(NoiseReduction, noise_reduction)
GET_INT(EchoTail, echo_tail)
GET_INT(SpeakerVolume, spk_vol)
GET_INT(MicrophoneVolume, mic_vol)
GET_INT(SpeakerMuted, spk_mute) SET_BOOL(SpeakerMuted, spk_mute)
GET_INT(MicrophoneMuted, mic_mute) SET_BOOL(MicrophoneMuted, mic_mute)
GET_INT(LogEnabled, log_enabled) SET_BOOL(LogEnabled, log_enabled)
GET_INT(MaxPhoneLines, max_lines)
GET_INT(PhoneLine, cur_line)
GET_INT(SipAccountCount, naccounts)
GET_INT(ActiveSipAccount, active)
GET_INT(RegistrationResponseCode, reg_code)
int SIPSDK_IsInitialized(inst_t *p, int *v) { LOCKED(p, if (v) *v = p->initialized); return S_OK; }
GET_STR(ForwardURI, forward_uri) SET_STR(ForwardURI, forward_uri)
GET_STR(RingtoneFile, ringtone) SET_STR(RingtoneFile, ringtone)
GET_STR(AcceptLanguage, accept_language) SET_STR(AcceptLanguage, accept_language)
GET_STR(RegistrationResponseText, reg_text)
ACC_GET(UserID, user) ACC_SET(UserID, user)
ACC_GET(LoginID, login) ACC_SET(LoginID, login)
ACC_GET(Password, password) ACC_SET(Password, password)
ACC_GET(DisplayName, display) ACC_SET(DisplayName, display)
ACC_GET(Realm, realm) ACC_SET(Realm, realm)
ACC_GET(RegistrationProxy, regproxy) ACC_SET(RegistrationProxy, regproxy)
ACC_GET(OutboundProxy, outproxy) ACC_SET(OutboundProxy, outproxy)
ACC_GET(Identity, identity) ACC_SET(Identity, identity)

static int set_range(inst_t *p, int *field, int v, int lo, int hi, const char *what)
{
    if (!p) return E_POINTER;
    if (v < lo || v > hi) return fail(p, E_INVALIDARG, "%s %d is outside %d..%d", what, v, lo, hi);
    pthread_mutex_lock(&p->lock);
    *field = v;
    pthread_mutex_unlock(&p->lock);
    return S_OK;
}

int SIPSDK_SetEchoTail(inst_t *p, int v) { return set_range(p, p ? &p->echo_tail : NULL, v, 0, 500, "EchoTail"); }
int SIPSDK_SetSpeakerVolume(inst_t *p, int v) { return set_range(p, p ? &p->spk_vol : NULL, v, 0, 100, "SpeakerVolume"); }
int SIPSDK_SetMicrophoneVolume(inst_t *p, int v) { return set_range(p, p ? &p->mic_vol : NULL, v, 0, 100, "MicrophoneVolume"); }
int SIPSDK_SetActiveSipAccount(inst_t *p, int v) { return set_range(p, p ? &p->active : NULL, v, 0, p ? p->naccounts - 1 : 0, "The SIP account index"); }
int SIPSDK_SetPhoneLine(inst_t *p, int v) { return set_range(p, p ? &p->cur_line : NULL, v, 0, p ? p->max_lines - 1 : 0, "The phone line"); }

int SIPSDK_SetMaxPhoneLines(inst_t *p, int v)
{
    if (!p) return E_POINTER;
    if (p->initialized) return fail(p, E_FAIL, "MaxPhoneLines can only be set before Initialize");
    if (v < 1) return fail(p, E_INVALIDARG, "MaxPhoneLines must be at least 1");
    pthread_mutex_lock(&p->lock);
    p->max_lines = v;
    free_lines(p);
    pthread_mutex_unlock(&p->lock);
    return S_OK;
}

/* ---------- accounts ---------- */

int SIPSDK_AddSipAccount(inst_t *p)
{
    if (!p) return E_POINTER;
    pthread_mutex_lock(&p->lock);
    p->accounts = realloc(p->accounts, (p->naccounts + 1) * sizeof(account_t));
    memset(&p->accounts[p->naccounts], 0, sizeof(account_t));
    p->naccounts++;
    pthread_mutex_unlock(&p->lock);
    return S_OK;
}

int SIPSDK_RemoveSipAccount(inst_t *p)
{
    if (!p) return E_POINTER;
    if (p->naccounts <= 1) return fail(p, E_FAIL, "The last SIP account can't be removed");
    pthread_mutex_lock(&p->lock);
    memmove(&p->accounts[p->active], &p->accounts[p->active + 1], (p->naccounts - p->active - 1) * sizeof(account_t));
    p->naccounts--;
    if (p->active >= p->naccounts) p->active = p->naccounts - 1;
    pthread_mutex_unlock(&p->lock);
    return S_OK;
}

int SIPSDK_GetSipAccountIndex(inst_t *p, const char *uri, int *index)
{
    url_t u, a;
    char aor[MAXSTR], other[MAXSTR], lu[MAXSTR];
    if (!p) return E_POINTER;
    if (parse_url(uri, &u)) return S_OK;
    url_aor(&u, aor, sizeof aor);
    pthread_mutex_lock(&p->lock);
    for (int i = 0; i < p->naccounts; i++) {
        local_uri(&p->accounts[i], lu, sizeof lu);
        if (parse_url(lu, &a)) continue;
        url_aor(&a, other, sizeof other);
        if (!strcasecmp(aor, other)) { if (index) *index = i; break; }
    }
    pthread_mutex_unlock(&p->lock);
    return S_OK;
}

/* ---------- lines ---------- */

static int check_line(inst_t *p, int line)
{
    if (line < 0 || line >= p->max_lines) return fail(p, E_INVALIDARG, "Line %d does not exist", line);
    return S_OK;
}

/* Getters of a line's values: a bad line index is E_INVALIDARG. */
#define LINE_GET(name, type, body) int SIPSDK_##name(inst_t *p, int line, type v) \
    { if (!p) return E_POINTER; if (check_line(p, line)) return E_INVALIDARG; line_t *l = &p->lines[line]; LOCKED(p, body); return S_OK; }

LINE_GET(GetCallState, int *, if (v) *v = l->state)
LINE_GET(GetRemoteURI, char *, out_str(v, l->remote))
LINE_GET(GetLineResponseCode, int *, if (v) *v = l->code)
LINE_GET(GetLineResponseText, char *, out_str(v, l->text))
LINE_GET(GetNegotiatedCodecName, char *, out_str(v, l->codec >= 0 ? CODECS[l->codec].name : ""))
LINE_GET(GetNegotiatedPayloadType, int *, if (v) *v = l->codec >= 0 ? CODECS[l->codec].pt : -1)

/* ---------- devices ---------- */

static const char *OUT_DEVICE = "Null Output", *IN_DEVICE = "Null Input";

int SIPSDK_GetOutDevNum(inst_t *p, int *n) { if (!p) return E_POINTER; if (n) *n = 1; return S_OK; }
int SIPSDK_GetInDevNum(inst_t *p, int *n) { if (!p) return E_POINTER; if (n) *n = 1; return S_OK; }

int SIPSDK_GetOutDevName(inst_t *p, int i, char *out)
{
    if (!p) return E_POINTER;
    if (i != 0) return fail(p, E_INVALIDARG, "Output device %d does not exist", i);
    return out_str(out, OUT_DEVICE);
}

int SIPSDK_GetInDevName(inst_t *p, int i, char *out)
{
    if (!p) return E_POINTER;
    if (i != 0) return fail(p, E_INVALIDARG, "Input device %d does not exist", i);
    return out_str(out, IN_DEVICE);
}

int SIPSDK_GetOutputDeviceName(inst_t *p, char *out) { if (!p) return E_POINTER; return out_str(out, OUT_DEVICE); }
int SIPSDK_GetInputDeviceName(inst_t *p, char *out) { if (!p) return E_POINTER; return out_str(out, IN_DEVICE); }

int SIPSDK_SetOutputDeviceName(inst_t *p, const char *name)
{
    if (!p) return E_POINTER;
    if (!name || strcmp(name, OUT_DEVICE)) return fail(p, E_INVALIDARG, "No output device is named '%s'", name ? name : "");
    return S_OK;
}

int SIPSDK_SetInputDeviceName(inst_t *p, const char *name)
{
    if (!p) return E_POINTER;
    if (!name || strcmp(name, IN_DEVICE)) return fail(p, E_INVALIDARG, "No input device is named '%s'", name ? name : "");
    return S_OK;
}

/* ---------- codecs ---------- */

static int check_codec(inst_t *p, int i)
{
    if (i < 0 || i >= NCODECS) return fail(p, E_INVALIDARG, "Codec %d does not exist", i);
    return S_OK;
}

int SIPSDK_GetVoiceCodecCount(inst_t *p, int *n) { if (!p) return E_POINTER; if (n) *n = NCODECS; return S_OK; }

int SIPSDK_GetVoiceCodecName(inst_t *p, int i, char *out)
{
    if (!p) return E_POINTER;
    if (check_codec(p, i)) return E_INVALIDARG;
    LOCKED(p, out_str(out, CODECS[p->codec_order[i]].name));
    return S_OK;
}

int SIPSDK_SelectVoiceCodec(inst_t *p, int i)
{
    if (!p) return E_POINTER;
    if (check_codec(p, i)) return E_INVALIDARG;
    LOCKED(p, p->codec_sel[i] = 1);
    return S_OK;
}

int SIPSDK_DeselectVoiceCodec(inst_t *p, int i)
{
    if (!p) return E_POINTER;
    if (check_codec(p, i)) return E_INVALIDARG;
    LOCKED(p, p->codec_sel[i] = 0);
    return S_OK;
}

int SIPSDK_SelectAllVoiceCodecs(inst_t *p) { LOCKED(p, for (int i = 0; i < NCODECS; i++) p->codec_sel[i] = 1); return S_OK; }
int SIPSDK_DeselectAllVoiceCodecs(inst_t *p) { LOCKED(p, for (int i = 0; i < NCODECS; i++) p->codec_sel[i] = 0); return S_OK; }

int SIPSDK_SetAudioCodecIndex(inst_t *p, int from, int to)
{
    if (!p) return E_POINTER;
    if (check_codec(p, from) || check_codec(p, to)) return E_INVALIDARG;
    pthread_mutex_lock(&p->lock);
    int id = p->codec_order[from], sel = p->codec_sel[from];
    int step = to > from ? 1 : -1;
    for (int i = from; i != to; i += step) {
        p->codec_order[i] = p->codec_order[i + step];
        p->codec_sel[i] = p->codec_sel[i + step];
    }
    p->codec_order[to] = id;
    p->codec_sel[to] = sel;
    pthread_mutex_unlock(&p->lock);
    return S_OK;
}

/* ---------- configuration files ---------- */

int SIPSDK_StoreConfiguration(inst_t *p, const char *path)
{
    if (!p) return E_POINTER;
    FILE *f = fopen(path ? path : "", "w");
    if (!f) return fail(p, E_FAIL, "Can't write %s: %s", path ? path : "", strerror(errno));
    pthread_mutex_lock(&p->lock);
#define W_INT(key, field) fprintf(f, #key "=%d\n", p->field);
#define W_STR(key, field) fprintf(f, #key "=%s\n", p->field);
    INT_SETTINGS(W_INT)
    STR_SETTINGS(W_STR)
    for (int i = 0; i < NCODECS; i++)
        fprintf(f, "Codec%d=%s,%d\n", i, CODECS[p->codec_order[i]].name, p->codec_sel[i]);
    fprintf(f, "SipAccountCount=%d\n", p->naccounts);
    for (int i = 0; i < p->naccounts; i++) {
        account_t *a = &p->accounts[i];
#define W_ACC(key, field) fprintf(f, "Account%d." #key "=%s\n", i, a->field);
        ACC_SETTINGS(W_ACC)
    }
    fprintf(f, "ActiveSipAccount=%d\n", p->active);
    pthread_mutex_unlock(&p->lock);
    fclose(f);
    return S_OK;
}

int SIPSDK_LoadConfiguration(inst_t *p, const char *path)
{
    char line[2 * MAXSTR];
    if (!p) return E_POINTER;
    FILE *f = fopen(path ? path : "", "r");
    if (!f) return fail(p, E_FAIL, "Can't read %s: %s", path ? path : "", strerror(errno));
    pthread_mutex_lock(&p->lock);
    while (fgets(line, sizeof line, f)) {
        line[strcspn(line, "\r\n")] = 0;
        char *eq = strchr(line, '=');
        if (!eq) continue;
        *eq = 0;
        const char *key = line, *val = eq + 1;
        int idx;
        char sub[64];
#define R_INT(k, field) if (!strcmp(key, #k)) p->field = atoi(val);
#define R_STR(k, field) if (!strcmp(key, #k)) copystr(p->field, val, sizeof p->field);
        INT_SETTINGS(R_INT)
        STR_SETTINGS(R_STR)
        if (sscanf(key, "Codec%d", &idx) == 1 && idx >= 0 && idx < NCODECS) {
            for (int c = 0; c < NCODECS; c++)
                if (!strncmp(val, CODECS[c].name, strlen(CODECS[c].name)) && val[strlen(CODECS[c].name)] == ',') {
                    p->codec_order[idx] = c;
                    p->codec_sel[idx] = atoi(val + strlen(CODECS[c].name) + 1) != 0;
                }
        }
        if (!strcmp(key, "SipAccountCount") && atoi(val) >= 1) {
            int n = atoi(val);
            p->accounts = realloc(p->accounts, n * sizeof(account_t));
            if (n > p->naccounts) memset(&p->accounts[p->naccounts], 0, (n - p->naccounts) * sizeof(account_t));
            p->naccounts = n;
        }
        if (sscanf(key, "Account%d.%63s", &idx, sub) == 2 && idx >= 0 && idx < p->naccounts) {
            account_t *a = &p->accounts[idx];
#define R_ACC(k, field) if (!strcmp(sub, #k)) copystr(a->field, val, sizeof a->field);
            ACC_SETTINGS(R_ACC)
        }
        if (!strcmp(key, "ActiveSipAccount")) p->active = atoi(val);
    }
    if (p->active < 0 || p->active >= p->naccounts) p->active = 0;
    if (p->max_lines < 1) p->max_lines = 1;
    free_lines(p);
    pthread_mutex_unlock(&p->lock);
    fclose(f);
    return S_OK;
}

/* ---------- local addresses ---------- */

static int local_ip(int index, char *ip, char *adapter)
{
    struct ifaddrs *ifs, *i;
    int n = 0;
    if (getifaddrs(&ifs)) return -1;
    for (i = ifs; i; i = i->ifa_next) {
        if (!i->ifa_addr || i->ifa_addr->sa_family != AF_INET) continue;
        if (n++ == index) {
            if (ip) inet_ntop(AF_INET, &((struct sockaddr_in *)i->ifa_addr)->sin_addr, ip, MAXSTR);
            if (adapter) copystr(adapter, i->ifa_name, MAXSTR);
        }
    }
    freeifaddrs(ifs);
    return n;
}

int SIPSDK_GetLocalIPsCount(inst_t *p, int *n)
{
    if (!p) return E_POINTER;
    int count = local_ip(-1, NULL, NULL);
    if (count < 0) return fail(p, E_FAIL, "Can't list the network interfaces: %s", strerror(errno));
    if (n) *n = count;
    return S_OK;
}

int SIPSDK_GetLocalIP(inst_t *p, int i, char *out)
{
    if (!p) return E_POINTER;
    if (i < 0 || i >= local_ip(-1, NULL, NULL)) return fail(p, E_INVALIDARG, "Local address %d does not exist", i);
    local_ip(i, out, NULL);
    return S_OK;
}

int SIPSDK_GetNetworkAdapter(inst_t *p, int i, char *out)
{
    if (!p) return E_POINTER;
    if (i < 0 || i >= local_ip(-1, NULL, NULL)) return fail(p, E_INVALIDARG, "Local address %d does not exist", i);
    local_ip(i, NULL, out);
    return S_OK;
}

/* ---------- URL entry points ---------- */

static int url_call(inst_t *p, const char *text, url_t *u)
{
    if (!p) return E_POINTER;
    if (parse_url(text, u)) return fail(p, E_INVALIDARG, "'%s' has no host", text ? text : "");
    return S_OK;
}

int SIPSDK_URLGetDisplayName(inst_t *p, const char *s, char *out) { url_t u; int r = url_call(p, s, &u); return r ? r : out_str(out, u.display); }
int SIPSDK_URLGetUserName(inst_t *p, const char *s, char *out) { url_t u; int r = url_call(p, s, &u); return r ? r : out_str(out, u.user); }
int SIPSDK_URLGetHost(inst_t *p, const char *s, char *out) { url_t u; int r = url_call(p, s, &u); return r ? r : out_str(out, u.host); }

int SIPSDK_URLGetPort(inst_t *p, const char *s, int *port)
{
    url_t u;
    int r = url_call(p, s, &u);
    if (!r && port) *port = u.port;
    return r;
}

int SIPSDK_URLGetAOR(inst_t *p, const char *s, char *out)
{
    url_t u;
    char aor[MAXSTR];
    int r = url_call(p, s, &u);
    if (r) return r;
    url_aor(&u, aor, sizeof aor);
    return out_str(out, aor);
}

/* ---------- callbacks ---------- */

#define SET_CB(name, type) void SIPSDK_Set##name##Handler(inst_t *p, void *f) { if (p) { pthread_mutex_lock(&p->lock); p->cb[type] = f; pthread_mutex_unlock(&p->lock); } }
SET_CB(OnStunSuccess, EV_STUN_OK) SET_CB(OnStunFailure, EV_STUN_FAIL)
SET_CB(OnRegistered, EV_REGISTERED) SET_CB(OnUnregistered, EV_UNREGISTERED) SET_CB(OnRegisterFailed, EV_REGISTER_FAILED)
SET_CB(OnAlerting, EV_ALERTING) SET_CB(OnConnectingLine, EV_CONNECTING) SET_CB(OnTerminatedLine, EV_TERMINATED)
SET_CB(OnConnectedLine, EV_CONNECTED) SET_CB(OnHoldLine, EV_HOLD) SET_CB(OnRemoteHoldLine, EV_REMOTE_HOLD)
SET_CB(OnRedirectSuccess, EV_REDIRECT_OK) SET_CB(OnRedirectFailure, EV_REDIRECT_FAIL)
SET_CB(OnDtmfDetected, EV_DTMF) SET_CB(OnPlayfileStop, EV_PLAYFILE_STOP) SET_CB(OnPIMIncomingMessage, EV_PIM)
SET_CB(OnLocalMediaStarted, EV_LOCAL_MEDIA_START) SET_CB(OnLocalMediaStoped, EV_LOCAL_MEDIA_STOP)
SET_CB(OnRemoteMediaStarted, EV_REMOTE_MEDIA_START) SET_CB(OnRemoteMediaStoped, EV_REMOTE_MEDIA_STOP)
SET_CB(OnPostPagerMessageResult, EV_PAGER_RESULT)
SET_CB(OnOutgoingSipRequest, EV_OUT_REQ) SET_CB(OnOutgoingSipResponse, EV_OUT_RESP)
SET_CB(OnIncomingSipRequest, EV_IN_REQ) SET_CB(OnIncomingSipResponse, EV_IN_RESP)

static int bind_socket(int type, const char *ip, int port);

/* ---------- SIP messages ---------- */

static const char *COMPACT[][2] = { { "i", "Call-ID" }, { "f", "From" }, { "t", "To" }, { "v", "Via" }, { "m", "Contact" },
    { "l", "Content-Length" }, { "c", "Content-Type" }, { "s", "Subject" }, { "r", "Refer-To" }, { "k", "Supported" } };

static int parse_msg(const char *data, int len, sipmsg_t *m)
{
    memset(m, 0, offsetof(sipmsg_t, buf));
    if (len <= 0 || len >= (int)sizeof m->buf) return -1;
    memcpy(m->buf, data, len);
    m->buf[len] = 0;
    char *end = strstr(m->buf, "\r\n\r\n");
    if (!end) return -1;
    *end = 0;
    m->body = end + 4;
    m->bodylen = len - (int)(m->body - m->buf);
    char *save, *line = strtok_r(m->buf, "\r\n", &save);
    if (!line) return -1;
    if (!strncmp(line, "SIP/2.0 ", 8)) {
        m->code = atoi(line + 8);
        char *r = strchr(line + 8, ' ');
        copystr(m->reason, r ? r + 1 : "", sizeof m->reason);
    } else {
        m->is_req = 1;
        if (sscanf(line, "%31s %511s", m->method, m->ruri) != 2) return -1;
    }
    while ((line = strtok_r(NULL, "\r\n", &save)) && m->nh < MAXHDR) {
        char *colon = strchr(line, ':');
        if (!colon) continue;
        char *e = colon;
        while (e > line && isspace((unsigned char)e[-1])) e--;
        *e = 0;
        char *v = colon + 1;
        while (isspace((unsigned char)*v)) v++;
        for (size_t c = 0; c < sizeof COMPACT / sizeof *COMPACT; c++)
            if (!strcasecmp(line, COMPACT[c][0])) line = (char *)COMPACT[c][1];
        m->hname[m->nh] = line;
        m->hval[m->nh++] = v;
    }
    const char *cl = NULL;
    for (int h = 0; h < m->nh; h++) if (!strcasecmp(m->hname[h], "Content-Length")) cl = m->hval[h];
    if (cl && atoi(cl) >= 0 && atoi(cl) < m->bodylen) m->bodylen = atoi(cl);
    m->body[m->bodylen] = 0;
    return 0;
}

static const char *hdr(sipmsg_t *m, const char *name)
{
    for (int h = 0; h < m->nh; h++) if (!strcasecmp(m->hname[h], name)) return m->hval[h];
    return "";
}

/* The URI of a header value such as From, To or Contact. */
static void hdr_uri(const char *v, char *out, size_t size)
{
    const char *lt = strchr(v, '<');
    if (lt) snprintf(out, size, "%.*s", (int)strcspn(lt + 1, ">"), lt + 1);
    else snprintf(out, size, "%.*s", (int)strcspn(v, ";, \t"), v);
}

static void hdr_param(const char *v, const char *name, char *out, size_t size)
{
    char key[64];
    const char *gt = strchr(v, '>');
    snprintf(key, sizeof key, ";%s=", name);
    const char *s = strcasestr(gt ? gt : v, key);
    if (s) snprintf(out, size, "%.*s", (int)strcspn(s + strlen(key), ";, \t>"), s + strlen(key));
    else out[0] = 0;
}

static int cseq_num(sipmsg_t *m) { return atoi(hdr(m, "CSeq")); }

static const char *cseq_method(sipmsg_t *m)
{
    const char *c = hdr(m, "CSeq");
    while (*c && !isalpha((unsigned char)*c)) c++;
    return c;
}

/* Seeded once, when the library is loaded, so that each process draws its own Call-IDs, tags and branches. */
__attribute__((constructor)) static void seed_random(void) { srandom((unsigned)time(NULL) ^ (unsigned)getpid() << 16); }

static void random_token(char *out, size_t size)
{
    static unsigned counter;
    snprintf(out, size, "%08lx%04x", (unsigned long)random(), ++counter & 0xffff);
}

static void full_uri(const char *uri, char *out, size_t size)
{
    if (!strncasecmp(uri, "sip:", 4) || !strncasecmp(uri, "sips:", 5)) copystr(out, uri, size);
    else snprintf(out, size, "sip:%s", uri);
}

/* ---------- transport ---------- */

static int resolve(const char *host, int port, dest_t *d, int tcp)
{
    struct addrinfo hints = { .ai_family = AF_INET }, *res;
    char portstr[16];
    snprintf(portstr, sizeof portstr, "%d", port);
    memset(d, 0, sizeof *d);
    d->tcp = tcp;
    if (getaddrinfo(host, portstr, &hints, &res)) return -1;
    memcpy(&d->sa, res->ai_addr, sizeof d->sa);
    freeaddrinfo(res);
    return 0;
}

static int resolve_uri(inst_t *p, const char *uri, dest_t *d)
{
    url_t u;
    if (parse_url(uri, &u)) return -1;
    return resolve(u.host, u.port, d, p->udp_fd < 0);
}

/* The address of this machine that the peer reaches us at. */
static void local_ip_for(inst_t *p, dest_t *d, char *out)
{
    struct sockaddr_in a;
    socklen_t len = sizeof a;
    if (p->listen_ip[0]) { copystr(out, p->listen_ip, 64); return; }
    int fd = socket(AF_INET, SOCK_DGRAM, 0);
    strcpy(out, "127.0.0.1");
    if (fd >= 0 && !connect(fd, (struct sockaddr *)&d->sa, sizeof d->sa) && !getsockname(fd, (struct sockaddr *)&a, &len))
        inet_ntop(AF_INET, &a.sin_addr, out, 64);
    if (fd >= 0) close(fd);
}

static int sip_port(inst_t *p) { return p->udp_fd >= 0 ? p->udp_port : p->tcp_port; }
static const char *transport(inst_t *p) { return p->udp_fd >= 0 ? "UDP" : "TCP"; }

static int conn_for(inst_t *p, dest_t *d)
{
    int i;
    for (i = 0; i < MAXCONN; i++)
        if (p->conns[i].fd > 0 && p->conns[i].sa.sin_addr.s_addr == d->sa.sin_addr.s_addr && p->conns[i].sa.sin_port == d->sa.sin_port)
            return i;
    for (i = 0; i < MAXCONN && p->conns[i].fd > 0; i++) {}
    if (i == MAXCONN) return -1;
    int fd = socket(AF_INET, SOCK_STREAM, 0);
    if (fd < 0 || connect(fd, (struct sockaddr *)&d->sa, sizeof d->sa)) { if (fd >= 0) close(fd); return -1; }
    p->conns[i].fd = fd;
    p->conns[i].sa = d->sa;
    p->conns[i].len = 0;
    return i;
}

static void log_msg(inst_t *p, const char *dir, const char *text, dest_t *d)
{
    if (!p->log_enabled) return;
    FILE *f = fopen("VoIPSIPDll.log", "a");
    if (!f) return;
    fprintf(f, "%s %s:%d\n%s\n", dir, inet_ntoa(d->sa.sin_addr), ntohs(d->sa.sin_port), text);
    fclose(f);
}

static void send_text(inst_t *p, dest_t *d, const char *text, int is_req)
{
    int len = strlen(text);
    if (!d->tcp && p->udp_fd >= 0) {
        if (sendto(p->udp_fd, text, len, 0, (struct sockaddr *)&d->sa, sizeof d->sa) < 0) {}
    } else {
        int c = conn_for(p, d);
        if (c < 0 || write(p->conns[c].fd, text, len) != len) { fail(p, E_FAIL, "Can't send to %s:%d", inet_ntoa(d->sa.sin_addr), ntohs(d->sa.sin_port)); return; }
    }
    log_msg(p, "Sent to", text, d);
    post(p, is_req ? EV_OUT_REQ : EV_OUT_RESP, text, inet_ntoa(d->sa.sin_addr), NULL, ntohs(d->sa.sin_port), 0);
}

/* Sends a request; the Via and Contact name this machine as the peer reaches it. */
static void send_request(inst_t *p, dest_t *d, const char *method, const char *ruri, const char *branch,
    const char *from, const char *to, const char *call_id, int cseq, const char *extra, const char *ctype, const char *body)
{
    char ip[64], msg[16384], contact[MAXSTR];
    account_t *a = acc(p);
    local_ip_for(p, d, ip);
    snprintf(contact, sizeof contact, "<sip:%s@%s:%d%s>", a->user, ip, sip_port(p), d->tcp ? ";transport=tcp" : "");
    snprintf(msg, sizeof msg,
        "%s %s SIP/2.0\r\nVia: SIP/2.0/%s %s:%d;branch=z9hG4bK%s;rport\r\nMax-Forwards: 70\r\nFrom: %s\r\nTo: %s\r\n"
        "Call-ID: %s\r\nCSeq: %d %s\r\nContact: %s\r\n%s%s%s%sContent-Length: %d\r\n\r\n%s",
        method, ruri, transport(p), ip, sip_port(p), branch, from, to, call_id, cseq, method, contact,
        extra ? extra : "", ctype ? "Content-Type: " : "", ctype ? ctype : "", ctype ? "\r\n" : "",
        body ? (int)strlen(body) : 0, body ? body : "");
    send_text(p, d, msg, 1);
}

/* Answers a request at the address it came from. */
static void send_response(inst_t *p, sipmsg_t *req, dest_t *src, int code, const char *reason, const char *to_tag,
    const char *extra, const char *ctype, const char *body)
{
    char msg[16384], ip[64];
    int n = snprintf(msg, sizeof msg, "SIP/2.0 %d %s\r\n", code, reason);
    for (int h = 0; h < req->nh; h++)
        if (!strcasecmp(req->hname[h], "Via") || !strcasecmp(req->hname[h], "Record-Route"))
            n += snprintf(msg + n, sizeof msg - n, "%s: %s\r\n", req->hname[h], req->hval[h]);
    char tag[64];
    hdr_param(hdr(req, "To"), "tag", tag, sizeof tag);
    n += snprintf(msg + n, sizeof msg - n, "From: %s\r\nTo: %s%s%s\r\nCall-ID: %s\r\nCSeq: %s\r\n", hdr(req, "From"), hdr(req, "To"),
        !tag[0] && to_tag && code > 100 ? ";tag=" : "", !tag[0] && to_tag && code > 100 ? to_tag : "", hdr(req, "Call-ID"), hdr(req, "CSeq"));
    if (code < 300 && code > 100) {
        local_ip_for(p, src, ip);
        n += snprintf(msg + n, sizeof msg - n, "Contact: <sip:%s@%s:%d%s>\r\n", acc(p)->user, ip, sip_port(p), src->tcp ? ";transport=tcp" : "");
    }
    snprintf(msg + n, sizeof msg - n, "%s%s%s%sContent-Length: %d\r\n\r\n%s", extra ? extra : "", ctype ? "Content-Type: " : "",
        ctype ? ctype : "", ctype ? "\r\n" : "", body ? (int)strlen(body) : 0, body ? body : "");
    send_text(p, src, msg, 0);
}

/* ---------- digest authentication ---------- */

#include <openssl/evp.h>

static void md5_hex(const char *text, char *out)
{
    unsigned char d[16];
    unsigned int n = 0;
    EVP_Digest(text, strlen(text), d, &n, EVP_md5(), NULL);
    for (int i = 0; i < 16; i++) sprintf(out + 2 * i, "%02x", d[i]);
}

static void quoted_param(const char *v, const char *name, char *out, size_t size)
{
    char key[64];
    snprintf(key, sizeof key, "%s=", name);
    const char *s = v;
    out[0] = 0;
    while ((s = strcasestr(s, key))) {
        if (s == v || s[-1] == ' ' || s[-1] == ',' || s[-1] == '\t') break;
        s++;
    }
    if (!s) return;
    s += strlen(key);
    if (*s == '"') snprintf(out, size, "%.*s", (int)strcspn(s + 1, "\""), s + 1);
    else snprintf(out, size, "%.*s", (int)strcspn(s, ", \t"), s);
}

/* The Authorization header that answers a 401 or 407 challenge. */
static void digest_header(account_t *a, sipmsg_t *resp, const char *method, const char *uri, char *out, size_t size)
{
    const char *challenge = resp->code == 407 ? hdr(resp, "Proxy-Authenticate") : hdr(resp, "WWW-Authenticate");
    char realm[SMALL], nonce[SMALL], opaque[SMALL], qop[64], buf[3 * MAXSTR], ha1[33], ha2[33], response[33], cnonce[32];
    quoted_param(challenge, "realm", realm, sizeof realm);
    quoted_param(challenge, "nonce", nonce, sizeof nonce);
    quoted_param(challenge, "opaque", opaque, sizeof opaque);
    quoted_param(challenge, "qop", qop, sizeof qop);
    const char *user = a->login[0] ? a->login : a->user;
    const char *r = a->realm[0] ? a->realm : realm;
    snprintf(buf, sizeof buf, "%s:%s:%s", user, r, a->password);
    md5_hex(buf, ha1);
    snprintf(buf, sizeof buf, "%s:%s", method, uri);
    md5_hex(buf, ha2);
    random_token(cnonce, sizeof cnonce);
    if (strstr(qop, "auth")) snprintf(buf, sizeof buf, "%s:%s:00000001:%s:auth:%s", ha1, nonce, cnonce, ha2);
    else snprintf(buf, sizeof buf, "%s:%s:%s", ha1, nonce, ha2);
    md5_hex(buf, response);
    int n = snprintf(out, size, "%s: Digest username=\"%s\", realm=\"%s\", nonce=\"%s\", uri=\"%s\", response=\"%s\", algorithm=MD5",
        resp->code == 407 ? "Proxy-Authorization" : "Authorization", user, r, nonce, uri, response);
    if (opaque[0]) n += snprintf(out + n, size - n, ", opaque=\"%s\"", opaque);
    if (strstr(qop, "auth")) n += snprintf(out + n, size - n, ", qop=auth, nc=00000001, cnonce=\"%s\"", cnonce);
    snprintf(out + n, size - n, "\r\n");
}

/* ---------- registration ---------- */

/* The Request-URI of a REGISTER: the registration proxy's host, and its port when one is given. */
static void registrar_uri(account_t *a, char *out, size_t size)
{
    url_t u;
    parse_url(a->regproxy, &u);
    if (strchr(a->regproxy, ':')) snprintf(out, size, "sip:%s:%d", u.host, u.port);
    else snprintf(out, size, "sip:%s", u.host);
}

static void send_register(inst_t *p, const char *auth)
{
    account_t *a = &p->accounts[p->reg_account];
    char ruri[MAXSTR], from[MAXSTR], extra[2 * MAXSTR], branch[32];
    dest_t d;
    registrar_uri(a, ruri, sizeof ruri);
    if (resolve_uri(p, a->outproxy[0] ? a->outproxy : a->regproxy, &d)) {
        p->reg_sent = 0;
        p->reg_code = 408;
        copystr(p->reg_text, "Request Timeout", sizeof p->reg_text);
        fail(p, E_FAIL, "Can't resolve %s", a->regproxy);
        local_uri(a, from, sizeof from);
        post(p, EV_REGISTER_FAILED, from, NULL, NULL, CAUSE_COULDNOTCONNECT, 0);
        return;
    }
    snprintf(from, sizeof from, "<sip:%s@%s>", a->user, a->regproxy);
    char fromtag[MAXSTR];
    snprintf(fromtag, sizeof fromtag, "%s;tag=%s", from, p->reg_tag);
    snprintf(extra, sizeof extra, "Expires: %d\r\n%s", p->reg_expires, auth ? auth : "");
    random_token(branch, sizeof branch);
    p->reg_cseq++;
    send_request(p, &d, "REGISTER", ruri, branch, fromtag, from, p->reg_call_id, p->reg_cseq, extra, NULL, NULL);
    p->reg_sent = now_s();
}

static int start_register(inst_t *p, int expires)
{
    if (!p) return E_POINTER;
    pthread_mutex_lock(&p->lock);
    int r = S_OK;
    if (!p->initialized) r = fail(p, E_NOTINITIALIZED, "The engine is not initialized");
    else if (!acc(p)->regproxy[0] || !acc(p)->user[0]) r = fail(p, E_FAIL, "The SIP account has no user ID or registration proxy");
    else {
        if (!p->reg_call_id[0] || p->reg_account != p->active) { random_token(p->reg_call_id, sizeof p->reg_call_id); random_token(p->reg_tag, sizeof p->reg_tag); }
        p->reg_account = p->active;
        p->reg_expires = expires;
        p->reg_auth_tried = 0;
        p->reg_refresh = 0;
        send_register(p, NULL);
    }
    pthread_mutex_unlock(&p->lock);
    return r;
}

int SIPSDK_Register(inst_t *p) { return start_register(p, p ? p->reg_expiration : 0); }
int SIPSDK_UnRegister(inst_t *p) { return start_register(p, 0); }

static void on_register_response(inst_t *p, sipmsg_t *m)
{
    char uri[MAXSTR], auth[2 * MAXSTR], ruri[MAXSTR];
    account_t *a = &p->accounts[p->reg_account < p->naccounts ? p->reg_account : 0];
    if (m->code < 200 || !p->reg_sent || cseq_num(m) != p->reg_cseq) return;
    local_uri(a, uri, sizeof uri);
    if ((m->code == 401 || m->code == 407) && !p->reg_auth_tried) {
        p->reg_auth_tried = 1;
        registrar_uri(a, ruri, sizeof ruri);
        digest_header(a, m, "REGISTER", ruri, auth, sizeof auth);
        send_register(p, auth);
        return;
    }
    p->reg_sent = 0;
    p->reg_code = m->code;
    copystr(p->reg_text, m->reason, sizeof p->reg_text);
    if (m->code < 300) {
        if (p->reg_expires > 0) {
            p->reg_refresh = now_s() + (p->reg_expires > 10 ? p->reg_expires * 0.9 : p->reg_expires);
            post(p, EV_REGISTERED, uri, NULL, NULL, 0, 0);
        } else post(p, EV_UNREGISTERED, uri, NULL, NULL, 0, 0);
    } else {
        int cause = m->code == 401 || m->code == 403 || m->code == 407 ? CAUSE_NOTAUTHORIZED : CAUSE_COULDNOTCONNECT;
        post(p, EV_REGISTER_FAILED, uri, NULL, NULL, cause, 0);
    }
}

/* ---------- keep-alive, STUN and TURN ---------- */

static void send_stun(inst_t *p)
{
    dest_t d;
    unsigned char req[20] = { 0x00, 0x01, 0x00, 0x00, 0x21, 0x12, 0xA4, 0x42 };
    if (p->udp_fd < 0 || resolve(p->stun_server, p->stun_port, &d, 0)) { p->stun_sent = now_s() - 10; return; }
    for (int i = 0; i < 12; i++) p->stun_id[i] = random() & 0xff;
    memcpy(req + 8, p->stun_id, 12);
    if (sendto(p->udp_fd, req, sizeof req, 0, (struct sockaddr *)&d.sa, sizeof d.sa) < 0) {}
    p->stun_sent = now_s();
}

static void on_stun(inst_t *p, unsigned char *b, int len)
{
    if (len < 20 || !p->stun_sent || memcmp(b + 8, p->stun_id, 12)) return;
    p->stun_sent = 0;
    post(p, (b[0] == 0x01 && b[1] == 0x01) ? EV_STUN_OK : EV_STUN_FAIL, NULL, NULL, NULL, 0, 0);
}

int SIPSDK_EnableKeepAlive(inst_t *p, int seconds)
{
    if (!p) return E_POINTER;
    if (seconds <= 0) return fail(p, E_INVALIDARG, "The keep-alive interval must be positive");
    LOCKED(p, p->nat_keepalive = seconds; p->keepalive_next = now_s() + seconds);
    return S_OK;
}

int SIPSDK_DisableKeepAlive(inst_t *p) { LOCKED(p, p->nat_keepalive = 0); return S_OK; }

int SIPSDK_EnableSTUN(inst_t *p, const char *server, int port)
{
    if (!p) return E_POINTER;
    if (!server || !*server || port <= 0 || port > 65535) return fail(p, E_INVALIDARG, "A STUN server and port are needed");
    LOCKED(p, copystr(p->stun_server, server, sizeof p->stun_server); p->stun_port = port; p->stun_enabled = 1;
           if (p->initialized) send_stun(p));
    return S_OK;
}

int SIPSDK_DisableSTUN(inst_t *p) { LOCKED(p, p->stun_enabled = 0; p->stun_sent = 0); return S_OK; }

int SIPSDK_EnableTURN(inst_t *p, const char *server, int port, const char *user, const char *password)
{
    if (!p) return E_POINTER;
    if (!server || !*server || port <= 0 || port > 65535) return fail(p, E_INVALIDARG, "A TURN server and port are needed");
    LOCKED(p, copystr(p->turn_server, server, sizeof p->turn_server); p->turn_port = port;
           copystr(p->turn_user, user, sizeof p->turn_user); copystr(p->turn_password, password, sizeof p->turn_password));
    return S_OK;
}

int SIPSDK_DisableTURN(inst_t *p) { LOCKED(p, p->turn_server[0] = 0); return S_OK; }

/* ---------- SDP ---------- */

static int bind_rtp(inst_t *p, line_t *l, int line)
{
    if (l->rtp_fd >= 0) return 0;
    for (int port = p->rtp_port_start + 2 * line; port < p->rtp_port_start + 2000; port += 2 * p->max_lines) {
        int fd = bind_socket(SOCK_DGRAM, p->listen_ip, port);
        if (fd >= 0) { l->rtp_fd = fd; l->rtp_port = port; l->ssrc = random(); l->seq = random(); return 0; }
    }
    return -1;
}

/* The SDP of this side: the selected codecs, or only the negotiated one once there is one. */
static void make_sdp(inst_t *p, line_t *l, dest_t *d, const char *direction, char *out, size_t size)
{
    char ip[64], fmts[64] = "", maps[SMALL] = "";
    local_ip_for(p, d, ip);
    for (int i = 0; i < NCODECS; i++) {
        int c = p->codec_order[i];
        if (l->codec >= 0 ? c != l->codec : !p->codec_sel[i]) continue;
        snprintf(fmts + strlen(fmts), sizeof fmts - strlen(fmts), " %d", CODECS[c].pt);
        snprintf(maps + strlen(maps), sizeof maps - strlen(maps), "a=rtpmap:%d %s/8000\r\n", CODECS[c].pt, CODECS[c].name);
    }
    snprintf(out, size, "v=0\r\no=- %ld %ld IN IP4 %s\r\ns=-\r\nc=IN IP4 %s\r\nt=0 0\r\nm=audio %d RTP/AVP%s\r\n%sa=%s\r\n",
        (long)time(NULL), (long)time(NULL), ip, ip, l->rtp_port, fmts, maps, direction);
}

static int has_selected(inst_t *p)
{
    for (int i = 0; i < NCODECS; i++) if (p->codec_sel[i]) return 1;
    return 0;
}

/* Reads the peer's media address and payload types; returns its direction attribute. */
static const char *read_sdp(line_t *l, const char *sdp)
{
    const char *c = strstr(sdp, "c=IN IP4 "), *m = strstr(sdp, "m=audio ");
    if (c) { char ip[64]; sscanf(c + 9, "%63s", ip); inet_pton(AF_INET, ip, &l->rtp_peer.sin_addr); }
    l->rtp_peer.sin_family = AF_INET;
    l->nremote_pts = 0;
    if (m) {
        int port, n = 0;
        const char *s = m + 8;
        sscanf(s, "%d", &port);
        l->rtp_peer.sin_port = htons(port);
        s = strstr(s, "RTP/AVP");
        while (s && (s = strchr(s, ' ')) && s < strstr(m, "\r\n") && l->nremote_pts < 8) {
            if (sscanf(s, " %d%n", &l->remote_pts[l->nremote_pts], &n) == 1) l->nremote_pts++;
            s += 1;
        }
    }
    if (strstr(sdp, "a=sendonly")) return "sendonly";
    if (strstr(sdp, "a=inactive")) return "inactive";
    if (strstr(sdp, "a=recvonly")) return "recvonly";
    return "sendrecv";
}

/* The codec both sides use: the offerer's first payload type that is selected here. */
static int pick_codec(inst_t *p, line_t *l)
{
    for (int r = 0; r < l->nremote_pts; r++)
        for (int i = 0; i < NCODECS; i++)
            if (p->codec_sel[i] && CODECS[p->codec_order[i]].pt == l->remote_pts[r]) return p->codec_order[i];
    return -1;
}

/* ---------- calls ---------- */

static void line_local_uri(inst_t *p, char *out) { local_uri(acc(p), out, MAXSTR); }

static void post_line(inst_t *p, int type, int line)
{
    char lu[MAXSTR];
    line_local_uri(p, lu);
    post(p, type, p->lines[line].remote, lu, NULL, line, 0);
}

static void media_started(inst_t *p, int line)
{
    if (p->lines[line].media_started) return;
    p->lines[line].media_started = 1;
    post_line(p, EV_LOCAL_MEDIA_START, line);
    post_line(p, EV_REMOTE_MEDIA_START, line);
}

static void media_end(inst_t *p, int line);

/* Every end of a call: the line is Free with the answer that ended it. */
static void end_line(inst_t *p, int line, int code, const char *text)
{
    line_t *l = &p->lines[line];
    char remote[MAXSTR], lu[MAXSTR];
    copystr(remote, l->remote, sizeof remote);
    media_end(p, line);
    int started = l->media_started;
    clear_line(l);
    l->code = code;
    copystr(l->text, text, sizeof l->text);
    line_local_uri(p, lu);
    if (started) {
        post(p, EV_LOCAL_MEDIA_STOP, remote, lu, NULL, line, 0);
        post(p, EV_REMOTE_MEDIA_STOP, remote, lu, NULL, line, 0);
    }
    post(p, EV_TERMINATED, remote, lu, NULL, line, 0);
}

/* Where requests inside the dialog go: the outbound proxy, the first route, or the peer's contact. */
static int dialog_dest(inst_t *p, line_t *l, dest_t *d)
{
    char first[MAXSTR];
    if (acc(p)->outproxy[0]) return resolve_uri(p, acc(p)->outproxy, d);
    if (l->routes[0]) { hdr_uri(l->routes + 7, first, sizeof first); return resolve_uri(p, first, d); }
    return resolve_uri(p, l->target, d);
}

static void send_in_dialog(inst_t *p, line_t *l, const char *method, int cseq, const char *extra, const char *ctype, const char *body)
{
    dest_t d;
    char branch[32], hdrs[4096];
    if (dialog_dest(p, l, &d)) return;
    random_token(branch, sizeof branch);
    snprintf(hdrs, sizeof hdrs, "%s%s", l->routes, extra ? extra : "");
    send_request(p, &d, method, l->target, branch, l->from_hdr, l->to_hdr, l->call_id, cseq, hdrs, ctype, body);
    if (!strcmp(method, "INVITE")) copystr(l->invite_branch, branch, sizeof l->invite_branch);
}

static void accept_language(inst_t *p, char *out, size_t size)
{
    if (p->accept_language[0]) snprintf(out, size, "Accept-Language: %s\r\n", p->accept_language);
    else out[0] = 0;
}

/* Sends the INVITE that starts an outgoing call on a Free line. */
static int start_call(inst_t *p, int line, const char *uri)
{
    line_t *l = &p->lines[line];
    char full[MAXSTR], sdp[2048], extra[SMALL];
    dest_t d;
    url_t u;
    full_uri(uri, full, sizeof full);
    if (parse_url(full, &u)) return fail(p, E_INVALIDARG, "'%s' is not a SIP URI", uri);
    if (!has_selected(p)) return fail(p, E_FAIL, "No voice codec is selected");
    if (resolve_uri(p, acc(p)->outproxy[0] ? acc(p)->outproxy : full, &d)) return fail(p, E_FAIL, "Can't resolve %s", u.host);
    clear_line(l);
    if (bind_rtp(p, l, line)) return fail(p, E_FAIL, "No free RTP port");
    l->state = CS_OUTBOUND;
    copystr(l->remote, full, sizeof l->remote);
    copystr(l->ruri, full, sizeof l->ruri);
    copystr(l->target, full, sizeof l->target);
    random_token(l->call_id, sizeof l->call_id);
    random_token(l->local_tag, sizeof l->local_tag);
    account_t *a = acc(p);
    snprintf(l->from_hdr, sizeof l->from_hdr, "%s%s%s<sip:%s@%s>;tag=%s", a->display[0] ? "\"" : "", a->display,
        a->display[0] ? "\" " : "", a->user, a->regproxy, l->local_tag);
    snprintf(l->to_hdr, sizeof l->to_hdr, "<%s>", full);
    l->cseq = l->invite_cseq = 1;
    make_sdp(p, l, &d, "sendrecv", sdp, sizeof sdp);
    accept_language(p, extra, sizeof extra);
    random_token(l->invite_branch, sizeof l->invite_branch);
    send_request(p, &d, "INVITE", full, l->invite_branch, l->from_hdr, l->to_hdr, l->call_id, 1, extra, "application/sdp", sdp);
    return S_OK;
}

static int first_free(inst_t *p)
{
    for (int i = 0; i < p->max_lines; i++) if (p->lines[i].state == CS_FREE) return i;
    return -1;
}

int SIPSDK_Connect(inst_t *p, const char *uri)
{
    if (!p) return E_POINTER;
    pthread_mutex_lock(&p->lock);
    int r, line = p->lines[p->cur_line].state == CS_FREE ? p->cur_line : first_free(p);
    if (!p->initialized) r = fail(p, E_NOTINITIALIZED, "The engine is not initialized");
    else if (line < 0) r = fail(p, E_FAIL, "No line is free");
    else if ((r = start_call(p, line, uri ? uri : "")) == S_OK) p->cur_line = line;
    pthread_mutex_unlock(&p->lock);
    return r;
}

/* Sends the ACK of a final answer to an INVITE: in the same transaction for an error, a new one for 2xx. */
static void send_ack(inst_t *p, line_t *l, sipmsg_t *m, dest_t *src)
{
    char msg[4096], ruri[MAXSTR];
    if (m->code < 300 && l) { send_in_dialog(p, l, "ACK", cseq_num(m), NULL, NULL, NULL); return; }
    hdr_uri(hdr(m, "To"), ruri, sizeof ruri);
    snprintf(msg, sizeof msg, "ACK %s SIP/2.0\r\nVia: %s\r\nMax-Forwards: 70\r\nFrom: %s\r\nTo: %s\r\nCall-ID: %s\r\nCSeq: %d ACK\r\nContent-Length: 0\r\n\r\n",
        l && l->ruri[0] ? l->ruri : ruri, hdr(m, "Via"), hdr(m, "From"), hdr(m, "To"), hdr(m, "Call-ID"), cseq_num(m));
    send_text(p, src, msg, 1);
}

/* Takes the dialog's route set and remote target from a message that sets up the dialog. */
static void take_dialog(line_t *l, sipmsg_t *m, int reverse)
{
    char contact[MAXSTR];
    hdr_uri(hdr(m, "Contact"), contact, sizeof contact);
    if (contact[0]) copystr(l->target, contact, sizeof l->target);
    l->routes[0] = 0;
    for (int i = 0; i < m->nh; i++) {
        int h = reverse ? m->nh - 1 - i : i;
        if (strcasecmp(m->hname[h], "Record-Route")) continue;
        snprintf(l->routes + strlen(l->routes), sizeof l->routes - strlen(l->routes), "Route: %s\r\n", m->hval[h]);
    }
}

static void on_invite_response(inst_t *p, int line, sipmsg_t *m, dest_t *src)
{
    line_t *l = &p->lines[line];
    if (m->code < 200) {
        if ((m->code == 180 || m->code == 183) && l->state == CS_OUTBOUND) post_line(p, EV_ALERTING, line);
        return;
    }
    if (cseq_num(m) != l->invite_cseq) { if (m->code < 300) send_ack(p, l, m, src); return; }
    if (m->code >= 300) send_ack(p, l, m, src);
    if (l->state == CS_OUTBOUND) {
        if (m->code < 300) {
            snprintf(l->to_hdr, sizeof l->to_hdr, "%s", hdr(m, "To"));
            take_dialog(l, m, 1);
            send_ack(p, l, m, src);
            read_sdp(l, m->body);
            l->codec = pick_codec(p, l);
            l->state = CS_CONNECTED;
            l->code = m->code;
            copystr(l->text, m->reason, sizeof l->text);
            post_line(p, EV_CONNECTED, line);
            media_started(p, line);
        } else if (m->code < 400 && !l->redirected && hdr(m, "Contact")[0]) {
            char contact[MAXSTR], sdp[2048], extra[SMALL];
            dest_t d;
            hdr_uri(hdr(m, "Contact"), contact, sizeof contact);
            l->redirected = 1;
            copystr(l->ruri, contact, sizeof l->ruri);
            copystr(l->target, contact, sizeof l->target);
            if (resolve_uri(p, acc(p)->outproxy[0] ? acc(p)->outproxy : contact, &d)) { end_line(p, line, m->code, m->reason); return; }
            l->invite_cseq = ++l->cseq;
            make_sdp(p, l, &d, "sendrecv", sdp, sizeof sdp);
            accept_language(p, extra, sizeof extra);
            random_token(l->invite_branch, sizeof l->invite_branch);
            send_request(p, &d, "INVITE", contact, l->invite_branch, l->from_hdr, l->to_hdr, l->call_id, l->cseq, extra, "application/sdp", sdp);
        } else end_line(p, line, m->code, m->reason);
        return;
    }
    /* the answer to a re-INVITE for hold or unhold */
    if (m->code < 300) {
        send_ack(p, l, m, src);
        if (l->pending == PEND_HOLD) { l->state = CS_LOCALHELD; post_line(p, EV_HOLD, line); }
        else if (l->pending == PEND_UNHOLD) { l->state = CS_CONNECTED; post_line(p, EV_CONNECTED, line); }
    }
    l->pending = PEND_NONE;
}

static int current_line(inst_t *p, line_t **l)
{
    if (!p->initialized) return fail(p, E_NOTINITIALIZED, "The engine is not initialized");
    *l = &p->lines[p->cur_line];
    return S_OK;
}

static int connected(line_t *l)
{
    return l->state == CS_CONNECTED || l->state == CS_CONFERENCED || l->state == CS_LOCALHELD || l->state == CS_REMOTEHELD;
}

int SIPSDK_Disconnect(inst_t *p)
{
    line_t *l = NULL;
    if (!p) return E_POINTER;
    pthread_mutex_lock(&p->lock);
    int r = current_line(p, &l);
    if (r) {}
    else if (l->state == CS_FREE) r = fail(p, E_FAIL, "Line %d has no call", p->cur_line);
    else if (l->state == CS_OUTBOUND) {
        dest_t d;
        char msg[4096], ip[64];
        if (!resolve_uri(p, acc(p)->outproxy[0] ? acc(p)->outproxy : l->ruri, &d)) {
            local_ip_for(p, &d, ip);
            snprintf(msg, sizeof msg, "CANCEL %s SIP/2.0\r\nVia: SIP/2.0/%s %s:%d;branch=z9hG4bK%s;rport\r\nMax-Forwards: 70\r\nFrom: %s\r\nTo: <%s>\r\n"
                "Call-ID: %s\r\nCSeq: %d CANCEL\r\nContent-Length: 0\r\n\r\n", l->ruri, transport(p), ip, sip_port(p), l->invite_branch,
                l->from_hdr, l->ruri, l->call_id, l->invite_cseq);
            send_text(p, &d, msg, 1);
        }
        end_line(p, p->cur_line, 487, "Request Terminated");
    } else if (l->state == CS_INBOUND) {
        send_response(p, l->invite, &l->invite_src, 603, "Decline", l->local_tag, NULL, NULL, NULL);
        end_line(p, p->cur_line, 603, "Decline");
    } else {
        send_in_dialog(p, l, "BYE", ++l->cseq, NULL, NULL, NULL);
        end_line(p, p->cur_line, 200, "OK");
    }
    pthread_mutex_unlock(&p->lock);
    return r;
}

int SIPSDK_AcceptCall(inst_t *p)
{
    line_t *l = NULL;
    if (!p) return E_POINTER;
    pthread_mutex_lock(&p->lock);
    int r = current_line(p, &l);
    if (r) {}
    else if (l->state != CS_INBOUND) r = fail(p, E_FAIL, "Line %d has no incoming call", p->cur_line);
    else {
        char sdp[2048];
        make_sdp(p, l, &l->invite_src, "sendrecv", sdp, sizeof sdp);
        send_response(p, l->invite, &l->invite_src, 200, "OK", l->local_tag, NULL, "application/sdp", sdp);
        l->state = CS_CONNECTED;
        l->code = 200;
        copystr(l->text, "OK", sizeof l->text);
        post_line(p, EV_CONNECTED, p->cur_line);
        media_started(p, p->cur_line);
    }
    pthread_mutex_unlock(&p->lock);
    return r;
}

static int reinvite(inst_t *p, int hold)
{
    line_t *l = NULL;
    if (!p) return E_POINTER;
    pthread_mutex_lock(&p->lock);
    int r = current_line(p, &l);
    if (r) {}
    else if (hold ? l->state != CS_CONNECTED && l->state != CS_CONFERENCED : l->state != CS_LOCALHELD && l->state != CS_REMOTEHELD)
        r = fail(p, E_FAIL, hold ? "Line %d has no connected call" : "Line %d is not on hold", p->cur_line);
    else {
        char sdp[2048];
        dest_t d;
        if (dialog_dest(p, l, &d)) r = fail(p, E_FAIL, "Can't reach the other party");
        else {
            make_sdp(p, l, &d, hold ? "sendonly" : "sendrecv", sdp, sizeof sdp);
            l->pending = hold ? PEND_HOLD : PEND_UNHOLD;
            l->invite_cseq = ++l->cseq;
            send_in_dialog(p, l, "INVITE", l->cseq, NULL, "application/sdp", sdp);
        }
    }
    pthread_mutex_unlock(&p->lock);
    return r;
}

int SIPSDK_Hold(inst_t *p) { return reinvite(p, 1); }
int SIPSDK_Unhold(inst_t *p) { return reinvite(p, 0); }

int SIPSDK_SendDTMF(inst_t *p, const char *digit)
{
    line_t *l = NULL;
    if (!p) return E_POINTER;
    if (!digit || strlen(digit) != 1 || !strchr("0123456789*#ABCDabcd!", digit[0])) return fail(p, E_INVALIDARG, "'%s' is not a DTMF signal", digit ? digit : "");
    pthread_mutex_lock(&p->lock);
    int r = current_line(p, &l);
    if (!r && !connected(l)) r = fail(p, E_FAIL, "Line %d has no connected call", p->cur_line);
    if (!r) {
        char body[64];
        snprintf(body, sizeof body, "Signal=%c\r\nDuration=160\r\n", toupper((unsigned char)digit[0]));
        send_in_dialog(p, l, "INFO", ++l->cseq, NULL, "application/dtmf-relay", body);
    }
    pthread_mutex_unlock(&p->lock);
    return r;
}

int SIPSDK_TransferCall(inst_t *p, const char *uri)
{
    line_t *l = NULL;
    char full[MAXSTR], extra[2 * MAXSTR];
    url_t u;
    if (!p) return E_POINTER;
    full_uri(uri ? uri : "", full, sizeof full);
    if (parse_url(full, &u)) return fail(p, E_INVALIDARG, "'%s' is not a SIP URI", uri ? uri : "");
    pthread_mutex_lock(&p->lock);
    int r = current_line(p, &l);
    if (!r && !connected(l)) r = fail(p, E_FAIL, "Line %d has no connected call", p->cur_line);
    if (!r) {
        snprintf(extra, sizeof extra, "Refer-To: <%s>\r\nReferred-By: <sip:%s@%s>\r\n", full, acc(p)->user, acc(p)->regproxy);
        l->refer_cseq = ++l->cseq;
        send_in_dialog(p, l, "REFER", l->cseq, extra, NULL, NULL);
    }
    pthread_mutex_unlock(&p->lock);
    return r;
}

static void on_refer_response(inst_t *p, int line, sipmsg_t *m)
{
    line_t *l = &p->lines[line];
    char lu[MAXSTR];
    if (m->code < 200 || cseq_num(m) != l->refer_cseq) return;
    l->refer_cseq = 0;
    line_local_uri(p, lu);
    if (m->code < 300) {
        post(p, EV_REDIRECT_OK, lu, NULL, NULL, line, 0);
        send_in_dialog(p, l, "BYE", ++l->cseq, NULL, NULL, NULL);
        end_line(p, line, 200, "OK");
    } else post(p, EV_REDIRECT_FAIL, lu, NULL, NULL, line, 0);
}

int SIPSDK_RedirectCall(inst_t *p, int line)
{
    line_t *l = NULL;
    char lu[MAXSTR];
    if (!p) return E_POINTER;
    if (check_line(p, line)) return E_INVALIDARG;
    pthread_mutex_lock(&p->lock);
    int r = current_line(p, &l);
    if (!r) {
        line_local_uri(p, lu);
        if (line != p->cur_line && l->state != CS_FREE && p->lines[line].state == CS_FREE) {
            clear_line(&p->lines[line]);
            p->lines[line] = *l;
            memset(l, 0, sizeof *l);
            clear_line(l);
            p->cur_line = line;
            post(p, EV_REDIRECT_OK, lu, NULL, NULL, line, 0);
        } else post(p, EV_REDIRECT_FAIL, lu, NULL, NULL, p->cur_line, 0);
    }
    pthread_mutex_unlock(&p->lock);
    return r;
}

int SIPSDK_ConferenceJoin(inst_t *p)
{
    line_t *l = NULL;
    if (!p) return E_POINTER;
    pthread_mutex_lock(&p->lock);
    int r = current_line(p, &l);
    if (!r && (!connected(l) || l->state == CS_CONFERENCED)) r = fail(p, E_FAIL, "Line %d has no connected or held call", p->cur_line);
    if (!r) l->state = CS_CONFERENCED;
    pthread_mutex_unlock(&p->lock);
    return r;
}

int SIPSDK_ConferenceRemove(inst_t *p)
{
    line_t *l = NULL;
    if (!p) return E_POINTER;
    pthread_mutex_lock(&p->lock);
    int r = current_line(p, &l);
    if (!r && l->state != CS_CONFERENCED) r = fail(p, E_FAIL, "Line %d is not in the conference", p->cur_line);
    if (!r) l->state = CS_CONNECTED;
    pthread_mutex_unlock(&p->lock);
    return r;
}

/* ---------- pager ---------- */

static pager_t *send_message(inst_t *p, const char *uri, const char *text, const char *subject, int sync, int *r)
{
    char full[MAXSTR], from[MAXSTR], to[MAXSTR], tag[32], branch[32], extra[2 * SMALL], lang[SMALL];
    dest_t d;
    url_t u;
    if (!p->initialized) { *r = fail(p, E_NOTINITIALIZED, "The engine is not initialized"); return NULL; }
    full_uri(uri ? uri : "", full, sizeof full);
    if (parse_url(full, &u)) { *r = fail(p, E_INVALIDARG, "'%s' is not a SIP URI", uri ? uri : ""); return NULL; }
    if (resolve_uri(p, acc(p)->outproxy[0] ? acc(p)->outproxy : full, &d)) { *r = fail(p, E_FAIL, "Can't resolve %s", u.host); return NULL; }
    pager_t *g = calloc(1, sizeof *g);
    random_token(g->call_id, sizeof g->call_id);
    copystr(g->uri, uri, sizeof g->uri);
    g->text = strdup(text ? text : "");
    g->sync = sync;
    g->sent = now_s();
    g->next = p->pagers;
    p->pagers = g;
    random_token(tag, sizeof tag);
    random_token(branch, sizeof branch);
    snprintf(from, sizeof from, "<sip:%s@%s>;tag=%s", acc(p)->user, acc(p)->regproxy, tag);
    snprintf(to, sizeof to, "<%s>", full);
    accept_language(p, lang, sizeof lang);
    snprintf(extra, sizeof extra, "Subject: %s\r\n%s", subject ? subject : "", lang);
    send_request(p, &d, "MESSAGE", full, branch, from, to, g->call_id, 1, extra, "text/plain", g->text);
    *r = S_OK;
    return g;
}

static void pager_done(inst_t *p, pager_t *g, int code, const char *reason)
{
    g->done = 1;
    g->code = code;
    copystr(g->reason, reason, sizeof g->reason);
    if (!g->sync) post(p, EV_PAGER_RESULT, g->uri, g->text, reason, code, 0);
    pthread_cond_broadcast(&p->cond);
}

static void free_pager(inst_t *p, pager_t *g)
{
    for (pager_t **q = &p->pagers; *q; q = &(*q)->next)
        if (*q == g) { *q = g->next; break; }
    free(g->text);
    free(g);
}

int SIPSDK_PostPagerMessage(inst_t *p, const char *uri, const char *text, const char *subject)
{
    int r;
    if (!p) return E_POINTER;
    LOCKED(p, send_message(p, uri, text, subject, 0, &r));
    return r;
}

int SIPSDK_SendPagerMessage(inst_t *p, const char *uri, const char *text, const char *subject, char *out)
{
    int r;
    if (!p) return E_POINTER;
    pthread_mutex_lock(&p->lock);
    pager_t *g = send_message(p, uri, text, subject, 1, &r);
    if (g) {
        struct timespec until;
        clock_gettime(CLOCK_REALTIME, &until);
        until.tv_sec += 7;
        while (!g->done && pthread_cond_timedwait(&p->cond, &p->lock, &until) == 0) {}
        if (!g->done) pager_done(p, g, 408, "Request Timeout");
        char answer[MAXSTR];
        snprintf(answer, sizeof answer, "%d %s", g->code, g->reason);
        out_str(out, answer);
        free_pager(p, g);
    }
    pthread_mutex_unlock(&p->lock);
    return r;
}

/* ---------- requests and responses received ---------- */

static int line_of(inst_t *p, const char *call_id)
{
    for (int i = 0; i < p->max_lines; i++)
        if (p->lines[i].state != CS_FREE && !strcmp(p->lines[i].call_id, call_id)) return i;
    return -1;
}

static int dtmf_code(const char *signal)
{
    const char *keys = "0123456789*#ABCD!";
    while (isspace((unsigned char)*signal)) signal++;
    if (isdigit((unsigned char)signal[0]) && isdigit((unsigned char)signal[1])) return atoi(signal);
    const char *k = strchr(keys, toupper((unsigned char)signal[0]));
    return k && *signal ? (int)(k - keys) : -1;
}

static void on_new_invite(inst_t *p, sipmsg_t *m, dest_t *src)
{
    char tag[64], from[MAXSTR], fwd[MAXSTR + 16];
    int line = first_free(p);
    random_token(tag, sizeof tag);
    if (p->dnd || line < 0) { send_response(p, m, src, 486, "Busy Here", tag, NULL, NULL, NULL); return; }
    if (p->forward_uri[0]) {
        full_uri(p->forward_uri, from, sizeof from);
        snprintf(fwd, sizeof fwd, "Contact: <%s>\r\n", from);
        send_response(p, m, src, 302, "Moved Temporarily", tag, fwd, NULL, NULL);
        return;
    }
    line_t *l = &p->lines[line];
    clear_line(l);
    read_sdp(l, m->body);
    l->codec = pick_codec(p, l);
    if (l->codec < 0 || bind_rtp(p, l, line)) {
        clear_line(l);
        send_response(p, m, src, 488, "Not Acceptable Here", tag, NULL, NULL, NULL);
        return;
    }
    l->state = CS_INBOUND;
    hdr_uri(hdr(m, "From"), from, sizeof from);
    copystr(l->remote, from, sizeof l->remote);
    copystr(l->call_id, hdr(m, "Call-ID"), sizeof l->call_id);
    copystr(l->local_tag, tag, sizeof l->local_tag);
    snprintf(l->from_hdr, sizeof l->from_hdr, "%s;tag=%s", hdr(m, "To"), tag);
    copystr(l->to_hdr, hdr(m, "From"), sizeof l->to_hdr);
    take_dialog(l, m, 0);
    l->invite = malloc(sizeof *m);
    memcpy(l->invite, m, sizeof *m);
    /* the copy's header pointers must point into its own buffer */
    for (int h = 0; h < m->nh; h++) {
        l->invite->hname[h] = m->hname[h] >= m->buf && m->hname[h] < m->buf + sizeof m->buf ? l->invite->buf + (m->hname[h] - m->buf) : m->hname[h];
        l->invite->hval[h] = l->invite->buf + (m->hval[h] - m->buf);
    }
    l->invite->body = l->invite->buf + (m->body - m->buf);
    l->invite_src = *src;
    send_response(p, m, src, 180, "Ringing", tag, NULL, NULL, NULL);
    post_line(p, EV_CONNECTING, line);
}

static void on_request(inst_t *p, sipmsg_t *m, dest_t *src)
{
    int line = line_of(p, hdr(m, "Call-ID"));
    line_t *l = line >= 0 ? &p->lines[line] : NULL;
    char lu[MAXSTR], from[MAXSTR];
    line_local_uri(p, lu);
    hdr_uri(hdr(m, "From"), from, sizeof from);
    if (!strcmp(m->method, "INVITE")) {
        if (!l) { on_new_invite(p, m, src); return; }
        const char *dir = read_sdp(l, m->body);
        char sdp[2048];
        const char *answer = !strcmp(dir, "sendonly") ? "recvonly" : !strcmp(dir, "inactive") ? "inactive" : "sendrecv";
        make_sdp(p, l, src, answer, sdp, sizeof sdp);
        send_response(p, m, src, 200, "OK", l->local_tag, NULL, "application/sdp", sdp);
        if (strcmp(dir, "sendrecv")) { l->state = CS_REMOTEHELD; post_line(p, EV_REMOTE_HOLD, line); }
        else { l->state = CS_CONNECTED; post_line(p, EV_CONNECTED, line); }
    } else if (!strcmp(m->method, "ACK")) {
    } else if (!strcmp(m->method, "BYE")) {
        send_response(p, m, src, l ? 200 : 481, l ? "OK" : "Call/Transaction Does Not Exist", NULL, NULL, NULL, NULL);
        if (l) end_line(p, line, 200, "OK");
    } else if (!strcmp(m->method, "CANCEL")) {
        send_response(p, m, src, l ? 200 : 481, l ? "OK" : "Call/Transaction Does Not Exist", NULL, NULL, NULL, NULL);
        if (l && l->state == CS_INBOUND) {
            send_response(p, l->invite, &l->invite_src, 487, "Request Terminated", l->local_tag, NULL, NULL, NULL);
            end_line(p, line, 487, "Request Terminated");
        }
    } else if (!strcmp(m->method, "INFO")) {
        send_response(p, m, src, l ? 200 : 481, l ? "OK" : "Call/Transaction Does Not Exist", NULL, NULL, NULL, NULL);
        const char *signal = strcasestr(m->body, "Signal=");
        if (l && signal && dtmf_code(signal + 7) >= 0) post(p, EV_DTMF, l->remote, lu, NULL, line, dtmf_code(signal + 7));
    } else if (!strcmp(m->method, "MESSAGE")) {
        send_response(p, m, src, 200, "OK", NULL, NULL, NULL, NULL);
        post(p, EV_PIM, from, hdr(m, "Subject"), m->body, 0, 0);
    } else if (!strcmp(m->method, "REFER")) {
        char target[MAXSTR];
        hdr_uri(hdr(m, "Refer-To"), target, sizeof target);
        int free_line = first_free(p);
        int ok = l && target[0] && free_line >= 0;
        send_response(p, m, src, ok ? 202 : 603, ok ? "Accepted" : "Decline", NULL, NULL, NULL, NULL);
        if (ok) start_call(p, free_line, target);
    } else if (!strcmp(m->method, "OPTIONS") || !strcmp(m->method, "NOTIFY")) {
        send_response(p, m, src, 200, "OK", NULL, NULL, NULL, NULL);
    } else send_response(p, m, src, 405, "Method Not Allowed", NULL, NULL, NULL, NULL);
}

static void on_response(inst_t *p, sipmsg_t *m, dest_t *src)
{
    const char *call_id = hdr(m, "Call-ID"), *method = cseq_method(m);
    if (!strcmp(call_id, p->reg_call_id) && !strcmp(method, "REGISTER")) { on_register_response(p, m); return; }
    for (pager_t *g = p->pagers; g; g = g->next)
        if (!strcmp(g->call_id, call_id) && m->code >= 200 && !g->done) {
            pager_done(p, g, m->code, m->reason);
            if (!g->sync) free_pager(p, g);
            return;
        }
    int line = line_of(p, call_id);
    if (!strcmp(method, "INVITE")) {
        if (line >= 0) on_invite_response(p, line, m, src);
        else if (m->code >= 300) send_ack(p, NULL, m, src);
    } else if (line >= 0 && !strcmp(method, "REFER")) on_refer_response(p, line, m);
}

static void on_packet(inst_t *p, char *data, int len, dest_t *src)
{
    sipmsg_t *m;
    if (len >= 20 && (data[0] == 0x00 || data[0] == 0x01)) { on_stun(p, (unsigned char *)data, len); return; }
    if (len < 8 || !isalpha((unsigned char)data[0])) return; /* keep-alive */
    m = malloc(sizeof *m);
    if (!parse_msg(data, len, m)) {
        char *text = strndup(data, len);
        log_msg(p, "Received from", text, src);
        post(p, m->is_req ? EV_IN_REQ : EV_IN_RESP, text, inet_ntoa(src->sa.sin_addr), NULL, ntohs(src->sa.sin_port), 0);
        free(text);
        if (m->is_req) on_request(p, m, src); else on_response(p, m, src);
    }
    free(m);
}

/* Takes whole messages out of a TCP connection's buffer. */
static void on_tcp_data(inst_t *p, conn_t *c)
{
    for (;;) {
        c->buf[c->len] = 0;
        char *end = strstr(c->buf, "\r\n\r\n");
        if (!end) {
            int skip = 0;
            while (skip < c->len && (c->buf[skip] == '\r' || c->buf[skip] == '\n')) skip++;
            if (skip) { memmove(c->buf, c->buf + skip, c->len - skip); c->len -= skip; }
            return;
        }
        const char *cl = strcasestr(c->buf, "\nContent-Length:");
        if (!cl) cl = strcasestr(c->buf, "\nl:");
        int body = cl && cl < end ? atoi(strchr(cl, ':') + 1) : 0;
        int total = (int)(end - c->buf) + 4 + body;
        if (total > c->len) return;
        dest_t src = { c->sa, 1 };
        on_packet(p, c->buf, total, &src);
        memmove(c->buf, c->buf + total, c->len - total);
        c->len -= total;
    }
}

/* ---------- the engine thread ---------- */

static void media_tick(inst_t *p, double now);
static void on_rtp(inst_t *p, int line);

static void timers(inst_t *p, double now)
{
    if (p->reg_sent && now - p->reg_sent > 5) {
        char uri[MAXSTR];
        p->reg_sent = 0;
        p->reg_code = 408;
        copystr(p->reg_text, "Request Timeout", sizeof p->reg_text);
        local_uri(&p->accounts[p->reg_account < p->naccounts ? p->reg_account : 0], uri, sizeof uri);
        post(p, EV_REGISTER_FAILED, uri, NULL, NULL, CAUSE_TIMEOUT, 0);
    }
    if (p->reg_refresh && now >= p->reg_refresh && p->reg_account < p->naccounts) {
        p->reg_refresh = 0;
        p->reg_auth_tried = 0;
        send_register(p, NULL);
    }
    if (p->nat_keepalive > 0 && now >= p->keepalive_next) {
        dest_t d;
        p->keepalive_next = now + p->nat_keepalive;
        if (acc(p)->regproxy[0] && !resolve_uri(p, acc(p)->regproxy, &d)) {
            if (p->udp_fd >= 0) { if (sendto(p->udp_fd, "\r\n\r\n", 4, 0, (struct sockaddr *)&d.sa, sizeof d.sa) < 0) {} }
            else { int c = conn_for(p, &d); if (c >= 0 && write(p->conns[c].fd, "\r\n\r\n", 4) < 0) {} }
        }
    }
    if (p->stun_sent && now - p->stun_sent > 3) { p->stun_sent = 0; post(p, EV_STUN_FAIL, NULL, NULL, NULL, 0, 0); }
    for (pager_t *g = p->pagers, *n; g; g = n) {
        n = g->next;
        if (!g->done && now - g->sent > 5) { pager_done(p, g, 408, "Request Timeout"); if (!g->sync) free_pager(p, g); }
    }
    media_tick(p, now);
}

static void *engine_thread(void *arg)
{
    inst_t *p = arg;
    char *buf = malloc(65536);
    for (;;) {
        struct pollfd fds[4 + MAXCONN + 64];
        int kind[4 + MAXCONN + 64], n = 0;
        pthread_mutex_lock(&p->lock);
        fds[n] = (struct pollfd){ p->wake[0], POLLIN, 0 }; kind[n++] = -1;
        if (p->udp_fd >= 0) { fds[n] = (struct pollfd){ p->udp_fd, POLLIN, 0 }; kind[n++] = -2; }
        if (p->tcp_fd >= 0) { fds[n] = (struct pollfd){ p->tcp_fd, POLLIN, 0 }; kind[n++] = -3; }
        for (int i = 0; i < MAXCONN; i++) if (p->conns[i].fd > 0) { fds[n] = (struct pollfd){ p->conns[i].fd, POLLIN, 0 }; kind[n++] = 1000 + i; }
        for (int i = 0; i < p->max_lines && n < (int)(sizeof fds / sizeof *fds); i++)
            if (p->lines[i].rtp_fd >= 0) { fds[n] = (struct pollfd){ p->lines[i].rtp_fd, POLLIN, 0 }; kind[n++] = i; }
        pthread_mutex_unlock(&p->lock);
        poll(fds, n, 5);
        pthread_mutex_lock(&p->lock);
        for (int i = 0; i < n; i++) {
            if (!(fds[i].revents & (POLLIN | POLLHUP | POLLERR))) continue;
            if (kind[i] == -1) { if (read(p->wake[0], buf, 65536) < 0) {} }
            else if (kind[i] == -2) {
                struct sockaddr_in from;
                socklen_t fl = sizeof from;
                int len = recvfrom(p->udp_fd, buf, 65535, 0, (struct sockaddr *)&from, &fl);
                dest_t src = { from, 0 };
                if (len > 0) on_packet(p, buf, len, &src);
            } else if (kind[i] == -3) {
                struct sockaddr_in from;
                socklen_t fl = sizeof from;
                int fd = accept(p->tcp_fd, (struct sockaddr *)&from, &fl), c;
                for (c = 0; c < MAXCONN && p->conns[c].fd > 0; c++) {}
                if (fd >= 0 && c < MAXCONN) { p->conns[c].fd = fd; p->conns[c].sa = from; p->conns[c].len = 0; }
                else if (fd >= 0) close(fd);
            } else if (kind[i] >= 1000) {
                conn_t *c = &p->conns[kind[i] - 1000];
                int len = c->fd > 0 ? read(c->fd, c->buf + c->len, sizeof c->buf - 1 - c->len) : 0;
                if (len <= 0) { if (c->fd > 0) close(c->fd); c->fd = 0; c->len = 0; }
                else { c->len += len; on_tcp_data(p, c); }
            } else if (p->lines[kind[i]].rtp_fd == fds[i].fd) on_rtp(p, kind[i]);
        }
        timers(p, now_s());
        int stop = p->stop;
        event_t *ev = take_events(p);
        pthread_mutex_unlock(&p->lock);
        raise_events(p, ev);
        if (stop) break;
    }
    free(buf);
    return NULL;
}

static int bind_socket(int type, const char *ip, int port)
{
    struct sockaddr_in a = { .sin_family = AF_INET, .sin_port = htons(port) };
    int one = 1, fd = socket(AF_INET, type, 0);
    if (fd < 0) return -1;
    if (ip && *ip && inet_pton(AF_INET, ip, &a.sin_addr) != 1) { close(fd); errno = EINVAL; return -1; }
    if (type == SOCK_STREAM) setsockopt(fd, SOL_SOCKET, SO_REUSEADDR, &one, sizeof one);
    if (bind(fd, (struct sockaddr *)&a, sizeof a) || (type == SOCK_STREAM && listen(fd, 8))) {
        int e = errno; close(fd); errno = e; return -1;
    }
    fcntl(fd, F_SETFL, O_NONBLOCK);
    return fd;
}

int SIPSDK_Initialize(inst_t *p, const char *ip)
{
    if (!p) return E_POINTER;
    if (p->initialized) return fail(p, E_FAIL, "Already initialized");
    copystr(p->listen_ip, ip, sizeof p->listen_ip);
    if (p->udp_port != -1 && (p->udp_fd = bind_socket(SOCK_DGRAM, ip, p->udp_port)) < 0)
        return fail(p, E_FAIL, "Can't bind UDP port %d on '%s': %s", p->udp_port, ip ? ip : "", strerror(errno));
    if (p->tcp_port != -1 && (p->tcp_fd = bind_socket(SOCK_STREAM, ip, p->tcp_port)) < 0) {
        int e = errno;
        if (p->udp_fd >= 0) close(p->udp_fd);
        p->udp_fd = -1;
        return fail(p, E_FAIL, "Can't bind TCP port %d on '%s': %s", p->tcp_port, ip ? ip : "", strerror(e));
    }
    if (p->udp_fd < 0 && p->tcp_fd < 0) return fail(p, E_FAIL, "Neither a UDP nor a TCP port is set");
    if (pipe(p->wake)) return fail(p, E_FAIL, "pipe: %s", strerror(errno));
    pthread_mutex_lock(&p->lock);
    p->stop = 0;
    p->initialized = 1;
    free_lines(p);
    if (p->stun_enabled) send_stun(p);
    pthread_mutex_unlock(&p->lock);
    pthread_create(&p->thread, NULL, engine_thread, p);
    return S_OK;
}

int SIPSDK_Shutdown(inst_t *p)
{
    if (!p) return E_POINTER;
    if (!p->initialized) return S_OK;
    pthread_mutex_lock(&p->lock);
    p->stop = 1;
    pthread_mutex_unlock(&p->lock);
    pthread_join(p->thread, NULL);
    /* Every call ends with BYE or CANCEL; the caller clears its own view, so no event is raised. */
    for (int i = 0; i < p->max_lines; i++)
        if (p->lines[i].state != CS_FREE) { SIPSDK_SetPhoneLine(p, i); SIPSDK_Disconnect(p); }
    pthread_mutex_lock(&p->lock);
    drop_events(p);
    if (p->udp_fd >= 0) close(p->udp_fd);
    if (p->tcp_fd >= 0) close(p->tcp_fd);
    for (int i = 0; i < MAXCONN; i++) if (p->conns[i].fd > 0) close(p->conns[i].fd);
    memset(p->conns, 0, sizeof p->conns);
    close(p->wake[0]);
    close(p->wake[1]);
    p->udp_fd = p->tcp_fd = p->wake[0] = p->wake[1] = -1;
    p->initialized = 0;
    p->reg_sent = p->reg_refresh = p->stun_sent = 0;
    while (p->pagers) free_pager(p, p->pagers);
    free(p->ring);
    p->ring = NULL;
    free_lines(p);
    pthread_mutex_unlock(&p->lock);
    return S_OK;
}

/* ---------- media ---------- */

static int ulaw_decode(unsigned char u)
{
    u = ~u;
    int t = (((u & 0x0f) << 3) + 0x84) << ((u & 0x70) >> 4);
    return (u & 0x80) ? 0x84 - t : t - 0x84;
}

static unsigned char ulaw_encode(int x)
{
    int sign = x < 0 ? 0x80 : 0, seg = 0;
    if (x < 0) x = -x;
    if (x > 32635) x = 32635;
    x += 0x84;
    for (int v = x >> 7; v > 1 && seg < 7; v >>= 1) seg++;
    return ~(sign | (seg << 4) | ((x >> (seg + 3)) & 0x0f));
}

static int alaw_decode(unsigned char a)
{
    a ^= 0x55;
    int seg = (a & 0x70) >> 4, t = (a & 0x0f) << 4;
    t = seg ? (t + 0x108) << (seg - 1) : t + 8;
    return (a & 0x80) ? t : -t;
}

static unsigned char alaw_encode(int x)
{
    int mask = x >= 0 ? 0xd5 : 0x55, seg = 0;
    if (x < 0) x = -x - 1;
    if (x > 32767) x = 32767;
    for (int v = x >> 8; v > 0 && seg < 7; v >>= 1) seg++;
    int aval = seg < 1 ? (x >> 4) & 0x0f : (x >> (seg + 3)) & 0x0f;
    return ((seg << 4) | aval) ^ mask;
}

/* A WAV file of 16-bit mono PCM at any rate, taken to 8 kHz; NULL when it is not one. */
static short *read_wav(const char *path, int *count, const char **why)
{
    unsigned char h[12], ch[8];
    int rate = 0, fmt_ok = 0;
    short *out = NULL;
    FILE *f = path && *path ? fopen(path, "rb") : NULL;
    *why = "can't be opened";
    if (!f) return NULL;
    *why = "is not a 16-bit mono PCM WAV file";
    if (fread(h, 1, 12, f) != 12 || memcmp(h, "RIFF", 4) || memcmp(h + 8, "WAVE", 4)) { fclose(f); return NULL; }
    while (fread(ch, 1, 8, f) == 8) {
        unsigned size = ch[4] | ch[5] << 8 | ch[6] << 16 | (unsigned)ch[7] << 24;
        if (!memcmp(ch, "fmt ", 4)) {
            unsigned char fm[16];
            if (size < 16 || fread(fm, 1, 16, f) != 16) break;
            fmt_ok = (fm[0] | fm[1] << 8) == 1 && (fm[2] | fm[3] << 8) == 1 && (fm[14] | fm[15] << 8) == 16;
            rate = fm[4] | fm[5] << 8 | fm[6] << 16 | fm[7] << 24;
            fseek(f, size - 16 + (size & 1), SEEK_CUR);
        } else if (!memcmp(ch, "data", 4) && fmt_ok && rate > 0) {
            int n = size / 2;
            short *in = malloc((n + 1) * sizeof *in);
            n = fread(in, 2, n, f);
            *count = (int)((long long)n * 8000 / rate);
            out = malloc((*count + 1) * sizeof *out);
            for (int i = 0; i < *count; i++) out[i] = in[(long long)i * rate / 8000];
            free(in);
            break;
        } else fseek(f, size + (size & 1), SEEK_CUR);
    }
    fclose(f);
    if (out && !*count) { free(out); out = NULL; }
    return out;
}

static void wav_header(FILE *f, int samples)
{
    unsigned char h[44] = "RIFF\0\0\0\0WAVEfmt \x10\0\0\0\x01\0\x01\0\x40\x1f\0\0\x80\x3e\0\0\x02\0\x10\0data";
    unsigned data = samples * 2, riff = data + 36;
    for (int i = 0; i < 4; i++) { h[4 + i] = riff >> (8 * i); h[40 + i] = data >> (8 * i); }
    fseek(f, 0, SEEK_SET);
    fwrite(h, 1, 44, f);
    fseek(f, 0, SEEK_END);
}

static void close_recording(line_t *l)
{
    if (!l->rec) return;
    wav_header(l->rec, l->rec_samples);
    fclose(l->rec);
    l->rec = NULL;
}

static double level(const int *x)
{
    double sum = 0;
    for (int i = 0; i < 160; i++) sum += (double)x[i] * x[i];
    double v = sqrt(sum / 160) * 141.0 / 32768;
    return v > 100 ? 100 : v;
}

static void stop_play(inst_t *p, int line)
{
    line_t *l = &p->lines[line];
    if (!l->play) return;
    free(l->play);
    l->play = NULL;
    post_line(p, EV_PLAYFILE_STOP, line);
}

static void media_end(inst_t *p, int line)
{
    stop_play(p, line);
    close_recording(&p->lines[line]);
}

static void on_rtp(inst_t *p, int line)
{
    unsigned char b[2048];
    line_t *l = &p->lines[line];
    int n = recv(l->rtp_fd, b, sizeof b, 0);
    if (n < 12 || (b[0] >> 6) != 2) return;
    int off = 12 + 4 * (b[0] & 0x0f), pt = b[1] & 0x7f;
    if ((b[0] & 0x10) && n >= off + 4) off += 4 + 4 * (b[off + 2] << 8 | b[off + 3]);
    if (pt != 0 && pt != 8) return;
    for (int i = off; i < n; i++) {
        if (l->rx_len == 1600) { memmove(l->rx, l->rx + 160, (1600 - 160) * sizeof *l->rx); l->rx_len -= 160; }
        l->rx[l->rx_len++] = pt == 0 ? ulaw_decode(b[i]) : alaw_decode(b[i]);
    }
}

/* Takes the next 160 samples of a file, adding them to out. */
static int take_play(line_t *l, int *out)
{
    for (int i = 0; i < 160 && l->play_pos < l->play_len; i++) out[i] += l->play[l->play_pos++];
    return l->play_pos >= l->play_len;
}

static void scale(int *x, int volume, int muted)
{
    for (int i = 0; i < 160; i++) {
        int v = muted ? 0 : x[i] * volume / 50;
        x[i] = v > 32767 ? 32767 : v < -32768 ? -32768 : v;
    }
}

/* One 20 ms frame: what each line sends and receives, and what the speaker hears.
   A Conferenced line also sends what the other Conferenced lines received in this frame. */
static void media_frame(inst_t *p)
{
    int mix[160] = { 0 }, conf[160] = { 0 }, ringing = 0;
    p->mic_energy = 0;
    for (int line = 0; line < p->max_lines; line++) {
        line_t *l = &p->lines[line];
        if (l->state == CS_CONFERENCED && l->rtp_fd >= 0) for (int i = 0; i < 160 && i < l->rx_len; i++) conf[i] += l->rx[i];
    }
    for (int line = 0; line < p->max_lines; line++) {
        line_t *l = &p->lines[line];
        int in[160] = { 0 }, out[160] = { 0 }, ended = 0;
        if (l->state == CS_INBOUND) ringing = 1;
        if (connected(l) && l->rtp_fd >= 0) {
            int n = l->rx_len < 160 ? l->rx_len : 160;
            for (int i = 0; i < n; i++) in[i] = l->rx[i];
            memmove(l->rx, l->rx + n, (l->rx_len - n) * sizeof *l->rx);
            l->rx_len -= n;
            if (line == p->cur_line || l->state == CS_CONFERENCED) for (int i = 0; i < 160; i++) mix[i] += in[i];
            if (l->state != CS_REMOTEHELD && l->rtp_peer.sin_port && l->codec >= 0) {
                unsigned char pkt[12 + 160];
                if (l->play && !l->play_to_speaker) ended = take_play(l, out);
                scale(out, p->mic_vol, p->mic_mute);
                if (line == p->cur_line) p->mic_energy = level(out);
                if (l->state == CS_CONFERENCED) for (int i = 0; i < 160; i++) out[i] += conf[i] - in[i];
                pkt[0] = 0x80;
                pkt[1] = CODECS[l->codec].pt;
                pkt[2] = l->seq >> 8; pkt[3] = l->seq++;
                for (int i = 0; i < 4; i++) { pkt[4 + i] = l->ts >> (24 - 8 * i); pkt[8 + i] = l->ssrc >> (24 - 8 * i); }
                l->ts += 160;
                for (int i = 0; i < 160; i++) pkt[12 + i] = CODECS[l->codec].pt == 0 ? ulaw_encode(out[i]) : alaw_encode(out[i]);
                if (sendto(l->rtp_fd, pkt, sizeof pkt, 0, (struct sockaddr *)&l->rtp_peer, sizeof l->rtp_peer) < 0) {}
            }
        }
        if (l->rec) {
            short s16[160];
            for (int i = 0; i < 160; i++) s16[i] = in[i];
            l->rec_samples += fwrite(s16, 2, 160, l->rec);
        }
        if (l->play && l->play_to_speaker) ended = take_play(l, mix);
        if (ended) stop_play(p, line);
    }
    if (ringing && p->play_ringtone && !p->ring) {
        const char *why;
        p->ring = read_wav(p->ringtone, &p->ring_len, &why);
        p->ring_pos = 0;
    }
    if (!ringing && p->ring) { free(p->ring); p->ring = NULL; }
    if (ringing && p->play_ringtone && p->ring)
        for (int i = 0; i < 160; i++) { mix[i] += p->ring[p->ring_pos++]; if (p->ring_pos >= p->ring_len) p->ring_pos = 0; }
    scale(mix, p->spk_vol, p->spk_mute);
    p->spk_energy = level(mix);
}

static void media_tick(inst_t *p, double now)
{
    if (now - p->next_frame > 1) p->next_frame = now;
    while (now >= p->next_frame) {
        media_frame(p);
        p->next_frame += 0.02;
    }
}

static int start_play(inst_t *p, const char *file, int line, int fallback)
{
    const char *why;
    int count = 0;
    if (!p) return E_POINTER;
    if (check_line(p, line)) return E_INVALIDARG;
    pthread_mutex_lock(&p->lock);
    short *samples = read_wav(file, &count, &why);
    if (!samples && fallback && !strcmp(why, "can't be opened")) samples = read_wav(p->ringtone, &count, &why);
    if (!samples) {
        pthread_mutex_unlock(&p->lock);
        return fail(p, E_FAIL, "'%s' %s", file ? file : "", why);
    }
    line_t *l = &p->lines[line];
    free(l->play);
    l->play = samples;
    l->play_len = count;
    l->play_pos = 0;
    l->play_to_speaker = !connected(l);
    pthread_mutex_unlock(&p->lock);
    return S_OK;
}

int SIPSDK_StartPlaying(inst_t *p, const char *file) { return start_play(p, file, p ? p->cur_line : 0, 1); }
int SIPSDK_StartPlayingAtLine(inst_t *p, const char *file, int line) { return start_play(p, file, line, 0); }

int SIPSDK_StopPlayingAtLine(inst_t *p, int line)
{
    if (!p) return E_POINTER;
    if (check_line(p, line)) return E_INVALIDARG;
    LOCKED(p, stop_play(p, line));
    return S_OK;
}

int SIPSDK_StopPlaying(inst_t *p) { return SIPSDK_StopPlayingAtLine(p, p ? p->cur_line : 0); }

int SIPSDK_IsPlaying(inst_t *p, int *playing) { LOCKED(p, if (playing) *playing = p->lines[p->cur_line].play != NULL); return S_OK; }

int SIPSDK_StartRecording(inst_t *p, const char *file)
{
    if (!p) return E_POINTER;
    FILE *f = fopen(file ? file : "", "wb");
    if (!f) return fail(p, E_FAIL, "Can't write %s: %s", file ? file : "", strerror(errno));
    pthread_mutex_lock(&p->lock);
    line_t *l = &p->lines[p->cur_line];
    close_recording(l);
    l->rec = f;
    l->rec_samples = 0;
    wav_header(f, 0);
    pthread_mutex_unlock(&p->lock);
    return S_OK;
}

int SIPSDK_StopRecording(inst_t *p)
{
    if (!p) return E_POINTER;
    pthread_mutex_lock(&p->lock);
    if (p->lines[p->cur_line].rec) close_recording(&p->lines[p->cur_line]);
    else for (int i = 0; i < p->max_lines; i++) close_recording(&p->lines[i]);
    pthread_mutex_unlock(&p->lock);
    return S_OK;
}

int SIPSDK_GetSpeakerEnergy(inst_t *p, double *v) { LOCKED(p, if (v) *v = p->spk_energy); return S_OK; }
int SIPSDK_GetMicrophoneEnergy(inst_t *p, double *v) { LOCKED(p, if (v) *v = p->mic_energy); return S_OK; }
