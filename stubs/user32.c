/*
 * Stand-in for Windows' User32 and Kernel32 on X11: not part of Windows and not a copy of it.
 * ssPlus calls these functions through DllImport("User32") and DllImport("Kernel32"); on this
 * machine Mono finds them in bin/libUser32.so and bin/libKernel32.so (the same code) through
 * LD_LIBRARY_PATH. Each one does its work on the X server named by DISPLAY. Handles are X windows.
 */
#include <X11/Xlib.h>
#include <X11/Xproto.h>
#include <X11/extensions/record.h>
#include <poll.h>
#include <pthread.h>
#include <stdint.h>

#define WH_MOUSE_LL 14
#define HC_ACTION 0
#define GW_CHILD 5
#define WM_MOUSEMOVE 0x200
#define WM_LBUTTONDOWN 0x201
#define WM_RBUTTONDOWN 0x204
#define WM_MBUTTONDOWN 0x207
#define WM_MOUSEWHEEL 0x20A
#define WHEEL_DELTA 120

typedef intptr_t (*HOOKPROC)(int code, intptr_t wParam, intptr_t lParam);

typedef struct {
    int32_t x, y, mouseData, flags, time;
    intptr_t dwExtraInfo;
} MSLLHOOKSTRUCT;

typedef struct { int32_t left, top, right, bottom; } RECT;

/* The one low-level mouse hook: its procedure, its two connections and its thread. */
static HOOKPROC hook_proc;
static Display *control, *data;
static XRecordContext context;
static pthread_t thread;
static volatile int recording;

static void post(int message, const xEvent *ev, int mouseData)
{
    MSLLHOOKSTRUCT s = { ev->u.keyButtonPointer.rootX, ev->u.keyButtonPointer.rootY,
                         mouseData, 0, (int32_t)ev->u.keyButtonPointer.time, 0 };
    hook_proc(HC_ACTION, message, (intptr_t)&s);
}

/* Turns a recorded pointer event into the message a Windows hook would get. */
static void on_record(XPointer closure, XRecordInterceptData *d)
{
    if (d->category == XRecordFromServer) {
        const xEvent *ev = (const xEvent *)d->data;
        int type = ev->u.u.type & 0x7f, button = ev->u.u.detail;
        int up = (type == ButtonRelease);
        if (type == MotionNotify)
            post(WM_MOUSEMOVE, ev, 0);
        else if (button == 1)
            post(WM_LBUTTONDOWN + up, ev, 0);
        else if (button == 2)
            post(WM_MBUTTONDOWN + up, ev, 0);
        else if (button == 3)
            post(WM_RBUTTONDOWN + up, ev, 0);
        else if ((button == 4 || button == 5) && !up)
            post(WM_MOUSEWHEEL, ev, (int32_t)((uint32_t)(button == 4 ? WHEEL_DELTA : -WHEEL_DELTA) << 16));
    }
    XRecordFreeData(d);
}

static void *record(void *arg)
{
    XRecordEnableContextAsync(data, context, on_record, NULL);
    while (recording) {
        struct pollfd p = { ConnectionNumber(data), POLLIN, 0 };
        poll(&p, 1, 50);
        XRecordProcessReplies(data);
    }
    return NULL;
}

intptr_t SetWindowsHookEx(int id, HOOKPROC proc, intptr_t hmod, int threadId)
{
    if (id != WH_MOUSE_LL || recording)
        return 0;
    control = XOpenDisplay(NULL);
    data = XOpenDisplay(NULL);
    XRecordRange *range = XRecordAllocRange();
    if (!control || !data || !range)
        return 0;
    range->device_events.first = ButtonPress;
    range->device_events.last = MotionNotify;
    XRecordClientSpec clients = XRecordAllClients;
    context = XRecordCreateContext(control, 0, &clients, 1, &range, 1);
    XFree(range);
    XSync(control, False);
    hook_proc = proc;
    recording = 1;
    pthread_create(&thread, NULL, record, NULL);
    return (intptr_t)context;
}

int UnhookWindowsHookEx(intptr_t hhk)
{
    if (!recording)
        return 0;
    recording = 0;
    pthread_join(thread, NULL);
    XRecordDisableContext(control, context);
    XRecordFreeContext(control, context);
    XCloseDisplay(control);
    XCloseDisplay(data);
    return 1;
}

intptr_t CallNextHookEx(intptr_t hhk, int code, intptr_t wParam, intptr_t lParam)
{
    return 0;
}

intptr_t GetModuleHandle(const char *moduleName)
{
    return 1;
}

/* Moves child's outermost window below the root (Mono's frame around its client window) into parent. */
intptr_t SetParent(intptr_t child, intptr_t parent)
{
    Display *d = XOpenDisplay(NULL);
    Window w = (Window)child, root, up = 0, *kids;
    unsigned int n;
    while (XQueryTree(d, w, &root, &up, &kids, &n)) {
        if (kids)
            XFree(kids);
        if (up == root)
            break;
        w = up;
    }
    XReparentWindow(d, w, (Window)parent, 0, 0);
    XCloseDisplay(d);
    return (intptr_t)up;
}

int GetClientRect(intptr_t hWnd, RECT *rc)
{
    Display *d = XOpenDisplay(NULL);
    XWindowAttributes a;
    int ok = XGetWindowAttributes(d, (Window)hWnd, &a);
    XCloseDisplay(d);
    rc->left = rc->top = 0;
    rc->right = ok ? a.width : 0;
    rc->bottom = ok ? a.height : 0;
    return ok != 0;
}

/* X windows have no Win32 style. */
int GetWindowLong(intptr_t hWnd, int nIndex)
{
    return 0;
}

int SetWindowLong(intptr_t hWnd, int nIndex, int dwNewLong)
{
    return 0;
}

/* GW_CHILD: the topmost child of hWnd, or 0. */
intptr_t GetWindow(intptr_t hWnd, unsigned int uCmd)
{
    Display *d = XOpenDisplay(NULL);
    Window root, up, *kids = NULL, w = 0;
    unsigned int n = 0;
    if (uCmd == GW_CHILD && XQueryTree(d, (Window)hWnd, &root, &up, &kids, &n) && n > 0)
        w = kids[n - 1];
    if (kids)
        XFree(kids);
    XCloseDisplay(d);
    return (intptr_t)w;
}
