/* Stand-in for bass.dll (BASS 2.3), written for BassLib2's tests and example. It has the one call
   that BassLib2 declares: it decodes a RIFF/WAVE file of 16-bit PCM, mono or stereo, into a
   channel held in memory. It plays nothing. Samples are taken as they lie in the file, so the
   host must be little-endian. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include "bass_stub.h"

struct entry { int handle; struct stub_chan chan; struct entry *next; };
static struct entry *channels;
static int last_handle;

int stub_handle_new(void) { return ++last_handle; }

const struct stub_chan *stub_chan_get(int handle)
{
    for (struct entry *e = channels; e; e = e->next)
        if (e->handle == handle) return &e->chan;
    return NULL;
}

static unsigned le(const unsigned char *p, int n)
{
    unsigned v = 0;
    while (n--) v = v << 8 | p[n];
    return v;
}

/* Returns the new channel's handle, 0 when file is not such a WAV file. offset, length and flags
   are ignored. */
int BASS_StreamCreateFile(int mem, const char *file, int offset, int length, int flags)
{
    unsigned char h[8], fmt[16];
    unsigned chans = 0;
    int pcm16 = 0;
    FILE *f;
    if (mem || !file || !(f = fopen(file, "rb"))) return 0;
    if (fread(h, 1, 8, f) != 8 || memcmp(h, "RIFF", 4) || fread(h, 1, 4, f) != 4 || memcmp(h, "WAVE", 4))
        goto fail;
    while (fread(h, 1, 8, f) == 8) {
        unsigned size = le(h + 4, 4);
        if (!memcmp(h, "fmt ", 4) && size >= 16) {
            if (fread(fmt, 1, 16, f) != 16) goto fail;
            chans = le(fmt + 2, 2);
            pcm16 = le(fmt, 2) == 1 && (chans == 1 || chans == 2) && le(fmt + 14, 2) == 16;
            if (!pcm16 || fseek(f, size - 16 + (size & 1), SEEK_CUR)) goto fail;
        } else if (!memcmp(h, "data", 4) && pcm16) {
            struct entry *e = calloc(1, sizeof *e);
            e->chan.rate = le(fmt + 4, 4);
            e->chan.chans = chans;
            e->chan.data = malloc(size + 1);
            e->chan.frames = fread(e->chan.data, 1, size, f) / (2 * chans);
            e->handle = stub_handle_new();
            e->next = channels;
            channels = e;
            fclose(f);
            return e->handle;
        } else if (fseek(f, size + (size & 1), SEEK_CUR)) goto fail;
    }
fail:
    fclose(f);
    return 0;
}
