/*
 * Stand-in for the phone's core library (coredll) for the calls the program makes: the Today
 * screen (GetDesktopWindow, SetForegroundWindow), AlphaBlend (a renderer) and NLedSetDevice (the
 * vibrator). This machine has neither, so each call prints one line naming itself to stderr and
 * reports success.
 */
#include <stdint.h>
#include <stdio.h>

void *GetDesktopWindow(void)
{
    fprintf(stderr, "coredll: GetDesktopWindow\n");
    return (void *)1;
}

int SetForegroundWindow(void *hwnd)
{
    fprintf(stderr, "coredll: SetForegroundWindow(%p)\n", hwnd);
    return 1;
}

int AlphaBlend(void *dest, int x, int y, int width, int height, void *src, int xs, int ys, int ws, int hs, uint32_t blend)
{
    fprintf(stderr, "coredll: AlphaBlend(%d, %d, %d, %d, alpha %u)\n", x, y, width, height, (blend >> 16) & 0xFF);
    return 1;
}

typedef struct { uint32_t LedNum; uint32_t OffOnBlink; int32_t TotalCycleTime, OnTime, OffTime, MetaCycleOn, MetaCycleOff; } NLED_SETTINGS_INFO;

int NLedSetDevice(uint32_t id, NLED_SETTINGS_INFO *info)
{
    fprintf(stderr, "coredll: NLedSetDevice(led %u, state %u)\n", info->LedNum, info->OffOnBlink);
    return 1;
}
