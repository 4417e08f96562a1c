/* Stand-in for winmm.dll, Windows' wave-in and MIDI output devices (Form1, modWaveIn,
 * fmod_dsp_effect.vb): the called functions only. It has one wave-in device (what it hears is played by
 * the fmod_dsp_effect stand-in) and one MIDI output, which writes each message sent to it as a line
 * "<milliseconds> <message in hex>" to the file named by STUB_MIDI_OUT (standard output when unset). */
#include <pthread.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/time.h>

#define MMSYSERR_NOERROR 0
#define MMSYSERR_BADDEVICEID 2
#define MMSYSERR_INVALHANDLE 5
#define MIDI_HANDLE 1

#pragma pack(push, 1)
typedef struct { /* WAVEINCAPSA */
    unsigned short wMid, wPid;
    unsigned int vDriverVersion;
    char szPname[32];
    unsigned int dwFormats;
    unsigned short wChannels, wReserved1;
} WAVEINCAPSA;

typedef struct { /* MIDIOUTCAPSA */
    unsigned short wMid, wPid;
    unsigned int vDriverVersion;
    char szPname[32];
    unsigned short wTechnology, wVoices, wNotes, wChannelMask;
    unsigned int dwSupport;
} MIDIOUTCAPSA;
#pragma pack(pop)

static FILE *midi_out;
static pthread_mutex_t midi_lock = PTHREAD_MUTEX_INITIALIZER;

int waveInGetNumDevs(void) { return 1; }

int waveInGetDevCapsA(unsigned int device, void *caps, unsigned int size)
{
    WAVEINCAPSA filled = {0};
    if (device != 0) return MMSYSERR_BADDEVICEID;
    filled.vDriverVersion = 0x0100;
    strcpy(filled.szPname, "Stand-in Wave In Device");
    filled.dwFormats = 0x0800; /* WAVE_FORMAT_4S16: 44.1 kHz, stereo, 16-bit */
    filled.wChannels = 2;
    memcpy(caps, &filled, size < sizeof filled ? size : sizeof filled);
    return MMSYSERR_NOERROR;
}

int midiOutGetNumDevs(void) { return 1; }

int midiOutGetDevCapsA(unsigned int device, void *caps, unsigned int size)
{
    MIDIOUTCAPSA filled = {0};
    if (device != 0) return MMSYSERR_BADDEVICEID;
    filled.vDriverVersion = 0x0100;
    strcpy(filled.szPname, "Stand-in MIDI Out");
    filled.wTechnology = 1; /* MOD_MIDIPORT */
    filled.wChannelMask = 0xFFFF;
    memcpy(caps, &filled, size < sizeof filled ? size : sizeof filled);
    return MMSYSERR_NOERROR;
}

int midiOutOpen(int *handle, unsigned int device, void *callback, void *instance, unsigned int flags)
{
    if (device != 0) return MMSYSERR_BADDEVICEID;
    const char *name = getenv("STUB_MIDI_OUT");
    pthread_mutex_lock(&midi_lock);
    midi_out = name && *name ? fopen(name, "a") : stdout;
    pthread_mutex_unlock(&midi_lock);
    if (!midi_out) return MMSYSERR_BADDEVICEID;
    *handle = MIDI_HANDLE;
    return MMSYSERR_NOERROR;
}

int midiOutShortMsg(int handle, unsigned int message)
{
    struct timeval now;
    int result = MMSYSERR_INVALHANDLE;
    gettimeofday(&now, NULL);
    pthread_mutex_lock(&midi_lock);
    if (handle == MIDI_HANDLE && midi_out) {
        fprintf(midi_out, "%lld %02X\n", (long long)now.tv_sec * 1000 + now.tv_usec / 1000, message);
        fflush(midi_out);
        result = MMSYSERR_NOERROR;
    }
    pthread_mutex_unlock(&midi_lock);
    return result;
}

int midiOutClose(int handle)
{
    int result = MMSYSERR_INVALHANDLE;
    pthread_mutex_lock(&midi_lock);
    if (handle == MIDI_HANDLE && midi_out) {
        if (midi_out != stdout) fclose(midi_out);
        midi_out = NULL;
        result = MMSYSERR_NOERROR;
    }
    pthread_mutex_unlock(&midi_lock);
    return result;
}
