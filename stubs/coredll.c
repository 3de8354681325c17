/* Stand-in for the Windows CE DLLs that mGuia calls: coredll.dll (PlaySoundW, waveOutSetVolume)
   and aygshell.dll (SHFullScreen). Each function writes its call to stderr and returns success.
   Built as libcoredll.so, libCoredll.so and libaygshell.so, the names Mono looks for. */
#include <stdio.h>

/* Declared without Unicode in VB, so Mono passes a char*. */
int PlaySoundW(const char *name, int module, int flags)
{
    fprintf(stderr, "PlaySound %s\n", name ? name : "(null)");
    return 1;
}

int waveOutSetVolume(void *device, unsigned int volume)
{
    fprintf(stderr, "waveOutSetVolume %u\n", volume);
    return 0; /* MMSYSERR_NOERROR */
}

int SHFullScreen(void *window, int state)
{
    fprintf(stderr, "SHFullScreen %d\n", state);
    return 1;
}
