/* Stand-in for the Windows audio device (winmm.dll), which does not exist here: the six waveOut
 * functions that WavFile declares, with its signatures. It is a silent device that plays in real
 * time: a written buffer is marked done (WHDR_DONE) once its length has elapsed at the opened
 * format's byte rate. When WINMM_CAPTURE names a file, each written buffer is saved there as a
 * WAV file of the opened format, so a run can check what reached the device.
 * Built by stubs/Stubs.vbproj: gcc -shared -fPIC -o libwinmm.so winmm.c -lpthread */
#include <pthread.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <time.h>

#define WHDR_DONE 1
#define WAVERR_BADFORMAT 32

typedef struct { /* as WavFile.WAVEFORMATEX is laid out */
    uint16_t wFormatTag, nChannels;
    uint32_t nSamplesPerSec, nAvgBytesPerSec;
    uint16_t nBlockAlign, wBitsPerSample, cbSize;
} WAVEFORMATEX;

typedef struct { /* as WavFile.WAVEHDR is laid out */
    char *lpData;
    int32_t dwBufferLength, dwBytesRecorded;
    void *dwUser;
    int32_t dwFlags, dwLoops;
    void *lpNext, *reserved;
} WAVEHDR;

typedef struct {
    WAVEFORMATEX format;
    pthread_mutex_t lock;
    pthread_cond_t reset;
    int resetting, playing;
    pthread_t thread;
    WAVEHDR *header;
    struct timespec end;
} Device;

static void capture(const WAVEFORMATEX *f, const WAVEHDR *h) {
    const char *path = getenv("WINMM_CAPTURE");
    FILE *out;
    uint32_t n = (uint32_t)h->dwBufferLength, riff = 36 + n, fmtSize = 16;
    if (!path || !*path || !(out = fopen(path, "wb"))) return;
    fwrite("RIFF", 1, 4, out); fwrite(&riff, 4, 1, out);
    fwrite("WAVEfmt ", 1, 8, out); fwrite(&fmtSize, 4, 1, out);
    fwrite(&f->wFormatTag, 2, 1, out); fwrite(&f->nChannels, 2, 1, out);
    fwrite(&f->nSamplesPerSec, 4, 1, out); fwrite(&f->nAvgBytesPerSec, 4, 1, out);
    fwrite(&f->nBlockAlign, 2, 1, out); fwrite(&f->wBitsPerSample, 2, 1, out);
    fwrite("data", 1, 4, out); fwrite(&n, 4, 1, out);
    fwrite(h->lpData, 1, n, out);
    fclose(out);
}

/* Waits until the buffer has played or the device is reset, then marks it done. */
static void *play(void *arg) {
    Device *d = arg;
    pthread_mutex_lock(&d->lock);
    while (!d->resetting && pthread_cond_timedwait(&d->reset, &d->lock, &d->end) == 0) {}
    d->header->dwFlags |= WHDR_DONE;
    pthread_mutex_unlock(&d->lock);
    return NULL;
}

static void finish(Device *d) {
    if (d->playing) pthread_join(d->thread, NULL);
    d->playing = 0;
}

int waveOutOpen(Device **handle, int deviceId, const WAVEFORMATEX *format, void *callback,
                void *instance, int flags) {
    Device *d;
    if (format->nAvgBytesPerSec == 0) return WAVERR_BADFORMAT;
    d = calloc(1, sizeof *d);
    d->format = *format;
    pthread_mutex_init(&d->lock, NULL);
    pthread_cond_init(&d->reset, NULL);
    *handle = d;
    return 0;
}

int waveOutPrepareHeader(Device *d, WAVEHDR *header, int size) { return 0; }

int waveOutUnprepareHeader(Device *d, WAVEHDR *header, int size) { return 0; }

int waveOutWrite(Device *d, WAVEHDR *header, int size) {
    double seconds = (double)(uint32_t)header->dwBufferLength / d->format.nAvgBytesPerSec;
    finish(d);
    capture(&d->format, header);
    clock_gettime(CLOCK_REALTIME, &d->end);
    d->end.tv_sec += (time_t)seconds;
    d->end.tv_nsec += (long)((seconds - (time_t)seconds) * 1e9);
    if (d->end.tv_nsec >= 1000000000L) { d->end.tv_sec++; d->end.tv_nsec -= 1000000000L; }
    d->header = header;
    d->resetting = 0;
    d->playing = pthread_create(&d->thread, NULL, play, d) == 0;
    return 0;
}

int waveOutReset(Device *d) {
    pthread_mutex_lock(&d->lock);
    d->resetting = 1;
    if (d->header) d->header->dwFlags |= WHDR_DONE;
    pthread_cond_signal(&d->reset);
    pthread_mutex_unlock(&d->lock);
    return 0;
}

int waveOutClose(Device *d) {
    finish(d);
    pthread_mutex_destroy(&d->lock);
    pthread_cond_destroy(&d->reset);
    free(d);
    return 0;
}
