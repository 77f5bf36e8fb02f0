/* STAND-IN for Windows' winmm.dll (the sound card and its mixer), only the members the client
 * declares and NAudio's WaveIn calls. One input device is reported. mciSendStringA understands
 * the commands clsMixer sends (open new type waveaudio alias X, set X ... bitspersample N
 * channels N samplespersec N, record X, save X "file", close X): "save" writes a valid WAV file
 * of silence, in the format that was set, as long as the recording lasted. The mixer answers as
 * a mixer with no controls; waveIn* (NAudio) opens, queues and stops without delivering data. */
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <stdint.h>
#include <time.h>

#define MMSYSERR_NOERROR 0
#define MMSYSERR_BADDEVICEID 2
#define MCIERR_INVALID_DEVICE_NAME 263
#define MCIERR_UNRECOGNIZED_COMMAND 261
#define MIXERR_INVALCONTROL 1025

/* ---- wave input device list ---- */
typedef struct {
    int16_t wMid, wPid;
    int32_t vDriverVersion;
    char szPname[32];
    int32_t dwFormats;
    int16_t wChannels, wReserved;
} WAVEINCAPSA;

int waveInGetNumDevs(void) { return 1; }

int waveInGetDevCapsA(intptr_t id, WAVEINCAPSA *caps, int size) {
    if (id != 0 && id != -1) return MMSYSERR_BADDEVICEID;
    WAVEINCAPSA c;
    if (!caps || size <= 0) return MMSYSERR_NOERROR;
    memset(&c, 0, sizeof c);
    c.wMid = 1; c.wPid = 1; c.vDriverVersion = 0x0100;
    strcpy(c.szPname, "Entrada de audio (stand-in)");
    c.dwFormats = 0xFFF; c.wChannels = 2;
    /* as winmm: as much of the structure as the caller's size allows */
    memcpy(caps, &c, size < (int)sizeof c ? (size_t)size : sizeof c);
    return MMSYSERR_NOERROR;
}
int waveInGetDevCaps(intptr_t id, WAVEINCAPSA *caps, int size) { return waveInGetDevCapsA(id, caps, size); }

/* ---- NAudio's WaveIn: the device opens and records nothing ---- */
typedef struct { char *lpData; uint32_t dwBufferLength, dwBytesRecorded; intptr_t dwUser; uint32_t dwFlags, dwLoops; void *lpNext; intptr_t reserved; } WAVEHDR;
static int dummy_handle;
int waveInOpen(void **handle, intptr_t id, void *format, intptr_t callback, intptr_t instance, int flags) {
    if (id != 0 && id != -1) return MMSYSERR_BADDEVICEID;
    if (handle) *handle = &dummy_handle;
    return MMSYSERR_NOERROR;
}
int waveInPrepareHeader(void *h, WAVEHDR *hdr, int size) { if (hdr) hdr->dwFlags |= 2; return 0; }
int waveInUnprepareHeader(void *h, WAVEHDR *hdr, int size) { if (hdr) hdr->dwFlags &= ~2u; return 0; }
int waveInAddBuffer(void *h, WAVEHDR *hdr, int size) { if (hdr) { hdr->dwFlags |= 0x10; hdr->dwFlags &= ~1u; } return 0; }
int waveInStart(void *h) { return 0; }
int waveInStop(void *h) { return 0; }
int waveInReset(void *h) { return 0; }
int waveInClose(void *h) { return 0; }
int waveInGetPosition(void *h, void *mmtime, int size) { return 0; }

/* ---- mixer: present, without controls (VB6-style declarations pass everything as 64-bit) ---- */
int64_t mixerGetNumDevs(void) { return 1; }
int64_t mixerGetDevCapsA(int64_t id, int64_t caps, int64_t size) { return MMSYSERR_NOERROR; }
int64_t mixerOpen(int64_t phmx, int64_t id, int64_t cb, int64_t inst, int64_t flags) { return MMSYSERR_NOERROR; }
int64_t mixerClose(int64_t hmx) { return MMSYSERR_NOERROR; }
int64_t mixerGetLineInfoA(int64_t h, int64_t line, int64_t flags) { return MMSYSERR_NOERROR; }
int64_t mixerGetLineControlsA(int64_t h, int64_t controls, int64_t flags) { return MIXERR_INVALCONTROL; }
int64_t mixerGetControlDetailsA(int64_t h, int64_t details, int64_t flags) { return MIXERR_INVALCONTROL; }
int64_t mixerSetControlDetails(int64_t h, int64_t details, int64_t flags) { return MIXERR_INVALCONTROL; }

/* ---- MCI waveaudio: one recorder per alias ---- */
typedef struct { char alias[64]; int bits, channels, rate; struct timespec start; double seconds; int recording; } recorder;
static recorder recs[8];

static recorder *find(const char *alias) {
    for (int i = 0; i < 8; i++) if (recs[i].alias[0] && strcasecmp(recs[i].alias, alias) == 0) return &recs[i];
    return NULL;
}
static double now(void) { struct timespec t; clock_gettime(CLOCK_MONOTONIC, &t); return t.tv_sec + t.tv_nsec / 1e9; }
static void put32(FILE *f, uint32_t v) { fputc(v & 255, f); fputc(v >> 8 & 255, f); fputc(v >> 16 & 255, f); fputc(v >> 24 & 255, f); }
static void put16(FILE *f, uint16_t v) { fputc(v & 255, f); fputc(v >> 8 & 255, f); }

static int save_wav(recorder *r, const char *path) {
    char file[4096]; size_t i;
    snprintf(file, sizeof file, "%s", path);
    for (i = 0; file[i]; i++) if (file[i] == '\\') file[i] = '/';
    FILE *f = fopen(file, "wb");
    if (!f) return 275; /* MCIERR_FILE_NOT_SAVED */
    uint32_t block = r->channels * (r->bits / 8), frames = (uint32_t)(r->seconds * r->rate), data = frames * block;
    fwrite("RIFF", 1, 4, f); put32(f, 36 + data); fwrite("WAVEfmt ", 1, 8, f);
    put32(f, 16); put16(f, 1); put16(f, r->channels); put32(f, r->rate); put32(f, r->rate * block);
    put16(f, block); put16(f, r->bits); fwrite("data", 1, 4, f); put32(f, data);
    int silence = r->bits == 8 ? 0x80 : 0;
    for (uint32_t n = 0; n < data; n++) fputc(silence, f);
    fclose(f);
    return 0;
}

/* the command string is copied back into the caller's variable by Mono, as many bytes as it had
 * characters: that copy must read plain ASCII (see kernel32.c) */
int64_t mciSendStringA(char *command, char *ret, int64_t retlen, int64_t callback) {
    char buf[4096], *tok[64], *save = NULL; int n = 0;
    if (!command) return MCIERR_UNRECOGNIZED_COMMAND;
    snprintf(buf, sizeof buf, "%s", command);
    for (unsigned char *p = (unsigned char *)command; *p; p++) if (*p >= 0x80) *p = '?';
    /* split on spaces, keeping a "quoted path" as one word */
    for (char *p = buf; *p && n < 63;) {
        while (*p == ' ') p++;
        if (!*p) break;
        if (*p == '"') { tok[n++] = ++p; while (*p && *p != '"') p++; }
        else { tok[n++] = p; while (*p && *p != ' ') p++; }
        if (*p) *p++ = 0;
    }
    (void)save;
    if (n < 2) return MCIERR_UNRECOGNIZED_COMMAND;
    if (strcasecmp(tok[0], "open") == 0) {
        const char *alias = NULL;
        for (int i = 1; i + 1 < n; i++) if (strcasecmp(tok[i], "alias") == 0) alias = tok[i + 1];
        if (!alias) return MCIERR_INVALID_DEVICE_NAME;
        for (int i = 0; i < 8; i++) if (!recs[i].alias[0]) {
            memset(&recs[i], 0, sizeof recs[i]);
            snprintf(recs[i].alias, sizeof recs[i].alias, "%s", alias);
            recs[i].bits = 8; recs[i].channels = 1; recs[i].rate = 11025;
            return 0;
        }
        return 261;
    }
    recorder *r = find(tok[1]);
    if (!r) return MCIERR_INVALID_DEVICE_NAME;
    if (strcasecmp(tok[0], "set") == 0) {
        for (int i = 2; i + 1 < n; i++) {
            if (strcasecmp(tok[i], "bitspersample") == 0) r->bits = atoi(tok[i + 1]);
            else if (strcasecmp(tok[i], "channels") == 0) r->channels = atoi(tok[i + 1]);
            else if (strcasecmp(tok[i], "samplespersec") == 0) r->rate = atoi(tok[i + 1]);
        }
        if (r->bits != 16) r->bits = 8;
        if (r->channels < 1) r->channels = 1;
        if (r->rate < 1) r->rate = 11025;
        return 0;
    }
    if (strcasecmp(tok[0], "record") == 0) { r->recording = 1; r->seconds = 0; r->start.tv_sec = 0; r->start.tv_nsec = 0; r->seconds = -now(); return 0; }
    if (strcasecmp(tok[0], "stop") == 0 || strcasecmp(tok[0], "save") == 0) {
        if (r->recording) { r->seconds += now(); r->recording = 0; }
        if (strcasecmp(tok[0], "save") == 0) return n >= 3 ? save_wav(r, tok[2]) : 274;
        return 0;
    }
    if (strcasecmp(tok[0], "close") == 0) { r->alias[0] = 0; return 0; }
    return MCIERR_UNRECOGNIZED_COMMAND;
}
