/* Stand-in for bass_fx.dll (BASS_FX 2.3), written for BassLib2's tests and example. It keeps the
   state that the calls set and read back, and computes tempo, reverse-position and BPM values from
   the channels that the bass.dll stand-in decoded. It applies no effect to audio. */
#include <math.h>
#include <stdlib.h>
#include <string.h>
#include "bass_stub.h"

/* The error codes of BassFX.vb. */
enum { FX_OK, FX_MALLOC, FX_FREED, FX_BPMINUSE, FX_BPMX2, FX_HANDLE, FX_FREQ, FX_NODECODE, FX_FORMAT, FX_STEREO, FX_MODLEN };
enum { SOURCE, TEMPO, REVERSE };
#define BPM_MULT2 2
#define NFX 16
/* The byte size of each effect's parameter structure in BassFX.vb, by DSPFX value; 0: none. */
static const int par_size[NFX] = { 0, 0, 8, 8, 8, 24, 8, 12, 12, 16, 0, 20, 24, 16, 24, 12 };

typedef void (*bpm_proc)(int, float);

/* What this stand-in holds for a handle: a decoding channel of bass, or a tempo or reverse
   channel made here over one (src). */
struct rec {
    int handle, kind, src;
    float tempo, pitch;
    int rate;
    unsigned dsp;                 /* bit fx: effect fx is set */
    unsigned char par[NFX][24];
    float bpm;
    int has_bpm, x2, has_cb;
    struct rec *next;
};
static struct rec *recs;
static int err;

#define FAIL(code, value) return (err = (code), (value))
#define OK(value) return (err = FX_OK, (value))

static struct rec *find(int handle)
{
    for (struct rec *r = recs; r; r = r->next)
        if (r->handle == handle) return r;
    return NULL;
}

static struct rec *add(int handle, int kind, int src)
{
    struct rec *r = calloc(1, sizeof *r);
    r->handle = handle;
    r->kind = kind;
    r->src = src;
    r->next = recs;
    return recs = r;
}

static void drop(struct rec *r)
{
    struct rec **p = &recs;
    while (*p != r) p = &(*p)->next;
    *p = r->next;
    free(r);
}

/* The record of any known handle, made for a channel of bass on first use; NULL when unknown. */
static struct rec *known(int handle)
{
    struct rec *r = find(handle);
    return r || !stub_chan_get(handle) ? r : add(handle, SOURCE, handle);
}

static struct rec *of_kind(int handle, int kind)
{
    struct rec *r = find(handle);
    return r && r->kind == kind ? r : NULL;
}

/* The channel of bass that handle names; NULL with NODECODE for a tempo or reverse handle, and
   with HANDLE for an unknown one. */
static const struct stub_chan *decoding(int handle)
{
    const struct stub_chan *c = stub_chan_get(handle);
    err = c ? FX_OK : known(handle) ? FX_NODECODE : FX_HANDLE;
    return c;
}

static struct rec *made_over(int src, int kind)
{
    for (struct rec *r = recs; r; r = r->next)
        if (r->kind == kind && r->src == src) return r;
    return NULL;
}

static struct rec *with_bpm(int handle)
{
    struct rec *r = find(handle);
    return r && r->has_bpm ? r : NULL;
}

int BASS_FX_GetVersion(void) { OK(0x30002); }

int BASS_FX_ErrorGetCode(void) { return err; }

void BASS_FX_Free(void)
{
    while (recs) drop(recs);
    err = FX_OK;
}

/* DSP */

int BASS_FX_DSP_Set(int handle, int fx, int priority)
{
    struct rec *r = known(handle);
    if (!r || fx < 0 || fx >= NFX) FAIL(FX_HANDLE, 0);
    r->dsp |= 1u << fx;
    OK(1);
}

/* The record of handle when effect fx is set on it. */
static struct rec *with_fx(int handle, int fx)
{
    struct rec *r = known(handle);
    return r && fx >= 0 && fx < NFX && r->dsp >> fx & 1 ? r : NULL;
}

static struct rec *with_par(int handle, int fx)
{
    struct rec *r = with_fx(handle, fx);
    return r && par_size[fx] ? r : NULL;
}

int BASS_FX_DSP_SetParameters(int handle, int fx, const void *par)
{
    struct rec *r = with_par(handle, fx);
    if (!r) FAIL(FX_HANDLE, 0);
    memcpy(r->par[fx], par, par_size[fx]);
    OK(1);
}

int BASS_FX_DSP_GetParameters(int handle, int fx, void *par)
{
    struct rec *r = with_par(handle, fx);
    if (!r) FAIL(FX_HANDLE, 0);
    memcpy(par, r->par[fx], par_size[fx]);
    OK(1);
}

int BASS_FX_DSP_Reset(int handle, int fx)
{
    struct rec *r = with_fx(handle, fx);
    if (!r) FAIL(FX_HANDLE, 0);
    OK(1);
}

int BASS_FX_DSP_Remove(int handle, int fx)
{
    struct rec *r = with_fx(handle, fx);
    if (!r) FAIL(FX_HANDLE, 0);
    r->dsp &= ~(1u << fx);
    memset(r->par[fx], 0, sizeof r->par[fx]);
    OK(1);
}

/* Tempo */

int BASS_FX_TempoCreate(int chan, int flags)
{
    const struct stub_chan *c = decoding(chan);
    if (!c) return 0;
    struct rec *r = add(stub_handle_new(), TEMPO, chan);
    r->rate = c->rate;
    OK(r->handle);
}

int BASS_FX_TempoSet(int chan, float tempo, int samplerate, float pitch)
{
    struct rec *r = of_kind(chan, TEMPO);
    if (!r) FAIL(FX_HANDLE, 0);
    if (samplerate < 0) FAIL(FX_FREQ, 0);
    if (tempo != -100) r->tempo = tempo;
    if (samplerate) r->rate = samplerate;
    if (pitch != -100) r->pitch = pitch;
    OK(1);
}

int BASS_FX_TempoGet(int chan, float *tempo, int *samplerate, float *pitch)
{
    struct rec *r = of_kind(chan, TEMPO);
    if (!r) FAIL(FX_HANDLE, 0);
    *tempo = r->tempo;
    *samplerate = r->rate;
    *pitch = r->pitch;
    OK(1);
}

float BASS_FX_TempoGetApproxSeconds(int chan, float sec)
{
    struct rec *r = of_kind(chan, TEMPO);
    if (!r) FAIL(FX_HANDLE, -1);
    OK(sec * 100 / (100 + r->tempo) * stub_chan_get(r->src)->rate / r->rate);
}

float BASS_FX_TempoGetApproxPercents(int chan)
{
    struct rec *r = of_kind(chan, TEMPO);
    if (!r) FAIL(FX_HANDLE, -1);
    OK((100 + r->tempo) * r->rate / stub_chan_get(r->src)->rate);
}

int BASS_FX_TempoGetResampledHandle(int chan)
{
    struct rec *r = made_over(chan, TEMPO);
    if (!r) FAIL(FX_HANDLE, 0);
    OK(r->handle);
}

int BASS_FX_TempoStopAndFlush(int chan)
{
    if (!of_kind(chan, TEMPO)) FAIL(FX_HANDLE, 0);
    OK(1);
}

void BASS_FX_TempoFree(int chan)
{
    struct rec *r = of_kind(chan, TEMPO);
    err = r ? FX_OK : FX_HANDLE;
    if (r) drop(r);
}

/* Reverse */

int BASS_FX_ReverseCreate(int chan, float dec_block, int decode, int flags)
{
    if (!decoding(chan)) return 0;
    OK(add(stub_handle_new(), REVERSE, chan)->handle);
}

int BASS_FX_ReverseGetReversedHandle(int chan)
{
    struct rec *r = made_over(chan, REVERSE);
    if (!r) FAIL(FX_HANDLE, 0);
    OK(r->handle);
}

/* pos is the byte position in the source's data: low | high << 32. Past the data's end it fails
   with MODLEN, the code of BassFX.vb nearest to a length the position can't reach. */
int BASS_FX_ReverseSetPosition(int chan, int low, int high)
{
    struct rec *r = of_kind(chan, REVERSE);
    if (!r) FAIL(FX_HANDLE, 0);
    const struct stub_chan *c = stub_chan_get(r->src);
    long long pos = (unsigned)low | (long long)high << 32;
    if (pos < 0 || pos > (long long)c->frames * c->chans * 2) FAIL(FX_MODLEN, 0);
    OK(1);
}

void BASS_FX_ReverseFree(int chan)
{
    struct rec *r = of_kind(chan, REVERSE);
    err = r ? FX_OK : FX_HANDLE;
    if (r) drop(r);
}

/* BPM */

/* The tempo of frames [from, to) of c in beats per minute, between the low and the high word of
   minmax (0: 45 and 230): the strongest beat period in the autocorrelation of an energy-onset
   envelope in steps of about 1 ms. proc, when given, hears the percent done ten times. */
static float detect(const struct stub_chan *c, long from, long to, int minmax, int flags, bpm_proc proc, int chan)
{
    int lo = minmax & 0xffff ? minmax & 0xffff : 45, hi = minmax >> 16 & 0xffff ? minmax >> 16 & 0xffff : 230;
    long hop = c->rate >= 1000 ? c->rate / 1000 : 1, n = (to - from) / hop, i, k, lag, best;
    long l0 = 60.0 * c->rate / hi / hop, l1 = 60.0 * c->rate / lo / hop + 1;
    double *on = calloc(n + 1, sizeof *on), *ac = calloc(l1 + 2, sizeof *ac), prev = 0, top = 0;
    for (k = 1; k <= 10; k++) {
        for (i = n * (k - 1) / 10; i < n * k / 10; i++) {
            double e = 0;
            for (long j = (from + i * hop) * c->chans; j < (from + (i + 1) * hop) * c->chans; j++)
                e += (double)c->data[j] * c->data[j];
            on[i] = e > prev ? e - prev : 0;
            prev = e;
        }
        if (proc) proc(chan, 10.0f * k);
    }
    if (l0 < 1) l0 = 1;
    for (lag = l0 - 1; lag <= l1 + 1 && lag < n; lag++) {
        for (i = lag; i < n; i++) ac[lag] += on[i] * on[i - lag];
        ac[lag] /= n - lag;
    }
    /* A lag scores with its neighbours, so that a period between two steps counts whole. Its
       multiples score as high, so the shortest lag near the top score is the beat. */
#define SCORE(l) (ac[(l) - 1] + ac[l] + ac[(l) + 1])
    for (lag = l0; lag <= l1; lag++)
        if (SCORE(lag) > top) top = SCORE(lag);
    for (best = l0; best < l1; best++)
        if (SCORE(best) >= 0.9 * top && SCORE(best) >= SCORE(best + 1)) break;
    double w = SCORE(best), p = w > 0 ? best + (ac[best + 1] - ac[best - 1]) / w : best;
    float bpm = 60.0 * c->rate / (p * hop);
    free(on);
    free(ac);
    return flags & BPM_MULT2 && bpm < lo * 2 ? bpm * 2 : bpm;
}

float BASS_FX_BPM_DecodeGet(int chan, float start, float end, int minmax, int flags, bpm_proc proc)
{
    const struct stub_chan *c = decoding(chan);
    if (!c) return -1;
    long from = start * c->rate, to = end ? end * c->rate : c->frames;
    if (to > c->frames) to = c->frames;
    if (from < 0) from = 0;
    if (from > to) from = to;
    struct rec *r = known(chan);
    r->bpm = detect(c, from, to, minmax, flags, proc, chan);
    r->has_bpm = 1;
    r->x2 = 0;
    OK(r->bpm);
}

int BASS_FX_BPM_CallbackSet(int handle, bpm_proc proc, float period, int minmax, int flags)
{
    struct rec *r = known(handle);
    if (!r) FAIL(FX_HANDLE, 0);
    const struct stub_chan *c = stub_chan_get(r->src);
    long seg = period * c->rate, n, i;
    if (seg <= 0 || seg > c->frames) seg = c->frames;
    n = seg ? c->frames / seg : 1;
    for (i = 0; i < n; i++) {
        r->bpm = detect(c, i * seg, (i + 1) * seg, minmax, flags, NULL, handle);
        if (proc) proc(handle, r->bpm);
    }
    r->has_bpm = r->has_cb = 1;
    r->x2 = 0;
    OK(1);
}

int BASS_FX_BPM_CallbackReset(int handle)
{
    struct rec *r = find(handle);
    if (!r || !r->has_cb) FAIL(FX_HANDLE, 0);
    OK(1);
}

float BASS_FX_BPM_X2(int handle)
{
    struct rec *r = with_bpm(handle);
    if (!r) FAIL(FX_HANDLE, -1);
    if (r->x2) FAIL(FX_BPMX2, -1);
    r->x2 = 1;
    OK(r->bpm *= 2);
}

float BASS_FX_BPM_Frequency2BPM(int handle, int freq)
{
    struct rec *r = with_bpm(handle);
    if (!r) FAIL(FX_HANDLE, -1);
    if (freq <= 0) FAIL(FX_FREQ, -1);
    OK(r->bpm * freq / stub_chan_get(r->src)->rate);
}

int BASS_FX_BPM_2Frequency(int handle, float bpm)
{
    struct rec *r = with_bpm(handle);
    if (!r) FAIL(FX_HANDLE, 0);
    OK(lround((double)stub_chan_get(r->src)->rate * bpm / r->bpm));
}

float BASS_FX_BPM_Percents2BPM(int chan, float percent)
{
    struct rec *r = with_bpm(chan);
    if (!r) FAIL(FX_HANDLE, -1);
    OK(r->bpm * percent / 100);
}

float BASS_FX_BPM_2Percents(int chan, float bpm)
{
    struct rec *r = with_bpm(chan);
    if (!r) FAIL(FX_HANDLE, -1);
    OK(bpm / r->bpm * 100);
}

void BASS_FX_BPM_Free(int chan)
{
    struct rec *r = find(chan);
    err = r ? FX_OK : FX_HANDLE;
    if (r) r->has_bpm = r->has_cb = r->x2 = 0;
}
