/* Stand-in for Windows CE's coredll.dll: the waveOut functions the program declares and a message
   queue for CALLBACK_WINDOW. The "audio device" plays the 16-bit PCM written to it in real time
   into the file named by COREDLL_WAVEOUT_FILE (nothing is kept when it is unset), scaled by the
   volume set with waveOutSetVolume. MM_WOM_OPEN, MM_WOM_DONE and MM_WOM_CLOSE are queued for the
   callback window and read back with PeekMessageW (polled by the MessageWindow stand-in). */
#include <pthread.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <unistd.h>

#define MM_WOM_OPEN 0x3BB
#define MM_WOM_CLOSE 0x3BC
#define MM_WOM_DONE 0x3BD
#define WHDR_DONE 0x1
#define WHDR_PREPARED 0x2
#define WHDR_INQUEUE 0x10
#define MMSYSERR_INVALHANDLE 5
#define WAVERR_UNPREPARED 34
#define WAVERR_STILLPLAYING 33

typedef struct { uint16_t wFormatTag, nChannels; uint32_t nSamplesPerSec, nAvgBytesPerSec;
                 uint16_t nBlockAlign, wBitsPerSample, cbSize; } WAVEFORMATEX;
typedef struct wavehdr { char *lpData; uint32_t dwBufferLength, dwBytesRecorded; intptr_t dwUser;
                         uint32_t dwFlags, dwLoops; struct wavehdr *lpNext; intptr_t reserved; } WAVEHDR;
typedef struct { intptr_t hwnd; int32_t message; intptr_t wparam, lparam; } MSG;

typedef struct message { MSG msg; struct message *next; } message;
static message *messages, *lastmessage;
static pthread_mutex_t messagelock = PTHREAD_MUTEX_INITIALIZER;

static void postmessage(intptr_t hwnd, int32_t msg, intptr_t wparam, intptr_t lparam)
{
    message *m = calloc(1, sizeof(message));
    m->msg.hwnd = hwnd; m->msg.message = msg; m->msg.wparam = wparam; m->msg.lparam = lparam;
    pthread_mutex_lock(&messagelock);
    if (lastmessage) lastmessage->next = m; else messages = m;
    lastmessage = m;
    pthread_mutex_unlock(&messagelock);
}

/* Takes (remove != 0) or peeks the first message queued for hwnd; 0 when there is none. */
int32_t PeekMessageW(MSG *out, intptr_t hwnd, uint32_t first, uint32_t last, uint32_t remove)
{
    message *m, *previous = 0;
    int32_t found = 0;
    pthread_mutex_lock(&messagelock);
    for (m = messages; m; previous = m, m = m->next) {
        if (hwnd && m->msg.hwnd != hwnd) continue;
        if ((first || last) && ((uint32_t)m->msg.message < first || (uint32_t)m->msg.message > last)) continue;
        *out = m->msg;
        found = 1;
        if (remove) {
            if (previous) previous->next = m->next; else messages = m->next;
            if (lastmessage == m) lastmessage = previous;
            free(m);
        }
        break;
    }
    pthread_mutex_unlock(&messagelock);
    return found;
}

typedef struct {
    intptr_t hwnd;
    WAVEHDR *queue;          /* written buffers in order, linked through lpNext */
    int paused, closing;
    uint32_t volume, bytespersecond;
    FILE *out;
    pthread_t player;
    pthread_mutex_t lock;
} device;

static void finish(device *d, WAVEHDR *h)
{
    h->dwFlags = (h->dwFlags & ~WHDR_INQUEUE) | WHDR_DONE;
    postmessage(d->hwnd, MM_WOM_DONE, (intptr_t)d, (intptr_t)h);
}

static void *play(void *arg)
{
    device *d = arg;
    for (;;) {
        pthread_mutex_lock(&d->lock);
        if (d->closing) { pthread_mutex_unlock(&d->lock); return 0; }
        WAVEHDR *h = d->paused ? 0 : d->queue;
        if (!h) { pthread_mutex_unlock(&d->lock); usleep(5000); continue; }
        uint32_t n = h->dwBufferLength / 2, left = d->volume & 0xFFFF;
        int16_t *pcm = malloc(n * 2 + 2);
        memcpy(pcm, h->lpData, n * 2);
        pthread_mutex_unlock(&d->lock);

        for (uint32_t i = 0; i < n; i++) pcm[i] = (int16_t)((int32_t)pcm[i] * (int32_t)left / 65535);
        if (d->out) { fwrite(pcm, 2, n, d->out); fflush(d->out); }
        free(pcm);
        usleep((useconds_t)((uint64_t)h->dwBufferLength * 1000000u / d->bytespersecond));

        pthread_mutex_lock(&d->lock);
        if (d->queue == h) { d->queue = h->lpNext; finish(d, h); }  /* a reset may have taken it */
        pthread_mutex_unlock(&d->lock);
    }
}

uint32_t waveOutGetNumDevs(void) { return 1; }

intptr_t waveOutOpen(device **phwo, uint32_t id, WAVEFORMATEX *format, uint32_t callback, uint32_t instance, uint32_t flags)
{
    device *d = calloc(1, sizeof(device));
    const char *path = getenv("COREDLL_WAVEOUT_FILE");
    d->hwnd = (intptr_t)callback;
    d->volume = 0xFFFFFFFFu;
    d->bytespersecond = format->nAvgBytesPerSec ? format->nAvgBytesPerSec : 16000;
    d->out = path && *path ? fopen(path, "ab") : 0;
    pthread_mutex_init(&d->lock, 0);
    pthread_create(&d->player, 0, play, d);
    *phwo = d;
    postmessage(d->hwnd, MM_WOM_OPEN, (intptr_t)d, 0);
    return 0;
}

intptr_t waveOutPrepareHeader(device *d, WAVEHDR *h, uint32_t size)
{
    if (!d) return MMSYSERR_INVALHANDLE;
    h->dwFlags = WHDR_PREPARED;
    return 0;
}

intptr_t waveOutUnprepareHeader(device *d, WAVEHDR *h, uint32_t size)
{
    if (!d) return MMSYSERR_INVALHANDLE;
    if (h->dwFlags & WHDR_INQUEUE) return WAVERR_STILLPLAYING;
    h->dwFlags &= ~WHDR_PREPARED;
    return 0;
}

intptr_t waveOutWrite(device *d, WAVEHDR *h, uint32_t size)
{
    if (!d) return MMSYSERR_INVALHANDLE;
    if (!(h->dwFlags & WHDR_PREPARED)) return WAVERR_UNPREPARED;
    pthread_mutex_lock(&d->lock);
    h->dwFlags = (h->dwFlags & ~WHDR_DONE) | WHDR_INQUEUE;
    h->lpNext = 0;
    WAVEHDR **tail = &d->queue;
    while (*tail) tail = &(*tail)->lpNext;
    *tail = h;
    pthread_mutex_unlock(&d->lock);
    return 0;
}

intptr_t waveOutPause(device *d)
{
    if (!d) return MMSYSERR_INVALHANDLE;
    pthread_mutex_lock(&d->lock); d->paused = 1; pthread_mutex_unlock(&d->lock);
    return 0;
}

intptr_t waveOutRestart(device *d)
{
    if (!d) return MMSYSERR_INVALHANDLE;
    pthread_mutex_lock(&d->lock); d->paused = 0; pthread_mutex_unlock(&d->lock);
    return 0;
}

/* Returns every pending buffer as done. */
intptr_t waveOutReset(device *d)
{
    if (!d) return MMSYSERR_INVALHANDLE;
    pthread_mutex_lock(&d->lock);
    while (d->queue) { WAVEHDR *h = d->queue; d->queue = h->lpNext; finish(d, h); }
    pthread_mutex_unlock(&d->lock);
    return 0;
}

intptr_t waveOutSetVolume(device *d, uint32_t volume)
{
    if (!d) return MMSYSERR_INVALHANDLE;
    pthread_mutex_lock(&d->lock); d->volume = volume; pthread_mutex_unlock(&d->lock);
    return 0;
}

intptr_t waveOutClose(device *d)
{
    if (!d) return MMSYSERR_INVALHANDLE;
    pthread_mutex_lock(&d->lock);
    if (d->queue) { pthread_mutex_unlock(&d->lock); return WAVERR_STILLPLAYING; }
    d->closing = 1;
    pthread_mutex_unlock(&d->lock);
    pthread_join(d->player, 0);
    if (d->out) fclose(d->out);
    postmessage(d->hwnd, MM_WOM_CLOSE, (intptr_t)d, 0);
    free(d);
    return 0;
}
