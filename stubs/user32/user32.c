/*
 * Stand-in for Windows' user32.dll, which does not exist here. A Mono dllmap puts this library in
 * place of user32.dll for CalmeMex.Windows. It implements only the functions that CalmeMex.Windows
 * calls, on the X display: windows are the top-level X windows, their owning process comes from the
 * X-Resource extension, and focusing and key input are handed on to xdotool's library (libxdo).
 * Xvfb has no window manager, so a window is focused rather than activated.
 */
#include <pthread.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <unistd.h>
#include <X11/Xlib.h>
#include <X11/Xutil.h>
#include <X11/extensions/XRes.h>
#include <xdo.h>

#define GW_HWNDNEXT 2
#define GW_HWNDPREV 3
#define INPUT_KEYBOARD 1
#define KEYEVENTF_KEYUP 0x2
#define KEYEVENTF_UNICODE 0x4
#define EVENT_SYSTEM_FOREGROUND 3

typedef void (*WINEVENTPROC)(void *hook, uint32_t event, void *hwnd, int32_t idObject, int32_t idChild, uint32_t thread, uint32_t time);
typedef int (*WNDENUMPROC)(void *hwnd, void *lparam);

typedef struct
{
    uint16_t wVk;
    uint16_t wScan;
    uint32_t dwFlags;
    uint32_t time;
    uint64_t dwExtraInfo;
} KEYBDINPUT;

/* An INPUT is its type followed by a 32-byte union; where the union starts depends on how the
 * caller aligned it (Mono puts it right after the type), so it is found from the entry's size. */
typedef struct
{
    uint32_t type;
} INPUT;

static Display *display;
static xdo_t *xdo;
static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;

static int open_display(void)
{
    pthread_mutex_lock(&lock);
    if (display == NULL)
    {
        XInitThreads();
        display = XOpenDisplay(NULL);
        xdo = xdo_new(NULL);
    }
    pthread_mutex_unlock(&lock);
    return display != NULL && xdo != NULL;
}

/* The child of the root window that holds the given window. */
static Window top_level(Window window)
{
    Window root, parent, *children;
    unsigned int count;
    while (window != 0 && XQueryTree(display, window, &root, &parent, &children, &count))
    {
        if (children)
        {
            XFree(children);
        }
        if (parent == root || parent == 0)
        {
            return window;
        }
        window = parent;
    }
    return window;
}

/* The window that receives the keyboard: the focused one, else the one under the pointer. */
void *GetForegroundWindow(void)
{
    Window focus, root, child;
    int revert, x, y, wx, wy;
    unsigned int mask;
    if (!open_display())
    {
        return NULL;
    }
    XGetInputFocus(display, &focus, &revert);
    if (focus == None || focus == PointerRoot)
    {
        if (!XQueryPointer(display, DefaultRootWindow(display), &root, &child, &x, &y, &wx, &wy, &mask))
        {
            return NULL;
        }
        focus = child;
    }
    return focus == None ? NULL : (void *)top_level(focus);
}

int SetForegroundWindow(void *hwnd)
{
    if (!open_display() || hwnd == NULL)
    {
        return 0;
    }
    Window window = top_level((Window)hwnd);
    xdo_raise_window(xdo, window);
    return xdo_focus_window(xdo, window) == XDO_SUCCESS;
}

int IsWindowVisible(void *hwnd)
{
    XWindowAttributes attributes;
    if (!open_display() || hwnd == NULL || !XGetWindowAttributes(display, (Window)hwnd, &attributes))
    {
        return 0;
    }
    return attributes.map_state == IsViewable;
}

static int window_text(Window window, uint16_t *buffer, int max)
{
    XTextProperty property;
    char **list = NULL;
    int count = 0, length = 0;
    if (!XGetWMName(display, window, &property))
    {
        return 0;
    }
    if (Xutf8TextPropertyToTextList(display, &property, &list, &count) >= Success && count > 0 && list[0])
    {
        /* UTF-8 to UTF-16, characters of the basic plane only. */
        const unsigned char *text = (const unsigned char *)list[0];
        while (*text)
        {
            uint32_t c = *text++;
            if (c >= 0xE0 && text[0] && text[1])
            {
                c = ((c & 0x0F) << 12) | ((text[0] & 0x3F) << 6) | (text[1] & 0x3F);
                text += 2;
            }
            else if (c >= 0xC0 && text[0])
            {
                c = ((c & 0x1F) << 6) | (text[0] & 0x3F);
                text += 1;
            }
            if (buffer != NULL && length < max - 1)
            {
                buffer[length] = (uint16_t)c;
            }
            length++;
        }
        XFreeStringList(list);
    }
    XFree(property.value);
    if (buffer != NULL && max > 0)
    {
        length = length < max - 1 ? length : max - 1;
        buffer[length] = 0;
    }
    return length;
}

int GetWindowTextW(void *hwnd, uint16_t *buffer, int max)
{
    return open_display() && hwnd != NULL ? window_text((Window)hwnd, buffer, max) : 0;
}

int GetWindowText(void *hwnd, uint16_t *buffer, int max)
{
    return GetWindowTextW(hwnd, buffer, max);
}

int GetWindowTextLengthW(void *hwnd)
{
    return open_display() && hwnd != NULL ? window_text((Window)hwnd, NULL, 0) : 0;
}

int GetWindowTextLength(void *hwnd)
{
    return GetWindowTextLengthW(hwnd);
}

/* The process that owns a window, as the X server knows its client. */
uint32_t GetWindowThreadProcessId(void *hwnd, uint32_t *processId)
{
    XResClientIdSpec spec;
    XResClientIdValue *values = NULL;
    long count = 0;
    pid_t pid = -1;
    if (processId)
    {
        *processId = 0;
    }
    if (!open_display() || hwnd == NULL)
    {
        return 0;
    }
    spec.client = (Window)hwnd;
    spec.mask = XRES_CLIENT_ID_PID_MASK;
    if (XResQueryClientIds(display, 1, &spec, &count, &values) == Success)
    {
        for (long i = 0; i < count && pid < 0; i++)
        {
            pid = XResGetClientPid(&values[i]);
        }
        XResClientIdsDestroy(count, values);
    }
    if (pid <= 0)
    {
        return 0;
    }
    if (processId)
    {
        *processId = (uint32_t)pid;
    }
    return (uint32_t)pid;
}

/* Top-level windows from the top of the stacking order down. */
int EnumWindows(WNDENUMPROC callback, void *lparam)
{
    Window root, parent, *children;
    unsigned int count;
    if (!open_display() || !XQueryTree(display, DefaultRootWindow(display), &root, &parent, &children, &count))
    {
        return 0;
    }
    for (int i = (int)count - 1; i >= 0; i--)
    {
        if (!callback((void *)children[i], lparam))
        {
            break;
        }
    }
    if (children)
    {
        XFree(children);
    }
    return 1;
}

void *GetWindow(void *hwnd, uint32_t command)
{
    Window root, parent, *children, result = 0;
    unsigned int count;
    if (!open_display() || hwnd == NULL || !XQueryTree(display, DefaultRootWindow(display), &root, &parent, &children, &count))
    {
        return NULL;
    }
    Window window = top_level((Window)hwnd);
    for (unsigned int i = 0; i < count; i++)
    {
        if (children[i] != window)
        {
            continue;
        }
        /* The X list runs from the bottom up; the next window in Windows' terms lies below. */
        if (command == GW_HWNDNEXT && i > 0)
        {
            result = children[i - 1];
        }
        else if (command == GW_HWNDPREV && i + 1 < count)
        {
            result = children[i + 1];
        }
    }
    if (children)
    {
        XFree(children);
    }
    return (void *)result;
}

static const char *key_name(uint16_t vk)
{
    static char letter[2];
    switch (vk)
    {
    case 0x08: return "BackSpace";
    case 0x09: return "Tab";
    case 0x0D: return "Return";
    case 0x10: return "shift";
    case 0x11: return "ctrl";
    case 0x12: return "alt";
    case 0x1B: return "Escape";
    case 0x20: return "space";
    case 0x21: return "Prior";
    case 0x22: return "Next";
    case 0x23: return "End";
    case 0x24: return "Home";
    case 0x25: return "Left";
    case 0x26: return "Up";
    case 0x27: return "Right";
    case 0x28: return "Down";
    case 0x2D: return "Insert";
    case 0x2E: return "Delete";
    }
    if (vk >= 0x70 && vk <= 0x7B)
    {
        static char function[4];
        snprintf(function, sizeof function, "F%d", vk - 0x6F);
        return function;
    }
    if ((vk >= '0' && vk <= '9') || (vk >= 'A' && vk <= 'Z'))
    {
        letter[0] = (char)(vk >= 'A' ? vk - 'A' + 'a' : vk);
        letter[1] = 0;
        return letter;
    }
    return NULL;
}

/* Keys and characters typed into the focused window, in order. */
uint32_t SendInput(uint32_t count, INPUT *inputs, int size)
{
    char text[4096];
    size_t length = 0;
    uint32_t sent = 0;
    if (!open_display())
    {
        return 0;
    }
    for (uint32_t i = 0; i <= count; i++)
    {
        INPUT *input = i < count ? (INPUT *)((char *)inputs + (size_t)i * size) : NULL;
        KEYBDINPUT *key = input ? (KEYBDINPUT *)((char *)input + size - 32) : NULL;
        int character = input && input->type == INPUT_KEYBOARD && (key->dwFlags & KEYEVENTF_UNICODE);
        if (character && !(key->dwFlags & KEYEVENTF_KEYUP) && length < sizeof text - 4)
        {
            uint16_t c = key->wScan;
            if (c < 0x80)
            {
                text[length++] = (char)c;
            }
            else if (c < 0x800)
            {
                text[length++] = (char)(0xC0 | (c >> 6));
                text[length++] = (char)(0x80 | (c & 0x3F));
            }
            else
            {
                text[length++] = (char)(0xE0 | (c >> 12));
                text[length++] = (char)(0x80 | ((c >> 6) & 0x3F));
                text[length++] = (char)(0x80 | (c & 0x3F));
            }
        }
        if ((!character || input == NULL) && length > 0)
        {
            text[length] = 0;
            xdo_enter_text_window(xdo, CURRENTWINDOW, text, 12000);
            length = 0;
        }
        if (input && input->type == INPUT_KEYBOARD && !character)
        {
            const char *name = key_name(key->wVk);
            if (name != NULL)
            {
                if (key->dwFlags & KEYEVENTF_KEYUP)
                {
                    xdo_send_keysequence_window_up(xdo, CURRENTWINDOW, name, 12000);
                }
                else
                {
                    xdo_send_keysequence_window_down(xdo, CURRENTWINDOW, name, 12000);
                }
            }
        }
        if (input)
        {
            sent++;
        }
    }
    XFlush(display);
    return sent;
}

int LockWorkStation(void)
{
    fprintf(stderr, "user32 stand-in: LockWorkStation called, the workstation would now be locked\n");
    return 1;
}

/* The foreground hook: a thread that watches the focused window and reports each change. */
typedef struct
{
    WINEVENTPROC callback;
    volatile int running;
    pthread_t thread;
} hook_t;

static void *watch_foreground(void *argument)
{
    hook_t *hook = argument;
    void *last = GetForegroundWindow();
    while (hook->running)
    {
        usleep(200000);
        void *current = GetForegroundWindow();
        if (current != last && current != NULL && hook->running)
        {
            last = current;
            hook->callback(hook, EVENT_SYSTEM_FOREGROUND, current, 0, 0, 0, 0);
        }
    }
    free(hook);
    return NULL;
}

void *SetWinEventHook(uint32_t eventMin, uint32_t eventMax, void *module, WINEVENTPROC callback, uint32_t processId, uint32_t threadId, uint32_t flags)
{
    if (!open_display() || eventMin > EVENT_SYSTEM_FOREGROUND || eventMax < EVENT_SYSTEM_FOREGROUND)
    {
        return NULL;
    }
    hook_t *hook = calloc(1, sizeof *hook);
    hook->callback = callback;
    hook->running = 1;
    pthread_create(&hook->thread, NULL, watch_foreground, hook);
    return hook;
}

int UnhookWinEvent(void *handle)
{
    hook_t *hook = handle;
    if (hook == NULL)
    {
        return 0;
    }
    /* Not joined: a callback in progress may be waiting for the thread that unhooks. The
       watching thread frees the hook when it ends. */
    hook->running = 0;
    pthread_detach(hook->thread);
    return 1;
}
