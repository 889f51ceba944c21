/* Stand-in for the sound device: Windows CE's coredll.dll is not to be had here.
   Only PlaySound, as Sound.vb declares it. With SND_MEMORY it reads the WAV image it is handed,
   writes one line about it to standard error instead of playing it, and answers 1 for a RIFF/WAVE
   image, 0 otherwise. Built as libcoredll.so beside StackEm.exe, where Mono finds it. */
#include <stdio.h>
#include <string.h>

#define SND_MEMORY 0x4

int PlaySound(const unsigned char *data, int hModule, int flags)
{
    unsigned int size;
    (void)hModule;
    if (!data || !(flags & SND_MEMORY) || memcmp(data, "RIFF", 4) != 0 || memcmp(data + 8, "WAVE", 4) != 0) {
        fprintf(stderr, "coredll stand-in: PlaySound: no WAV image\n");
        return 0;
    }
    size = data[4] | data[5] << 8 | data[6] << 16 | (unsigned int)data[7] << 24;
    fprintf(stderr, "coredll stand-in: PlaySound: WAV image of %u bytes\n", size + 8);
    return 1;
}
