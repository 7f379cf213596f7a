/* Stand-in for bassenc.dll (BASSenc 2.3), written for BassLib2's tests and example. It runs the
   command line through /bin/sh and writes to its standard input the whole of a channel that the
   bass.dll stand-in decoded, as a WAV file; what the encoder writes to its standard output goes to
   the caller's ENCODEPROC when one is given. */
#define _GNU_SOURCE
#include <errno.h>
#include <fcntl.h>
#include <poll.h>
#include <signal.h>
#include <spawn.h>
#include <stdint.h>
#include <stdlib.h>
#include <string.h>
#include <sys/wait.h>
#include <unistd.h>
#include "bass_stub.h"

#define ENCODE_NOHEAD 1

typedef void (*encode_proc)(int channel, int buffer, int length, int user);

struct enc { int chan, in, out, exited, user; pid_t pid; encode_proc proc; struct enc *next; };
static struct enc *encs;
extern char **environ;

static struct enc *find(int chan)
{
    for (struct enc *e = encs; e; e = e->next)
        if (e->chan == chan) return e;
    return NULL;
}

/* Hands one read of the encoder's standard output to proc; 0 at its end. */
static int drain(struct enc *e)
{
    char buf[4096];
    ssize_t n;
    while ((n = read(e->out, buf, sizeof buf)) < 0 && errno == EINTR) {}
    if (n > 0) e->proc(e->chan, (int)(intptr_t)buf, (int)n, e->user);
    return n > 0;
}

/* Writes len bytes to the encoder, draining its output meanwhile; stops when the encoder is gone. */
static void put(struct enc *e, const void *data, size_t len)
{
    const char *p = data;
    while (len) {
        struct pollfd fd[2] = { { e->in, POLLOUT, 0 }, { e->out, POLLIN, 0 } };
        if (poll(fd, 2, -1) < 0) continue;
        if (fd[1].revents && !drain(e)) {
            close(e->out);
            e->out = -1;
        }
        if (fd[0].revents) {
            ssize_t n = write(e->in, p, len);
            if (n < 0 && errno != EAGAIN && errno != EINTR) return;
            if (n > 0) p += n, len -= n;
        }
    }
}

static void le(unsigned char *p, unsigned v, int n)
{
    while (n--) *p++ = v, v >>= 8;
}

int BASS_Encode_Start(int chan, const char *cmdline, short flags, encode_proc proc, int user)
{
    const struct stub_chan *c = stub_chan_get(chan);
    int in[2], out[2] = { -1, -1 }, rc;
    struct sigaction sa;
    posix_spawn_file_actions_t fa;
    char *argv[] = { "sh", "-c", (char *)cmdline, NULL };
    pid_t pid;
    if (!c || !cmdline || !*cmdline || find(chan)) return 0;
    /* An encoder that exits early must not end this process when it is written to. */
    sigaction(SIGPIPE, NULL, &sa);
    if (sa.sa_handler == SIG_DFL) signal(SIGPIPE, SIG_IGN);
    if (pipe2(in, O_CLOEXEC)) return 0;
    if (proc && pipe2(out, O_CLOEXEC)) {
        close(in[0]);
        close(in[1]);
        return 0;
    }
    posix_spawn_file_actions_init(&fa);
    posix_spawn_file_actions_adddup2(&fa, in[0], 0);
    if (proc) posix_spawn_file_actions_adddup2(&fa, out[1], 1);
    rc = posix_spawn(&pid, "/bin/sh", &fa, NULL, argv, environ);
    posix_spawn_file_actions_destroy(&fa);
    close(in[0]);
    if (proc) close(out[1]);
    if (rc) {
        close(in[1]);
        if (proc) close(out[0]);
        return 0;
    }
    fcntl(in[1], F_SETFL, O_NONBLOCK);
    struct enc *e = calloc(1, sizeof *e);
    *e = (struct enc){ chan, in[1], out[0], 0, user, pid, proc, encs };
    encs = e;
    if (!(flags & ENCODE_NOHEAD)) {
        unsigned char h[44] = "RIFF    WAVEfmt ";
        unsigned data = c->frames * c->chans * 2;
        le(h + 4, 36 + data, 4);
        le(h + 16, 16, 4);
        le(h + 20, 1, 2);
        le(h + 22, c->chans, 2);
        le(h + 24, c->rate, 4);
        le(h + 28, c->rate * c->chans * 2, 4);
        le(h + 32, c->chans * 2, 2);
        le(h + 34, 16, 2);
        memcpy(h + 36, "data", 4);
        le(h + 40, data, 4);
        put(e, h, sizeof h);
    }
    put(e, c->data, c->frames * c->chans * 2);
    return 1;
}

int BASS_Encode_IsActive(int chan)
{
    struct enc *e = find(chan);
    int status;
    if (e && !e->exited && waitpid(e->pid, &status, WNOHANG) == e->pid) e->exited = 1;
    return e && !e->exited;
}

int BASS_Encode_Stop(int chan)
{
    struct enc *e = find(chan), **p = &encs;
    int status;
    if (!e) return 0;
    close(e->in);
    if (e->out >= 0) {
        while (drain(e)) {}
        close(e->out);
    }
    while (!e->exited && waitpid(e->pid, &status, 0) < 0 && errno == EINTR) {}
    while (*p != e) p = &(*p)->next;
    *p = e->next;
    free(e);
    return 1;
}
