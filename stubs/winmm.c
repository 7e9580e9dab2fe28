/* Stand-in for the sound card's input behind Windows' winmm.dll, built as libwinmm.so for NAudio's
   WaveIn under Mono. Only the waveIn calls that WaveIn makes. The stand-in microphone hears the raw
   PCM bytes of the file that STUB_MIC names, then silence (or silence alone without it). Each filled
   buffer goes back to the callback window as MM_WIM_DATA through Mono's XplatUI.SendMessage. */
#include <pthread.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <unistd.h>
#include <string.h>

#define MM_WIM_DATA 0x3C0
#define WHDR_DONE 1
#define WHDR_PREPARED 2
#define WHDR_INQUEUE 0x10

#pragma pack(push, 2)
typedef struct {
    uint16_t wFormatTag, nChannels;
    uint32_t nSamplesPerSec, nAvgBytesPerSec;
    uint16_t nBlockAlign, wBitsPerSample, cbSize;
} WAVEFORMATEX;
#pragma pack(pop)

typedef struct wavehdr {
    char *lpData;
    uint32_t dwBufferLength, dwBytesRecorded;
    uintptr_t dwUser;
    uint32_t dwFlags, dwLoops;
    struct wavehdr *lpNext;
    uintptr_t reserved;
} WAVEHDR;

typedef struct {
    void *hwnd, *domain;
    uint32_t avgBytesPerSec;
    FILE *mic;
    WAVEHDR *queue;
    volatile int running;
    pthread_t thread;
    pthread_mutex_t lock;
} DEVICE;

/* Mono's embedding API, resolved from the mono executable at load time. */
extern void *mono_domain_get(void);
extern void *mono_thread_attach(void *domain);
extern void mono_thread_detach(void *thread);
extern void *mono_image_loaded(const char *name);
extern void *mono_class_from_name(void *image, const char *name_space, const char *name);
extern void *mono_class_get_method_from_name(void *klass, const char *name, int param_count);
extern void *mono_runtime_invoke(void *method, void *obj, void **params, void **exc);

static void *record(void *arg)
{
    DEVICE *d = arg;
    void *thread = mono_thread_attach(d->domain);
    void *xplatui = mono_class_from_name(mono_image_loaded("System.Windows.Forms"), "System.Windows.Forms", "XplatUI");
    void *sendMessage = mono_class_get_method_from_name(xplatui, "SendMessage", 4);
    while (d->running) {
        WAVEHDR *h = d->queue;
        if (!h) { usleep(10000); continue; }
        usleep((uint64_t)h->dwBufferLength * 1000000 / d->avgBytesPerSec);
        pthread_mutex_lock(&d->lock);
        if (!d->running || d->queue != h) { pthread_mutex_unlock(&d->lock); continue; }
        d->queue = h->lpNext;
        size_t n = d->mic ? fread(h->lpData, 1, h->dwBufferLength, d->mic) : 0;
        memset(h->lpData + n, 0, h->dwBufferLength - n);
        h->dwBytesRecorded = h->dwBufferLength;
        h->dwFlags = (h->dwFlags | WHDR_DONE) & ~WHDR_INQUEUE;
        pthread_mutex_unlock(&d->lock);
        int msg = MM_WIM_DATA;
        void *wParam = d, *lParam = h;
        void *args[] = { &d->hwnd, &msg, &wParam, &lParam };
        mono_runtime_invoke(sendMessage, NULL, args, NULL);
    }
    mono_thread_detach(thread);
    return NULL;
}

unsigned waveInOpen(DEVICE **phwi, unsigned uDeviceID, const WAVEFORMATEX *pwfx, uintptr_t dwCallback, uintptr_t dwInstance, uint32_t fdwOpen)
{
    DEVICE *d = calloc(1, sizeof *d);
    const char *mic = getenv("STUB_MIC");
    d->hwnd = (void *)dwCallback;
    d->domain = mono_domain_get(); /* the caller's, where its window lives */
    d->avgBytesPerSec = pwfx->nAvgBytesPerSec;
    d->mic = mic ? fopen(mic, "rb") : NULL;
    pthread_mutex_init(&d->lock, NULL);
    *phwi = d;
    return 0;
}

unsigned waveInPrepareHeader(DEVICE *d, WAVEHDR *h, unsigned cbwh)
{
    h->dwFlags |= WHDR_PREPARED;
    return 0;
}

unsigned waveInUnprepareHeader(DEVICE *d, WAVEHDR *h, unsigned cbwh)
{
    h->dwFlags &= ~WHDR_PREPARED;
    return 0;
}

unsigned waveInAddBuffer(DEVICE *d, WAVEHDR *h, unsigned cbwh)
{
    WAVEHDR **last;
    pthread_mutex_lock(&d->lock);
    h->dwFlags = (h->dwFlags & ~WHDR_DONE) | WHDR_INQUEUE;
    h->lpNext = NULL;
    for (last = &d->queue; *last; last = &(*last)->lpNext) {}
    *last = h;
    pthread_mutex_unlock(&d->lock);
    return 0;
}

unsigned waveInStart(DEVICE *d)
{
    if (!d->running) {
        d->running = 1;
        pthread_create(&d->thread, NULL, record, d);
    }
    return 0;
}

unsigned waveInStop(DEVICE *d)
{
    if (d->running) {
        d->running = 0;
        pthread_join(d->thread, NULL);
    }
    return 0;
}

unsigned waveInReset(DEVICE *d)
{
    waveInStop(d);
    pthread_mutex_lock(&d->lock);
    for (WAVEHDR *h = d->queue; h; h = h->lpNext)
        h->dwFlags &= ~WHDR_INQUEUE;
    d->queue = NULL;
    pthread_mutex_unlock(&d->lock);
    return 0;
}

unsigned waveInClose(DEVICE *d)
{
    waveInStop(d);
    if (d->mic) fclose(d->mic);
    pthread_mutex_destroy(&d->lock);
    free(d);
    return 0;
}
