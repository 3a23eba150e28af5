/*
 * STAND-IN for the GPIB driver library (Gpib-32.Dll), a device driver that isn't here.
 * A plain simulated bus: board 0 with one instrument at primary address 1. The instrument
 * answers "*IDN?" with its identity string and echoes whatever else is written to it.
 * Status (ibsta), error (iberr) and counts (ibcnt, ibcntl) are set as the driver sets them,
 * and copied into the variables registered with RegisterGpibGlobalsForThread.
 * Only the entry points the 008 wrapper's jobs call are exported; any other is missing.
 * 008's NationalInstruments.BRAROLIN.dll.config maps Gpib-32.Dll onto libgpibstub.so.
 */
#include <string.h>

#define ERR  (1 << 15)
#define TIMO (1 << 14)
#define END  (1 << 13)
#define CMPL (1 << 8)

#define EDVR 0
#define ENOL 2
#define EARG 4
#define EABO 6
#define ENEB 7

#define INSTRUMENT_PAD 1
#define MAX_UD 32
#define IDENTITY "SIMULATED,GPIB-INSTRUMENT,0,1.0\n"

static int sta, err, cnt;
static int *reg_sta, *reg_err, *reg_cnt, *reg_cntl;

struct device { int online, pad, tmo; char reply[1024]; int reply_len; };
static struct device devices[MAX_UD];

static int done(int status, int error, int count)
{
    sta = status; cnt = count;
    if (status & ERR) err = error;
    if (reg_sta) { *reg_sta = sta; *reg_err = err; *reg_cnt = cnt; *reg_cntl = cnt; }
    return sta;
}

static struct device *device_of(int ud)
{
    return (ud >= 0 && ud < MAX_UD && devices[ud].online) ? &devices[ud] : 0;
}

int RegisterGpibGlobalsForThread(int *status, int *error, int *count, int *countl)
{
    reg_sta = status; reg_err = error; reg_cnt = count; reg_cntl = countl;
    *status = sta; *error = err; *count = cnt; *countl = cnt;
    return 0;
}

int UnregisterGpibGlobalsForThread(void) { reg_sta = reg_err = reg_cnt = reg_cntl = 0; return 0; }
int ThreadIbsta(void) { return sta; }
int ThreadIberr(void) { return err; }
int ThreadIbcnt(void) { return cnt; }
int ThreadIbcntl(void) { return cnt; }

/* Opens a device: returns its unit descriptor, or -1 with ENEB/EARG. */
int ibdev(int board, int pad, int sad, int tmo, int eot, int eos)
{
    if (board != 0) { done(ERR | CMPL, ENEB, 0); return -1; }
    if (pad < 0 || pad > 30 || tmo < 0 || tmo > 17) { done(ERR | CMPL, EARG, 0); return -1; }
    for (int ud = 1; ud < MAX_UD; ud++)
        if (!devices[ud].online) {
            devices[ud].online = 1; devices[ud].pad = pad; devices[ud].tmo = tmo; devices[ud].reply_len = 0;
            done(CMPL, 0, 0);
            return ud;
        }
    done(ERR | CMPL, EDVR, 0);
    return -1;
}

int ibwrt(int ud, const char *buffer, int count)
{
    struct device *d = device_of(ud);
    if (!d) return done(ERR | CMPL, EDVR, 0);
    if (d->pad != INSTRUMENT_PAD) return done(ERR | CMPL, ENOL, 0);
    if (count >= 5 && strncmp(buffer, "*IDN?", 5) == 0) {
        d->reply_len = strlen(IDENTITY);
        memcpy(d->reply, IDENTITY, d->reply_len);
    } else {
        d->reply_len = count < (int)sizeof d->reply ? count : (int)sizeof d->reply;
        memcpy(d->reply, buffer, d->reply_len);
    }
    return done(CMPL, 0, count);
}

int ibrd(int ud, char *buffer, int count)
{
    struct device *d = device_of(ud);
    if (!d) return done(ERR | CMPL, EDVR, 0);
    if (d->pad != INSTRUMENT_PAD || d->reply_len == 0) return done(ERR | TIMO | CMPL, EABO, 0);
    int n = d->reply_len < count ? d->reply_len : count;
    memcpy(buffer, d->reply, n);
    if (n < count) buffer[n] = 0;
    memmove(d->reply, d->reply + n, d->reply_len - n);
    d->reply_len -= n;
    return done(d->reply_len == 0 ? END | CMPL : CMPL, 0, n);
}

/* Device clear: the instrument drops its pending reply. */
int ibclr(int ud)
{
    struct device *d = device_of(ud);
    if (!d) return done(ERR | CMPL, EDVR, 0);
    if (d->pad != INSTRUMENT_PAD) return done(ERR | CMPL, ENOL, 0);
    d->reply_len = 0;
    return done(CMPL, 0, 0);
}

/* Timeout code 0..17 (T10us..T1000s); the previous code is returned in iberr as the driver does. */
int ibtmo(int ud, int v)
{
    struct device *d = device_of(ud);
    if (!d) return done(ERR | CMPL, EDVR, 0);
    if (v < 0 || v > 17) return done(ERR | CMPL, EARG, 0);
    err = d->tmo;
    d->tmo = v;
    return done(CMPL, 0, 0);
}

/* ibonl(ud, 0) takes the device offline and frees its descriptor; ibonl(ud, 1) resets it. */
int ibonl(int ud, int v)
{
    struct device *d = device_of(ud);
    if (!d) return done(ERR | CMPL, EDVR, 0);
    d->reply_len = 0;
    if (!v) d->online = 0;
    return done(CMPL, 0, 0);
}
