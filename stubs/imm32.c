/*
 * Stand-in for Windows' imm32.dll on an X display (Xvfb with a window
 * manager), used only on Linux under Mono: the VB `Declare ... Lib "imm32"`
 * functions resolve to this libimm32.so when it is on LD_LIBRARY_PATH.
 * On Windows the real DLL is used and nothing here is built or loaded.
 *
 * There is no input method here: the open status is only remembered per
 * input context (the window handle itself) and reported on stderr.
 */
#include <stdio.h>
#include <stdint.h>
#include <pthread.h>

#define SLOTS 64

static struct { void *himc; int open; } table[SLOTS];
static int next_slot;
static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;

/* Index of himc's entry, or -1. With add, a new (or the oldest reused) entry. */
static int find(void *himc, int add)
{
    int i;

    for (i = 0; i < SLOTS; i++)
        if (table[i].himc == himc)
            return i;
    if (!add)
        return -1;
    for (i = 0; i < SLOTS && table[i].himc; i++)
        ;
    if (i == SLOTS) {
        i = next_slot;
        next_slot = (next_slot + 1) % SLOTS;
    }
    table[i].himc = himc;
    table[i].open = 0;
    return i;
}

void *ImmGetContext(void *hwnd)
{
    return hwnd;
}

int ImmSetOpenStatus(void *himc, int open)
{
    int i;

    if (!himc)
        return 0;
    open = open != 0;
    pthread_mutex_lock(&lock);
    i = find(himc, 1);
    if (table[i].open != open) {
        table[i].open = open;
        fprintf(stderr, "imm32 stand-in: window 0x%lx IME %s\n",
                (unsigned long)(uintptr_t)himc, open ? "on" : "off");
    }
    pthread_mutex_unlock(&lock);
    return 1;
}

int ImmGetOpenStatus(void *himc)
{
    int i, open = 0;

    if (!himc)
        return 0;
    pthread_mutex_lock(&lock);
    i = find(himc, 0);
    if (i >= 0)
        open = table[i].open;
    pthread_mutex_unlock(&lock);
    return open;
}

int ImmReleaseContext(void *hwnd, void *himc)
{
    (void)hwnd;
    (void)himc;
    return 1;
}
