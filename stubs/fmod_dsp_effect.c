/* Stand-in for fmod_dsp_effect.dll, the audio engine that Form1 calls: the called functions only.
 * Its devices are stand-ins: one ASIO driver and the wave-in device both play the WAV file (16-bit
 * PCM) named by STUB_AUDIO_IN in real time, looping, or silence when it is unset or unreadable. The
 * processing is real: the level of the left channel, the tempo by aubio's tempo tracker, and a MIDI
 * clock sent through winmm's midiOutShortMsg. */
#include <aubio/aubio.h>
#include <errno.h>
#include <math.h>
#include <pthread.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <time.h>

enum { EFFECT_STATISTICAL, EFFECT_FFT, EFFECT_BPMDETECTION, EFFECTS };
enum { STAT_CURRENTL = 3 };
enum { ASIO_INPUTCHANNELS = 1 };
enum { CLOSED, ASIO, WAVE_IN };

#define ASIO_DRIVER_NAME "Stand-in ASIO"
#define ASE_NotPresent (-1000)
#define HOP 256
#define WINDOW 2048
#define LEVEL_FULL_SCALE 65537.0 /* Form1 shows 65537 as 100% */
#define LEVEL_RELEASE_SECONDS 0.3

int midiOutShortMsg(int handle, unsigned int message);
void dsp_asio_closePlayer(int player_number, int delete_objects);
int midiClock_Stop(void);

static struct {
    int kind, channels, rate, frames;
    short *samples;
    volatile int left, right; /* the input pair that feeds player 0 */
} input;

static volatile int effect_on[EFFECTS];
static volatile double level, bpm;
static volatile int playing;
static pthread_t player;

/* Reads a 16-bit PCM WAV file; 0 when it can't. */
static int load_wav(const char *name)
{
    FILE *file = name && *name ? fopen(name, "rb") : NULL;
    unsigned char header[12], chunk[8], format[16];
    int found_format = 0;
    if (!file) return 0;
    if (fread(header, 1, 12, file) != 12 || memcmp(header, "RIFF", 4) || memcmp(header + 8, "WAVE", 4)) {
        fclose(file);
        return 0;
    }
    while (fread(chunk, 1, 8, file) == 8) {
        long size = chunk[4] | chunk[5] << 8 | chunk[6] << 16 | (long)chunk[7] << 24;
        if (!memcmp(chunk, "fmt ", 4) && size >= 16 && fread(format, 1, 16, file) == 16) {
            found_format = format[0] == 1 && format[14] == 16; /* PCM, 16 bits */
            input.channels = format[2] | format[3] << 8;
            input.rate = format[4] | format[5] << 8 | format[6] << 16 | format[7] << 24;
            fseek(file, size - 16 + (size & 1), SEEK_CUR);
        } else if (!memcmp(chunk, "data", 4) && found_format && input.channels > 0) {
            input.samples = malloc(size);
            input.frames = (int)(fread(input.samples, 1, size, file) / 2 / input.channels);
            break;
        } else {
            fseek(file, size + (size & 1), SEEK_CUR);
        }
    }
    fclose(file);
    return input.frames > 0;
}

static void close_input(void)
{
    dsp_asio_closePlayer(0, 1);
    free(input.samples);
    memset(&input, 0, sizeof input);
}

static void open_input(int kind)
{
    close_input();
    if (!load_wav(getenv("STUB_AUDIO_IN"))) {
        free(input.samples);
        input.samples = NULL;
        input.frames = 0;
        input.channels = 2;
        input.rate = 44100;
    }
    input.kind = kind;
    input.left = 0;
    input.right = input.channels > 1 ? 1 : 0;
}

static float sample(long frame, int channel)
{
    if (!input.frames || channel < 0 || channel >= input.channels) return 0;
    return input.samples[(frame % input.frames) * input.channels + channel] / 32768.0f;
}

static void add_ms(struct timespec *time, double ms)
{
    double ns = time->tv_nsec + ms * 1e6;
    time->tv_sec += (time_t)(ns / 1e9);
    time->tv_nsec = (long)fmod(ns, 1e9);
}

static void *play(void *unused)
{
    /* The engine's detector counts ASIO input's time at 44100 Hz; Form1 corrects it by the rate. */
    aubio_tempo_t *tempo = new_aubio_tempo("default", WINDOW, HOP, input.kind == ASIO ? 44100 : input.rate);
    fvec_t *block = new_fvec(HOP), *beat = new_fvec(2);
    double release = exp(-HOP / (input.rate * LEVEL_RELEASE_SECONDS)), peak = 0;
    struct timespec next;
    long position = 0;
    clock_gettime(CLOCK_MONOTONIC, &next);
    while (playing) {
        float block_peak = 0;
        for (int i = 0; i < HOP; i++, position++) {
            float left = sample(position, input.left), right = sample(position, input.right);
            block->data[i] = (left + right) / 2;
            if (fabsf(left) > block_peak) block_peak = fabsf(left);
        }
        if (effect_on[EFFECT_STATISTICAL]) {
            peak = fmax(block_peak, peak * release);
            level = peak * LEVEL_FULL_SCALE;
        }
        if (effect_on[EFFECT_BPMDETECTION]) {
            aubio_tempo_do(tempo, block, beat);
            /* On silence the tracker keeps a default period, with no confidence: no tempo found. */
            bpm = aubio_tempo_get_confidence(tempo) > 0 ? aubio_tempo_get_bpm(tempo) : 0;
        }
        add_ms(&next, HOP * 1e3 / input.rate);
        clock_nanosleep(CLOCK_MONOTONIC, TIMER_ABSTIME, &next, NULL);
    }
    del_fvec(beat);
    del_fvec(block);
    del_aubio_tempo(tempo);
    return NULL;
}

/* ASIO */
int getAsioDriverName(int index, char *name)
{
    if (index != 0) return 0;
    strncpy(name, ASIO_DRIVER_NAME, 32);
    return 1;
}

int dsp_asio_create(const char *driver_name)
{
    if (!driver_name || strcmp(driver_name, ASIO_DRIVER_NAME)) return ASE_NotPresent;
    open_input(ASIO);
    return 0;
}

void dsp_asio_destroy(void) { close_input(); }

double dsp_asio_getASIOParameter(int param) { return param == ASIO_INPUTCHANNELS ? input.channels : 0; }

int dsp_asio_getSampleRate(void) { return input.rate; }

void dsp_asio_setChannels(int input1_left, int input1_right, int input2_left, int input2_right, int input3_left,
                          int input3_right, int output1_left, int output1_right, int output2_left,
                          int output2_right, int output3_left, int output3_right)
{
    input.left = input1_left;
    input.right = input1_right;
}

/* The stand-in devices have no outputs to set. */
void dsp_asio_setVolumes(int input_channel, float front, float rear, float third) {}

void dsp_asio_initPlayer(int player_number, int input_channel, int riaa_correct, double riaa_gain)
{
    if (player_number != 0 || playing || input.kind == CLOSED) return;
    level = bpm = 0;
    playing = 1;
    pthread_create(&player, NULL, play, NULL);
}

void dsp_asio_closePlayer(int player_number, int delete_objects)
{
    if (player_number != 0 || !playing) return;
    playing = 0;
    pthread_join(player, NULL);
}

void dsp_asio_destroyPlayer(int player_number) {}

/* wave-in */
void dsp_wave_CreateInput(int channel, int device, int apply_effects)
{
    if (device == 0) open_input(WAVE_IN);
}

void dsp_wave_DestroyInput(int channel) { close_input(); }

/* effects of slot 0 */
void dsp_setEffectState(int nr, int effect, int enabled)
{
    if (nr == 0 && effect >= 0 && effect < EFFECTS) effect_on[effect] = enabled;
}

double dsp_getParameter(int nr, int effect, int param, int specifier)
{
    if (nr != 0) return 0;
    if (effect == EFFECT_STATISTICAL && param == STAT_CURRENTL) return level;
    if (effect == EFFECT_BPMDETECTION && param == 0) return bpm;
    return 0;
}

/* MIDI clock: sends the message once an interval (in milliseconds) while it runs. */
static struct {
    pthread_mutex_t lock;
    pthread_cond_t changed;
    pthread_t thread;
    int running, handle;
    unsigned int message;
    double interval;
} midi_clock = {PTHREAD_MUTEX_INITIALIZER};

static double ms_between(struct timespec from, struct timespec to)
{
    return (to.tv_sec - from.tv_sec) * 1e3 + (to.tv_nsec - from.tv_nsec) / 1e6;
}

static void *run_clock(void *unused)
{
    struct timespec last, now, deadline;
    clock_gettime(CLOCK_MONOTONIC, &last);
    pthread_mutex_lock(&midi_clock.lock);
    while (midi_clock.running) {
        /* Nothing is sent before a message is set, nor at an infinite interval (no tempo yet). */
        if (!midi_clock.message || !isfinite(midi_clock.interval) || midi_clock.interval <= 0) {
            pthread_cond_wait(&midi_clock.changed, &midi_clock.lock);
            clock_gettime(CLOCK_MONOTONIC, &last);
            continue;
        }
        deadline = last;
        add_ms(&deadline, midi_clock.interval);
        if (pthread_cond_timedwait(&midi_clock.changed, &midi_clock.lock, &deadline) != ETIMEDOUT) continue;
        unsigned int message = midi_clock.message;
        int handle = midi_clock.handle;
        pthread_mutex_unlock(&midi_clock.lock);
        midiOutShortMsg(handle, message);
        pthread_mutex_lock(&midi_clock.lock);
        clock_gettime(CLOCK_MONOTONIC, &now);
        /* Keeps time from tick to tick, but does not catch up on ticks it fell far behind on. */
        last = ms_between(deadline, now) > midi_clock.interval ? now : deadline;
    }
    pthread_mutex_unlock(&midi_clock.lock);
    return NULL;
}

static int set_clock(double interval, unsigned int message)
{
    pthread_mutex_lock(&midi_clock.lock);
    midi_clock.interval = interval;
    midi_clock.message = message;
    pthread_cond_signal(&midi_clock.changed);
    pthread_mutex_unlock(&midi_clock.lock);
    return 0;
}

int midiClock_Start(double interval, int midi_out_handle)
{
    pthread_condattr_t monotonic;
    midiClock_Stop();
    pthread_condattr_init(&monotonic);
    pthread_condattr_setclock(&monotonic, CLOCK_MONOTONIC);
    pthread_cond_init(&midi_clock.changed, &monotonic);
    midi_clock.handle = midi_out_handle;
    midi_clock.interval = interval;
    midi_clock.message = 0;
    midi_clock.running = 1;
    return pthread_create(&midi_clock.thread, NULL, run_clock, NULL);
}

int midiClock_Stop(void)
{
    pthread_mutex_lock(&midi_clock.lock);
    int was_running = midi_clock.running;
    midi_clock.running = 0;
    if (was_running) pthread_cond_signal(&midi_clock.changed);
    pthread_mutex_unlock(&midi_clock.lock);
    if (was_running) pthread_join(midi_clock.thread, NULL);
    return 0;
}

int midiClock_SetInterval(double interval) { return set_clock(interval, midi_clock.message); }

int midiClock_SetMessage(int message) { return set_clock(midi_clock.interval, (unsigned int)message); }
