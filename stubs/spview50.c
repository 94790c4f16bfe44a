/*
 * Stand-in for SPVIEW50.dll, the dynamometer library that src/SPVIEW50.vb declares.
 * Built by src/TestComms.vbproj as libSPVIEW50.so and mapped by src/App.config.
 * It keeps the tests (channels, samples, test info), computes power, and keeps the
 * record-control items and view options it is given. Graph drawing is a renderer:
 * SP_Init, SP_Refresh, SP_Render and SP_SetMode keep what they are handed and draw nothing.
 * The dyno behind the port is a device: a plain stand-in dyno, set by environment variables
 * (README), plays a run from a file, answers the serial number, the AT commands and the GPS
 * position. The recorder and the live values are this library's own work.
 */
#include <stdlib.h>
#include <string.h>
#include <stdint.h>
#include <stdio.h>
#include <ctype.h>
#include <time.h>

#define MAX_CHANNELS 256
#define MAX_ITEMS 256
#define MAX_TESTS 16
#define NAME_LEN 64
#define SAMPLE_TIME 0.02f
#define PI 3.14159265f

/* Positional codes of src/SPVIEW50.vb */
enum { CI_NAME = 7, CI_PEAK = 57 };
enum { TD_INERTIA1 = 10, TD_TESTSIZE = 72 };
enum { CD_ACCEL = 40, CD_RPM = 48, CD_POWER = 50 };

typedef struct {
    int used;
    float item[MAX_ITEMS];
    int peak_set;
    char name[NAME_LEN];
    float *data;
    int cap;
} channel_t;

typedef struct {
    int size;
    short order[MAX_CHANNELS];     /* the keys in the order SP_AddCh added them */
    int norder;
    float info[MAX_ITEMS];
    char info_str[NAME_LEN];
    channel_t ch[MAX_CHANNELS];
} test_t;

static test_t grd;                 /* test -1: the defaults for tests added later */
static test_t *tests[MAX_TESTS];   /* test 0 is the newest */
static int test_count;
static int test_sel;
static float rec_ctrl[MAX_ITEMS];
static float view_opt[4][MAX_ITEMS];
static char view_str[4][MAX_ITEMS][8];
static int mode, init_hwnd;
static short sel_key;
static char remote_host[NAME_LEN];
static int remote_port;

static test_t *get_test(int test)
{
    if (test == -1) return &grd;
    if (test < 0 || test >= test_count) return NULL;
    return tests[test];
}

static channel_t *get_ch(test_t *t, int key, int create)
{
    if (t == NULL || key < 0 || key >= MAX_CHANNELS) return NULL;
    if (!t->ch[key].used) {
        if (!create) return NULL;
        t->ch[key].used = 1;
    }
    return &t->ch[key];
}

static void copy_out(char *dst, const char *src)
{
    /* dst is the caller's buffer: it is filled up to its own length, never beyond */
    size_t n, m, i;
    if (dst == NULL) return;
    n = strlen(dst);
    m = strlen(src);
    for (i = 0; i < n; i++) dst[i] = (i < m) ? src[i] : ' ';
}

static int grow(channel_t *c, int pos)
{
    if (pos < c->cap) return 1;
    int cap = c->cap ? c->cap : 1024;
    while (cap <= pos) cap *= 2;
    float *d = realloc(c->data, sizeof(float) * cap);
    if (d == NULL) return 0;
    memset(d + c->cap, 0, sizeof(float) * (cap - c->cap));
    c->data = d;
    c->cap = cap;
    return 1;
}

static void free_test(test_t *t)
{
    int k;
    for (k = 0; k < MAX_CHANNELS; k++) free(t->ch[k].data);
    free(t);
}

int SP_Init(int hwnd) { init_hwnd = hwnd; return 1; }
int SP_Refresh(void) { return 1; }
int SP_SetMode(short m) { mode = m; return 1; }
int SP_GetMode(void) { return mode; }
int SP_SetSelKey(short key) { sel_key = key; return 1; }
int SP_GetSelKey(void) { return sel_key; }
int SP_GetTestSel(void) { return test_sel; }
int SP_SetTestSel(short test) { test_sel = test; return 1; }

int SP_Render(short view, int hdc, short test, int ox, int oy, int w, int h, int pos)
{
    (void)view; (void)hdc; (void)test; (void)ox; (void)oy; (void)w; (void)h; (void)pos;
    return 1;
}

int SP_SetXname(const unsigned char *units) { (void)units; return 1; }

int SP_SetViewOpt(short view, short item, float v, const char *str)
{
    if (view < 0 || view >= 4 || item < 0 || item >= MAX_ITEMS) return 0;
    view_opt[view][item] = v;
    if (str != NULL) {
        strncpy(view_str[view][item], str, sizeof view_str[0][0] - 1);
        view_str[view][item][sizeof view_str[0][0] - 1] = 0;
    }
    return 1;
}

float SP_GetViewOpt(short view, short item, char *str)
{
    if (view < 0 || view >= 4 || item < 0 || item >= MAX_ITEMS) return 0;
    copy_out(str, view_str[view][item]);
    return view_opt[view][item];
}

int SP_AddTest(int length)
{
    test_t *t = calloc(1, sizeof(test_t));
    int k;
    if (t == NULL) return -1;
    memcpy(t->info, grd.info, sizeof t->info);
    for (k = 0; k < MAX_CHANNELS; k++)
        if (grd.ch[k].used) {
            memcpy(t->ch[k].item, grd.ch[k].item, sizeof t->ch[k].item);
            memcpy(t->ch[k].name, grd.ch[k].name, NAME_LEN);
        }
    t->size = length > 0 ? length : 0;
    if (test_count == MAX_TESTS) free_test(tests[--test_count]);
    memmove(tests + 1, tests, sizeof(test_t *) * test_count);
    tests[0] = t;
    test_count++;
    return 0;
}

int SP_RemoveTest(short test)
{
    if (test < 0 || test >= test_count) return 0;
    free_test(tests[test]);
    memmove(tests + test, tests + test + 1, sizeof(test_t *) * (test_count - test - 1));
    test_count--;
    return 1;
}

int SP_GetTestCount(void) { return test_count; }

int SP_GetTestSize(short test)
{
    test_t *t = get_test(test);
    return t ? t->size : 0;
}

int SP_SetTestSize(short test, int size)
{
    test_t *t = get_test(test);
    if (t == NULL || size < 0) return 0;
    t->size = size;
    return 1;
}

float SP_GetTestInfo(short test, int item, char *str)
{
    test_t *t = get_test(test);
    if (t == NULL || item < 0 || item >= MAX_ITEMS) return 0;
    if (item == TD_TESTSIZE) return (float)t->size;
    copy_out(str, item == 0 ? t->info_str : "");
    return t->info[item];
}

int SP_SetTestInfo(short test, int item, float v, const char *str)
{
    test_t *t = get_test(test);
    if (t == NULL || item < 0 || item >= MAX_ITEMS) return 0;
    if (item == TD_TESTSIZE) return SP_SetTestSize(test, (int)v);
    t->info[item] = v;
    if (item == 0 && str != NULL) {
        strncpy(t->info_str, str, NAME_LEN - 1);
        t->info_str[NAME_LEN - 1] = 0;
    }
    return 1;
}

int SP_AddCh(short test, short key, const char *name, int color)
{
    test_t *t = get_test(test);
    channel_t *c = get_ch(t, key, 1);
    int i;
    if (c == NULL) return 0;
    for (i = 0; i < t->norder && t->order[i] != key; i++) ;
    if (i == t->norder) t->order[t->norder++] = key;
    if (name != NULL) {
        strncpy(c->name, name, NAME_LEN - 1);
        c->name[NAME_LEN - 1] = 0;
    }
    if (color != -1) c->item[54] = (float)color;
    return 1;
}

int SP_RemoveCh(short test, short key)
{
    test_t *t = get_test(test);
    channel_t *c = get_ch(t, key, 0);
    if (c == NULL) return 0;
    free(c->data);
    memset(c, 0, sizeof *c);
    return 1;
}

static float peak_of(test_t *t, channel_t *c)
{
    float p = 0;
    int i;
    for (i = 0; i < t->size && i < c->cap; i++)
        if (i == 0 || c->data[i] > p) p = c->data[i];
    return p;
}

float SP_GetCh(short test, short key, int item, char *str)
{
    test_t *t = get_test(test);
    channel_t *c = get_ch(t, key, 0);
    if (c == NULL || item < 0 || item >= MAX_ITEMS) return 0;
    if (item == CI_NAME) { copy_out(str, c->name); return 0; }
    if (item == CI_PEAK && !c->peak_set) return peak_of(t, c);
    return c->item[item];
}

/* The 4-argument form leaves str16 undefined: it is read only for the name, which the
 * caller passes as UTF-16 bytes without a terminator (at most NAME_LEN - 1 characters). */
int SP_SetCh(short test, short key, int item, float v, const unsigned char *str16)
{
    test_t *t = get_test(test);
    channel_t *c = get_ch(t, key, 1);
    if (c == NULL || item < 0 || item >= MAX_ITEMS) return 0;
    if (item == CI_NAME) {
        int i;
        for (i = 0; i < NAME_LEN - 1 && str16 && (str16[2 * i] || str16[2 * i + 1]); i++)
            c->name[i] = str16[2 * i + 1] ? '?' : (char)str16[2 * i];
        c->name[i] = 0;
        return 1;
    }
    if (item == CI_PEAK) c->peak_set = 1;
    c->item[item] = v;
    return 1;
}

int SP_SetDataMatrix(short test, int pos, short key, float v)
{
    test_t *t = get_test(test);
    channel_t *c = get_ch(t, key, 1);
    if (c == NULL || pos < 0 || !grow(c, pos)) return 0;
    c->data[pos] = v;
    c->peak_set = 0;
    return 1;
}

float SP_GetDataMatrix(short test, int pos, short key)
{
    test_t *t = get_test(test);
    channel_t *c = get_ch(t, key, 0);
    if (c == NULL || pos < 0 || pos >= c->cap) return 0;
    return c->data[pos];
}

float SP_GetDataMatrixF(short test, int pos, short key) { return SP_GetDataMatrix(test, pos, key); }

/* Power in W from the RPM channel and the test's moment of inertia (kg m2):
 * P = I * w * dw/dt with w = rpm * 2 pi / 60 and samples SAMPLE_TIME apart.
 * The accel channel gets dw/dt in rad/s2. */
int SP_HPcalculate(short test, short opt)
{
    test_t *t = get_test(test);
    channel_t *rpm;
    int i, n;
    (void)opt;
    if (t == NULL || t == &grd) return 0;
    rpm = get_ch(t, CD_RPM, 0);
    if (rpm == NULL) return 0;
    n = t->size;
    for (i = 0; i < n; i++) {
        int a = i > 0 ? i - 1 : i, b = i < n - 1 ? i + 1 : i;
        float w = SP_GetDataMatrix(test, i, CD_RPM) * 2 * PI / 60;
        float dw = b > a ? (SP_GetDataMatrix(test, b, CD_RPM) - SP_GetDataMatrix(test, a, CD_RPM)) * 2 * PI / 60 / ((b - a) * SAMPLE_TIME) : 0;
        SP_SetDataMatrix(test, i, CD_ACCEL, dw);
        SP_SetDataMatrix(test, i, CD_POWER, t->info[TD_INERTIA1] * w * dw);
    }
    return 1;
}

int SP_Process(short test, int pos)
{
    test_t *t = get_test(test);
    if (t == NULL) return 0;
    if (pos >= 0 && pos > t->size) t->size = pos;
    return 1;
}

/* ---- The recorder ---- */
enum { RC_RUNNING = 1, RC_AUTOSTART = 11, RC_STATUS = 13, RC_START_CHAN = 124, RC_START_ZV = 125,
       RC_MANUAL = 127, TD_COUNT = 64, CD_CUSTOM15 = 239, CD_BATTERY = 74 };
enum { WM_START = 5, WM_START_PAUSE = 8, WM_RECORD = 9, WM_END_NOW = 11 };

static float live[MAX_CHANNELS];   /* the last sample's values, by channel key */
static int frame;                  /* the frame counter of the last sample */

static void set_status(float v)
{
    if (v == WM_RECORD && rec_ctrl[RC_MANUAL] == 1) v = WM_END_NOW;   /* manual stop */
    rec_ctrl[RC_STATUS] = v;
    if (v != WM_START_PAUSE && v != WM_RECORD) rec_ctrl[RC_RUNNING] = 0;
}

static void record(void)
{
    test_t *t = test_count ? tests[0] : NULL;
    int status = (int)rec_ctrl[RC_STATUS], pos;
    if (t == NULL) return;
    if (status == WM_START && rec_ctrl[RC_AUTOSTART] != 0) {
        int idx = (int)rec_ctrl[RC_START_CHAN];
        int key = idx >= 0 && idx < t->norder ? t->order[idx] : CD_RPM;
        if (live[key] <= rec_ctrl[RC_START_ZV]) return;
        set_status(status = WM_START_PAUSE);
        t->info[TD_COUNT] = 0;
    }
    if (status != WM_START_PAUSE && status != WM_RECORD) return;
    /* Each frame that arrives is the next sample; lost frames leave a gap in the frame
     * counter (custom15), which the program's RepairTest fills. */
    pos = (int)t->info[TD_COUNT];
    SP_SetDataMatrix(0, pos, CD_RPM, live[CD_RPM]);
    SP_SetDataMatrix(0, pos, CD_POWER, live[CD_POWER]);
    SP_SetDataMatrix(0, pos, CD_ACCEL, live[CD_ACCEL]);
    SP_SetDataMatrix(0, pos++, CD_CUSTOM15, (float)frame);
    t->info[TD_COUNT] = pos;
    if (pos > t->size) t->size = pos;
}

float SP_GetRecCtrl(short item);

int SP_SetRecCtrl(short item, float v)
{
    if (item < 0 || item >= MAX_ITEMS) return 0;
    SP_GetRecCtrl(0);   /* samples due so far are taken first */
    if (item == RC_STATUS) set_status(v);
    else rec_ctrl[item] = v;
    return 1;
}

/* ---- The stand-in dyno and the port ---- */
static int port_open, raw_mode, playing, run_len, run_pos;
static float *run_rpm, *run_volts;   /* the run file; a negative rpm is a lost frame */
static double next_sample;           /* when the dyno sends its next sample, in seconds */
static char raw_in[4096], strings[8][128];
static int raw_len, raw_pos, nstrings;

static double now(void)
{
    struct timespec ts;
    clock_gettime(CLOCK_MONOTONIC, &ts);
    return ts.tv_sec + ts.tv_nsec / 1e9;
}

static const char *setting(const char *name, const char *dflt)
{
    const char *v = getenv(name);
    return v && *v ? v : dflt;
}

static void load_run(void)
{
    FILE *f = fopen(setting("SPVIEW50_RUN", ""), "r");
    char line[128];
    run_len = 0;
    if (f == NULL) return;
    while (fgets(line, sizeof line, f)) {
        float rpm, volts = (float)atof(setting("SPVIEW50_VOLTS", "3.9"));
        char *p = line;
        while (isspace((unsigned char)*p)) p++;
        if (*p == '#' || *p == 0) continue;
        if (strncmp(p, "lost", 4) == 0) rpm = -1;
        else if (sscanf(p, "%f;%f", &rpm, &volts) < 1) continue;
        run_rpm = realloc(run_rpm, sizeof(float) * (run_len + 1));
        run_volts = realloc(run_volts, sizeof(float) * (run_len + 1));
        run_rpm[run_len] = rpm;
        run_volts[run_len++] = volts;
    }
    fclose(f);
}

/* One sample of the dyno: the run while it plays, else idle at 0 rpm. */
static void sample(void)
{
    float rpm = 0, volts = (float)atof(setting("SPVIEW50_VOLTS", "3.9"));
    float w0 = live[CD_RPM] * 2 * PI / 60, w, dw;
    frame = (frame + 1) % 256;
    if (playing && run_pos < run_len) {
        rpm = run_rpm[run_pos];
        volts = run_volts[run_pos++];
        if (rpm < 0) return;   /* lost on the way */
    } else playing = 0;
    w = rpm * 2 * PI / 60;
    dw = (w - w0) / SAMPLE_TIME;
    live[CD_RPM] = rpm;
    live[CD_ACCEL] = dw;
    live[CD_POWER] = grd.info[TD_INERTIA1] * w * dw;
    live[CD_BATTERY] = volts;
    record();
}

/* The samples that are due by now; after a long pause, at most a minute of them. */
static void pump(void)
{
    double t = now();
    if (!port_open) return;
    if (next_sample < t - 60) next_sample = t - 60;
    while (next_sample <= t) {
        sample();
        next_sample += SAMPLE_TIME;
    }
}

float SP_GetRecCtrl(short item)
{
    pump();
    if (item < 0 || item >= MAX_ITEMS) return 0;
    return rec_ctrl[item];
}

static void reply_raw(const char *txt)
{
    size_t n = strlen(txt);
    if (raw_len + n + 2 > sizeof raw_in) return;
    memcpy(raw_in + raw_len, txt, n);
    memcpy(raw_in + raw_len + n, "\r\n", 2);
    raw_len += n + 2;
}

static void reply_string(const char *txt)
{
    if (nstrings == 8) return;
    strncpy(strings[nstrings], txt, sizeof strings[0] - 1);
    strings[nstrings++][sizeof strings[0] - 1] = 0;
}

int SP_SetRemoteHost(const char *host, int port)
{
    if (host != NULL) {
        strncpy(remote_host, host, NAME_LEN - 1);
        remote_host[NAME_LEN - 1] = 0;
    }
    remote_port = port;
    return 1;
}

/* Whatever port is opened (COM number, 1000 simulation, 1002 cable, 1003 Bluetooth), the
 * stand-in dyno answers on it. */
int SP_PortOpen(short port)
{
    (void)port;
    if (!port_open) next_sample = now();
    port_open = 1;
    return 1;
}

int SP_PortClose(void)
{
    port_open = raw_mode = playing = 0;
    raw_len = raw_pos = nstrings = 0;
    memset(live, 0, sizeof live);
    return 1;
}

int SP_PortGetStatus(void) { return port_open ? 2 : 0; }

int SP_PortSetMode(short m)
{
    int old = raw_mode;
    pump();
    if (m >= 0) raw_mode = m;
    return old;
}

/* The dyno's commands: "R" plays the run, "S" or " " stops it, "N" asks the serial number;
 * the Bluetooth adapter answers the AT commands. */
int SP_PortOutput(const char *txt, short len)
{
    char cmd[128], buf[160];
    if (!port_open) return -1;
    pump();
    snprintf(cmd, sizeof cmd, "%.*s", len, txt ? txt : "");
    if (strncmp(cmd, "AT", 2) == 0) {
        if (strncmp(cmd, "AT+CON", 6) == 0 || strncmp(cmd, "AT+CAN", 6) == 0) {
            SP_SetRemoteHost(cmd + 6, remote_port);
            snprintf(buf, sizeof buf, "OK+CONN:%s", remote_host);
        } else if (strncmp(cmd, "AT+ROLE", 7) == 0) snprintf(buf, sizeof buf, "OK+Set:%s", cmd + 7);
        else snprintf(buf, sizeof buf, "OK+CONN:%s", remote_host);
        reply_raw(buf);
    } else if (strcmp(cmd, "R") == 0) {
        load_run();
        run_pos = 0;
        playing = 1;
    } else if (strcmp(cmd, "S") == 0 || strcmp(cmd, " ") == 0) playing = 0;
    else if (strcmp(cmd, "N") == 0) {
        snprintf(buf, sizeof buf, "%%SN:%s, %s", setting("SPVIEW50_SERIAL", "0001"), "SPX");
        reply_string(buf);
    }
    return len;
}

int SP_PortInput(void)
{
    if (raw_pos >= raw_len) { raw_len = raw_pos = 0; return -1; }
    return (unsigned char)raw_in[raw_pos++];
}

/* The next string the dyno sent; with none, the buffer is left blank. */
int SP_GetCommsString(char *dst)
{
    pump();
    if (nstrings == 0) { copy_out(dst, ""); return 0; }
    copy_out(dst, strings[0]);
    memmove(strings, strings + 1, sizeof strings[0] * --nstrings);
    return 1;
}

/* The Bluetooth dynos in reach, from SPVIEW50_DYNOS: entries "name...description-address"
 * separated by "|"; each is given with a "|" after it. */
int SP_EnumIPs(int options, char *dst)
{
    char list[1024];
    (void)options;
    snprintf(list, sizeof list, "%s|", setting("SPVIEW50_DYNOS", ""));
    copy_out(dst, strcmp(list, "|") ? list : "");
    return 1;
}

/* The serial ports, from SPVIEW50_PORTS: "COMn=device name" entries separated by ";"; given as
 * "COMn;" each, only those whose device name holds the filter when one is given. */
int SP_EnumFilter(int options, char *dst, const char *filter)
{
    char ports[1024], list[1024] = "", *entry, *save = NULL;
    (void)options;
    snprintf(ports, sizeof ports, "%s", setting("SPVIEW50_PORTS", ""));
    for (entry = strtok_r(ports, ";", &save); entry; entry = strtok_r(NULL, ";", &save)) {
        char *device = strchr(entry, '=');
        if (device) *device++ = 0;
        if (filter && *filter && (device == NULL || strstr(device, filter) == NULL)) continue;
        strncat(list, entry, sizeof list - strlen(list) - 2);
        strcat(list, ";");
    }
    copy_out(dst, list);
    return 1;
}

float SP_GetChValue(short key, short *raw)
{
    float v;
    pump();
    v = key >= 0 && key < MAX_CHANNELS ? live[key] : 0;
    if (raw) *raw = (short)v;
    return v;
}

/* Nonzero while samples arrive. */
short SP_GetChTimeout(short key)
{
    (void)key;
    pump();
    return port_open ? 1 : 0;
}

int SP_GetPosition(float *lon, float *lat)
{
    if (sscanf(setting("SPVIEW50_GPS", "0;0"), "%f;%f", lon, lat) != 2) *lon = *lat = 0;
    return 1;
}
