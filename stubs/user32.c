/* Stand-in for Windows' user32.dll and the system volume control behind it, built as libuser32.so.
   Only SendMessageW: WM_APPCOMMAND's volume up and down step a master volume that it keeps (0 to 100,
   starting at 50, by 2), print it as "volume N" and write N to the file that STUB_VOLUME names. */
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>

#define WM_APPCOMMAND 0x319
#define APPCOMMAND_VOLUME_DOWN 9
#define APPCOMMAND_VOLUME_UP 10
#define FAPPCOMMAND_MASK 0xF000

static int volume = 50;

intptr_t SendMessageW(void *hWnd, unsigned Msg, uintptr_t wParam, intptr_t lParam)
{
    int command = (lParam >> 16) & 0xFFFF & ~FAPPCOMMAND_MASK;
    const char *path = getenv("STUB_VOLUME");
    FILE *f;
    if (Msg != WM_APPCOMMAND || (command != APPCOMMAND_VOLUME_UP && command != APPCOMMAND_VOLUME_DOWN))
        return 0;
    volume += command == APPCOMMAND_VOLUME_UP ? 2 : -2;
    volume = volume < 0 ? 0 : volume > 100 ? 100 : volume;
    printf("volume %d\n", volume);
    fflush(stdout);
    if (path && (f = fopen(path, "w"))) {
        fprintf(f, "%d", volume);
        fclose(f);
    }
    return 1;
}
