/*
 * Stand-in for the Windows DLL user32.dll, which Linux lacks: only the functions that Kalk calls.
 * A 256-byte key state, read by GetKeyState and GetKeyboardState; keybd_event presses or releases
 * a key in it and calls the installed low-level keyboard hooks as Windows does; SetWindowsHookEx,
 * CallNextHookEx and UnhookWindowsHookEx keep and drop those hooks. Built as libuser32.so, which
 * Mono loads for DllImport("user32.dll").
 */
#include <stdint.h>
#include <string.h>

#define WH_KEYBOARD_LL 13
#define WM_KEYDOWN 0x0100
#define WM_KEYUP 0x0101
#define KEYEVENTF_KEYUP 0x0002
#define MAX_HOOKS 16

typedef intptr_t (*HOOKPROC)(int code, uintptr_t wParam, intptr_t lParam);

typedef struct
{
    uint32_t vkCode;
    uint32_t scanCode;
    uint32_t flags;
    uint32_t time;
    uintptr_t dwExtraInfo;
} KBDLLHOOKSTRUCT;

/* Bit 0x80 of a key's byte is set while it is down, bit 0x01 toggles on each press. */
static unsigned char key_state[256];
/* Installed hooks, oldest first; a hook's handle is its procedure. */
static HOOKPROC hooks[MAX_HOOKS];
static int hook_count;

short GetKeyState(int key)
{
    unsigned char state = key_state[key & 0xff];
    return (short)(((state & 0x80) ? 0x8000 : 0) | (state & 0x01));
}

int GetKeyboardState(unsigned char *state)
{
    memcpy(state, key_state, sizeof key_state);
    return 1;
}

static int find_hook(intptr_t hook)
{
    for (int i = 0; i < hook_count; i++)
    {
        if ((intptr_t)hooks[i] == hook)
        {
            return i;
        }
    }
    return -1;
}

intptr_t SetWindowsHookEx(int id, HOOKPROC proc, void *module, uint32_t thread)
{
    if (id != WH_KEYBOARD_LL || proc == NULL || hook_count == MAX_HOOKS)
    {
        return 0;
    }
    hooks[hook_count++] = proc;
    return (intptr_t)proc;
}

int UnhookWindowsHookEx(intptr_t hook)
{
    int i = find_hook(hook);
    if (i < 0)
    {
        return 0;
    }
    hook_count--;
    memmove(hooks + i, hooks + i + 1, (hook_count - i) * sizeof hooks[0]);
    return 1;
}

/* The newest hook is called first; each passes the event on to the one installed before it. */
intptr_t CallNextHookEx(intptr_t hook, int code, uintptr_t wParam, intptr_t lParam)
{
    int i = find_hook(hook);
    return i > 0 ? hooks[i - 1](code, wParam, lParam) : 0;
}

void keybd_event(unsigned char vk, unsigned char scan, uint32_t flags, uintptr_t extraInfo)
{
    KBDLLHOOKSTRUCT info = { vk, scan, 0, 0, extraInfo };
    int up = (flags & KEYEVENTF_KEYUP) != 0;
    key_state[vk] = up ? key_state[vk] & ~0x80 : (key_state[vk] | 0x80) ^ 0x01;
    if (hook_count > 0)
    {
        hooks[hook_count - 1](0, up ? WM_KEYUP : WM_KEYDOWN, (intptr_t)&info);
    }
}
