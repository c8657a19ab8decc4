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

typedef struct {
    int state;
    char remote[MAXSTR];
    int code;
    char text[SMALL];
    int codec; /* index into CODECS, -1 when no call */
} line_t;

static const struct { const char *name; int pt; } CODECS[] = { { "PCMU", 0 }, { "PCMA", 8 } };
#define NCODECS 2

typedef struct instance {
    pthread_mutex_t lock;
    char last_error[MAXSTR];
    account_t *accounts;
    int naccounts, active;
    line_t *lines;
    int max_lines, cur_line;
    int udp_port, tcp_port, reg_expiration, nat_keepalive, rtp_port_start;
    char forward_uri[MAXSTR], ringtone[MAXSTR], accept_language[SMALL];
    int dnd, play_ringtone, agc, aec, noise_reduction, echo_tail;
    int spk_vol, mic_vol, spk_mute, mic_mute, log_enabled;
    int out_dev, in_dev;
    int codec_order[NCODECS], codec_sel[NCODECS];
    int reg_code;
    char reg_text[SMALL];
    char stun_server[SMALL], turn_server[SMALL], turn_user[SMALL], turn_password[SMALL];
    int stun_port, turn_port, stun_enabled;
    void *cb[EV_COUNT];
    /* network */
    int initialized, stop;
    pthread_t thread;
    int udp_fd, tcp_fd, wake[2];
    event_t *ev_head, *ev_tail;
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

static void fire_all(inst_t *p, event_t *e)
{
    while (e) {
        event_t *n = e->next;
        fire(p, e);
        free(e->s1); free(e->s2); free(e->s3); free(e);
        e = n;
    }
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
    X(MicrophoneMuted, mic_mute) X(LogEnabled, log_enabled) X(OutDevice, out_dev) X(InDevice, in_dev)
#define STR_SETTINGS(X) X(ForwardURI, forward_uri) X(RingtoneFile, ringtone) X(AcceptLanguage, accept_language)
#define ACC_SETTINGS(X) X(UserID, user) X(LoginID, login) X(Password, password) X(DisplayName, display) \
    X(Realm, realm) X(RegistrationProxy, regproxy) X(OutboundProxy, outproxy) X(Identity, identity)

/* ---------- instance ---------- */

static void free_lines(inst_t *p)
{
    free(p->lines);
    p->lines = calloc(p->max_lines, sizeof(line_t));
    for (int i = 0; i < p->max_lines; i++) { p->lines[i].state = CS_FREE; p->lines[i].codec = -1; }
    p->cur_line = 0;
}

void *SIPSDK_Create(void *window)
{
    (void)window;
    inst_t *p = calloc(1, sizeof *p);
    pthread_mutex_init(&p->lock, NULL);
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
    for (event_t *e = take_events(p), *n; e; e = n) { n = e->next; free(e->s1); free(e->s2); free(e->s3); free(e); }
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

int SIPSDK_GetCallState(inst_t *p, int line, int *state)
{
    if (!p) return E_POINTER;
    if (check_line(p, line)) return E_INVALIDARG;
    LOCKED(p, if (state) *state = p->lines[line].state);
    return S_OK;
}

int SIPSDK_GetRemoteURI(inst_t *p, int line, char *out)
{
    if (!p) return E_POINTER;
    if (check_line(p, line)) return E_INVALIDARG;
    LOCKED(p, out_str(out, p->lines[line].remote));
    return S_OK;
}

int SIPSDK_GetLineResponseCode(inst_t *p, int line, int *code)
{
    if (!p) return E_POINTER;
    if (check_line(p, line)) return E_INVALIDARG;
    LOCKED(p, if (code) *code = p->lines[line].code);
    return S_OK;
}

int SIPSDK_GetLineResponseText(inst_t *p, int line, char *out)
{
    if (!p) return E_POINTER;
    if (check_line(p, line)) return E_INVALIDARG;
    LOCKED(p, out_str(out, p->lines[line].text));
    return S_OK;
}

int SIPSDK_GetNegotiatedCodecName(inst_t *p, int line, char *out)
{
    if (!p) return E_POINTER;
    if (check_line(p, line)) return E_INVALIDARG;
    LOCKED(p, out_str(out, p->lines[line].codec >= 0 ? CODECS[p->lines[line].codec].name : ""));
    return S_OK;
}

int SIPSDK_GetNegotiatedPayloadType(inst_t *p, int line, int *pt)
{
    if (!p) return E_POINTER;
    if (check_line(p, line)) return E_INVALIDARG;
    LOCKED(p, if (pt) *pt = p->lines[line].codec >= 0 ? CODECS[p->lines[line].codec].pt : -1);
    return S_OK;
}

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

/* ---------- engine thread ---------- */

static void *engine_thread(void *arg)
{
    inst_t *p = arg;
    for (;;) {
        struct pollfd fds[1] = { { p->wake[0], POLLIN, 0 } };
        poll(fds, 1, 20);
        if (fds[0].revents & POLLIN) { char buf[64]; if (read(p->wake[0], buf, sizeof buf) < 0) {} }
        pthread_mutex_lock(&p->lock);
        int stop = p->stop;
        event_t *ev = take_events(p);
        pthread_mutex_unlock(&p->lock);
        fire_all(p, ev);
        if (stop) break;
    }
    return NULL;
}

static int bind_socket(int type, const char *ip, int port)
{
    struct sockaddr_in a = { .sin_family = AF_INET, .sin_port = htons(port) };
    int one = 1, fd = socket(AF_INET, type, 0);
    if (fd < 0) return -1;
    if (ip && *ip && inet_pton(AF_INET, ip, &a.sin_addr) != 1) { close(fd); errno = EINVAL; return -1; }
    setsockopt(fd, SOL_SOCKET, SO_REUSEADDR, &one, sizeof one);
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
    pthread_mutex_lock(&p->lock);
    if (p->udp_fd >= 0) close(p->udp_fd);
    if (p->tcp_fd >= 0) close(p->tcp_fd);
    close(p->wake[0]);
    close(p->wake[1]);
    p->udp_fd = p->tcp_fd = p->wake[0] = p->wake[1] = -1;
    p->initialized = 0;
    free_lines(p);
    pthread_mutex_unlock(&p->lock);
    return S_OK;
}

/* ---------- keep-alive, STUN and TURN ---------- */

int SIPSDK_EnableKeepAlive(inst_t *p, int seconds)
{
    if (!p) return E_POINTER;
    if (seconds <= 0) return fail(p, E_INVALIDARG, "The keep-alive interval must be positive");
    LOCKED(p, p->nat_keepalive = seconds);
    return S_OK;
}

int SIPSDK_DisableKeepAlive(inst_t *p) { LOCKED(p, p->nat_keepalive = 0); return S_OK; }

int SIPSDK_EnableSTUN(inst_t *p, const char *server, int port)
{
    if (!p) return E_POINTER;
    if (!server || !*server || port <= 0 || port > 65535) return fail(p, E_INVALIDARG, "A STUN server and port are needed");
    LOCKED(p, copystr(p->stun_server, server, sizeof p->stun_server); p->stun_port = port; p->stun_enabled = 1);
    return S_OK;
}

int SIPSDK_DisableSTUN(inst_t *p) { LOCKED(p, p->stun_enabled = 0); return S_OK; }

int SIPSDK_EnableTURN(inst_t *p, const char *server, int port, const char *user, const char *password)
{
    if (!p) return E_POINTER;
    if (!server || !*server || port <= 0 || port > 65535) return fail(p, E_INVALIDARG, "A TURN server and port are needed");
    LOCKED(p, copystr(p->turn_server, server, sizeof p->turn_server); p->turn_port = port;
           copystr(p->turn_user, user, sizeof p->turn_user); copystr(p->turn_password, password, sizeof p->turn_password));
    return S_OK;
}

int SIPSDK_DisableTURN(inst_t *p) { LOCKED(p, p->turn_server[0] = 0); return S_OK; }

/* ---------- entry points that later parts of the engine bring ---------- */

#define NOT_YET(decl) int decl { if (!p) return E_POINTER; return fail(p, E_FAIL, "Not available in this engine stand-in yet"); }
NOT_YET(SIPSDK_Register(inst_t *p))
NOT_YET(SIPSDK_UnRegister(inst_t *p))
NOT_YET(SIPSDK_Connect(inst_t *p, const char *uri))
NOT_YET(SIPSDK_Disconnect(inst_t *p))
NOT_YET(SIPSDK_AcceptCall(inst_t *p))
NOT_YET(SIPSDK_TransferCall(inst_t *p, const char *uri))
NOT_YET(SIPSDK_RedirectCall(inst_t *p, int line))
NOT_YET(SIPSDK_Hold(inst_t *p))
NOT_YET(SIPSDK_Unhold(inst_t *p))
NOT_YET(SIPSDK_SendDTMF(inst_t *p, const char *digit))
NOT_YET(SIPSDK_ConferenceJoin(inst_t *p))
NOT_YET(SIPSDK_ConferenceRemove(inst_t *p))
NOT_YET(SIPSDK_PostPagerMessage(inst_t *p, const char *uri, const char *text, const char *subject))
NOT_YET(SIPSDK_SendPagerMessage(inst_t *p, const char *uri, const char *text, const char *subject, char *out))
NOT_YET(SIPSDK_StartPlaying(inst_t *p, const char *file))
NOT_YET(SIPSDK_StartPlayingAtLine(inst_t *p, const char *file, int line))
NOT_YET(SIPSDK_StopPlaying(inst_t *p))
NOT_YET(SIPSDK_StopPlayingAtLine(inst_t *p, int line))
NOT_YET(SIPSDK_StartRecording(inst_t *p, const char *file))
NOT_YET(SIPSDK_StopRecording(inst_t *p))

int SIPSDK_IsPlaying(inst_t *p, int *playing) { if (!p) return E_POINTER; if (playing) *playing = 0; return S_OK; }
int SIPSDK_GetSpeakerEnergy(inst_t *p, double *v) { if (!p) return E_POINTER; if (v) *v = 0; return S_OK; }
int SIPSDK_GetMicrophoneEnergy(inst_t *p, double *v) { if (!p) return E_POINTER; if (v) *v = 0; return S_OK; }
