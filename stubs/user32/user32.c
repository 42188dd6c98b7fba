/* Stand-in for Windows' user32.dll, not Windows itself: built as libuser32.so and kept beside
 * TemporizadorB.exe, where Mono looks first for DllImport "user32.dll". It answers the four calls
 * of NativeMethods: it keeps the one low-level keyboard hook (there is no hook chain), and it
 * toggles a mute state for WM_APPCOMMAND / APPCOMMAND_VOLUME_MUTE. It prints what it does.
 * Two exports are not in Windows: the keyboard stand-in hands keys to the hook through
 * StandInKeyEvent, and StandInVolumeMuted tells the mute state. */
#include <stdint.h>
#include <stdio.h>

#define WH_KEYBOARD_LL 13
#define WM_KEYDOWN 0x100
#define WM_KEYUP 0x101
#define WM_APPCOMMAND 0x319
#define APPCOMMAND_VOLUME_MUTE 8
#define LLKHF_UP 0x80

typedef struct { int32_t vkCode, scanCode, flags, time, dwExtraInfo; } KBDLLHOOKSTRUCT;
typedef int32_t (*HOOKPROC)(int32_t nCode, int32_t wParam, KBDLLHOOKSTRUCT *lParam);

static HOOKPROC hook;
static int32_t hook_handle, last_handle, muted;

static void say(const char *text)
{
    printf("%s\n", text);
    fflush(stdout);
}

int32_t SetWindowsHookEx(int32_t idHook, HOOKPROC lpfn, void *hMod, int32_t dwThreadId)
{
    if (idHook != WH_KEYBOARD_LL || lpfn == NULL)
        return 0;
    hook = lpfn;
    hook_handle = ++last_handle;
    say("hook set");
    return hook_handle;
}

int32_t UnhookWindowsHookEx(int32_t hhk)
{
    if (hook == NULL || hhk != hook_handle)
        return 0;
    hook = NULL;
    hook_handle = 0;
    say("hook removed");
    return 1;
}

intptr_t CallNextHookEx(void *hhk, int32_t nCode, int32_t wParam, KBDLLHOOKSTRUCT *lParam)
{
    return 0;
}

intptr_t SendMessage(void *hWnd, uint32_t Msg, intptr_t wParam, intptr_t lParam)
{
    if (Msg == WM_APPCOMMAND && ((lParam >> 16) & 0x0FFF) == APPCOMMAND_VOLUME_MUTE) {
        muted = !muted;
        say(muted ? "volume muted" : "volume unmuted");
        return 1;
    }
    return 0;
}

/* Returns what the hook returns (nonzero swallows the key), or -1 when no hook is set. */
int32_t StandInKeyEvent(int32_t vkCode, int32_t flags)
{
    KBDLLHOOKSTRUCT key = { vkCode, 0, flags, 0, 0 };
    if (hook == NULL)
        return -1;
    return hook(0, (flags & LLKHF_UP) ? WM_KEYUP : WM_KEYDOWN, &key);
}

int32_t StandInVolumeMuted(void)
{
    return muted;
}
