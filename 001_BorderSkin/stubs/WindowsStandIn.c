/*
 * WindowsStandIn.c - a stand-in for Windows' user32, msimg32, shell32 and the
 * BorderSkin window hook (BorderSkinHook.dll), for running BorderSkin under
 * Mono on Linux.
 *
 * It keeps a table of pretend windows, driven by typed commands (one a line on
 * standard input once the hook is installed, or through HostCommand), and
 * reports their changes to the hook callback with the hook's message numbers.
 * It is not a renderer: AlphaBlend only hands on to libgdiplus' BitBlt.
 *
 * Build: gcc -shared -fPIC -O1 -o libuser32.so WindowsStandIn.c -ldl -lpthread
 * and hard-link the result as libmsimg32.so, libshell32.so and libBorderSkinHook.so.
 * Links, not copies: separate copies would each be loaded with their own table.
 */
#include <ctype.h>
#include <dlfcn.h>
#include <pthread.h>
#include <stddef.h>
#include <stdint.h>
#include <stdio.h>
#include <string.h>
#include <termios.h>

/* The hook's message numbers, as the callback receives them. */
enum {
    TITLE_CHANGING = 12, ACTIVATING = 32769, ICON_CHANGING = 32771, CLOSED = 32772,
    MAXIMIZED = 32773, SIZE_CHANGING = 32774, LOCATION_CHANGING = 32775,
    DEACTIVATING = 32777, VISIBLE_CHANGING = 32778, ENABLED_CHANGING = 32779,
    SIZE_MOVE_BEGINS = 32780, SIZE_MOVE_ENDS = 32781, SYS_COMMAND_DRAG = 32782
};
enum { SWP_NOSIZE = 1, SWP_NOMOVE = 2 };
enum { HOOK_COMMAND = 32768, WM_SYSCOMMAND = 0x0112, WM_COPYDATA = 0x004A };
enum show_state { MAXIMISE, MINIMISE, RESTORE };
enum { MAX_WINDOWS = 64, TEXT_MAX = 256, COMMAND_MAX = 1024 };

typedef int (*hook_proc)(int message, intptr_t window, intptr_t extended_data);

struct window {
    int in_use, id;
    char class_name[TEXT_MAX], title[TEXT_MAX];
    struct rect { int x, y, w, h; } bounds, restore;
    int visible, minimised, maximised, enabled;
    int border_removed, menu_bar_hidden, address_bar_hidden;
};

struct copy_data {
    intptr_t dwData;
    int cbData;
    void *lpData;
};

struct shfileinfo {
    void *hIcon;
    int iIcon;
    unsigned dwAttributes;
    char szDisplayName[260];
    char szTypeName[80];
};

/* The lock guards the table, the active id and the callback; it is never held
 * while calling the callback, which calls back into this file. */
static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;
static struct window windows[MAX_WINDOWS];
static intptr_t active_id;
static hook_proc callback;

/* The window with this handle, or NULL. The caller holds the lock. */
static struct window *find(intptr_t handle)
{
    for (int i = 0; i < MAX_WINDOWS; i++)
        if (windows[i].in_use && windows[i].id == handle)
            return &windows[i];
    return NULL;
}

/* Locks and returns the window with this handle, or returns NULL unlocked. */
static struct window *lock_window(intptr_t handle)
{
    pthread_mutex_lock(&lock);
    struct window *w = find(handle);
    if (!w)
        pthread_mutex_unlock(&lock);
    return w;
}

/* The window's int field at OFFSET; 0 for an unknown window. */
static int get_field(intptr_t handle, size_t offset)
{
    struct window *w = lock_window(handle);
    if (!w)
        return 0;
    int value = *(int *)((char *)w + offset);
    pthread_mutex_unlock(&lock);
    return value;
}

/* Sets the window's int field at OFFSET; returns 0 for an unknown window, else 1. */
static int set_field(intptr_t handle, size_t offset, int value)
{
    struct window *w = lock_window(handle);
    if (!w)
        return 0;
    *(int *)((char *)w + offset) = value;
    pthread_mutex_unlock(&lock);
    return 1;
}

/* Two signed 16-bit words in one value, LOW in the low word. */
static intptr_t pack(int low, int high)
{
    return (intptr_t)(int32_t)(((uint32_t)(uint16_t)high << 16) | (uint16_t)low);
}

/* Delivers one event; *result becomes its Result if a callback took it. */
static void report(int message, intptr_t id, intptr_t data, int *result)
{
    pthread_mutex_lock(&lock);
    hook_proc cb = callback;
    pthread_mutex_unlock(&lock);
    if (cb)
        *result = cb(message, id, data);
}

/* The operations behind the commands: each returns an error text or NULL. */
static const char *const UNKNOWN = "unknown window";

static const char *op_activate(intptr_t id, int *result)
{
    if (!lock_window(id))
        return UNKNOWN;
    intptr_t previous = active_id;
    int deactivate = previous != id && find(previous) != NULL;
    active_id = id;
    pthread_mutex_unlock(&lock);
    if (deactivate)
        report(DEACTIVATING, previous, id, result);
    report(ACTIVATING, id, 0, result);
    return NULL;
}

static const char *op_open(int id, const char *class_name, int x, int y,
                           int w, int h, const char *title, int *result)
{
    if (id <= 0)
        return "window ids start at 1";
    pthread_mutex_lock(&lock);
    struct window *slot = NULL;
    for (int i = 0; i < MAX_WINDOWS && !slot; i++)
        if (!windows[i].in_use)
            slot = &windows[i];
    const char *error = find(id) ? "window already open" : !slot ? "table full" : NULL;
    if (!error) {
        *slot = (struct window){ .in_use = 1, .id = id, .bounds = { x, y, w, h },
                                 .visible = 1, .enabled = 1 };
        snprintf(slot->class_name, TEXT_MAX, "%s", class_name);
        snprintf(slot->title, TEXT_MAX, "%s", title);
    }
    pthread_mutex_unlock(&lock);
    if (error)
        return error;
    report(VISIBLE_CHANGING, id, 1, result);
    return op_activate(id, result);
}

static const char *op_title(intptr_t id, const char *text, int *result)
{
    char copy[TEXT_MAX];
    struct window *w = lock_window(id);
    if (!w)
        return UNKNOWN;
    snprintf(w->title, TEXT_MAX, "%s", text);
    memcpy(copy, w->title, TEXT_MAX);
    pthread_mutex_unlock(&lock);
    report(TITLE_CHANGING, id, (intptr_t)copy, result);
    return NULL;
}

static const char *op_position(intptr_t id, int x, int y, int w, int h,
                               unsigned flags, int *result)
{
    struct window *win = lock_window(id);
    if (!win)
        return UNKNOWN;
    if (!(flags & SWP_NOMOVE)) {
        win->bounds.x = x;
        win->bounds.y = y;
    }
    if (!(flags & SWP_NOSIZE)) {
        win->bounds.w = w;
        win->bounds.h = h;
    }
    pthread_mutex_unlock(&lock);
    if (!(flags & SWP_NOMOVE))
        report(LOCATION_CHANGING, id, pack(x, y), result);
    if (!(flags & SWP_NOSIZE))
        report(SIZE_CHANGING, id, pack(w, h), result);
    return NULL;
}

/* Sets the window's flag at OFFSET and reports MESSAGE with the new value. */
static const char *op_flag(intptr_t id, size_t offset, int value, int message, int *result)
{
    if (value != 0 && value != 1)
        return "expected 0 or 1";
    if (!set_field(id, offset, value))
        return UNKNOWN;
    report(message, id, value, result);
    return NULL;
}

static const char *op_show_state(intptr_t id, enum show_state how, int *result)
{
    struct window *w = lock_window(id);
    if (!w)
        return UNKNOWN;
    if (how == MAXIMISE && !w->maximised)
        w->restore = w->bounds;
    else if (how == RESTORE && w->maximised)
        w->bounds = w->restore;
    w->minimised = how == MINIMISE;
    if (how != MINIMISE)
        w->maximised = how == MAXIMISE;
    pthread_mutex_unlock(&lock);
    report(MAXIMIZED, id, 0, result);
    return NULL;
}

/* Reports FIRST and then SECOND (if nonzero) for the window, changing nothing. */
static const char *op_notify(intptr_t id, int first, int second, int *result)
{
    if (!lock_window(id))
        return UNKNOWN;
    pthread_mutex_unlock(&lock);
    report(first, id, 0, result);
    if (second)
        report(second, id, 0, result);
    return NULL;
}

static const char *op_close(intptr_t id, int *result)
{
    const char *error = op_notify(id, CLOSED, 0, result);
    if (error)
        return error;
    pthread_mutex_lock(&lock);
    struct window *w = find(id);
    if (w)
        w->in_use = 0;
    if (active_id == id)
        active_id = 0;
    pthread_mutex_unlock(&lock);
    return NULL;
}

static void list(void)
{
    pthread_mutex_lock(&lock);
    for (int i = 0; i < MAX_WINDOWS; i++) {
        const struct window *w = &windows[i];
        if (w->in_use)
            printf("%d %s %d %d %d %d visible=%d min=%d max=%d enabled=%d border=%s"
                   " menubar=%s addressbar=%s active=%d title=%s\n",
                   w->id, w->class_name, w->bounds.x, w->bounds.y, w->bounds.w, w->bounds.h,
                   w->visible, w->minimised, w->maximised, w->enabled,
                   w->border_removed ? "removed" : "own",
                   w->menu_bar_hidden ? "hidden" : "shown",
                   w->address_bar_hidden ? "hidden" : "shown",
                   w->id == active_id, w->title);
    }
    printf("end\n");
    fflush(stdout);
    pthread_mutex_unlock(&lock);
}

/* The text after the first N characters of ARGS if they end a word, else NULL. */
static const char *rest(const char *args, int n)
{
    if (args[n] != '\0' && !isspace((unsigned char)args[n]))
        return NULL;
    return args + n + strspn(args + n, " \t");
}

static int at_end(const char *args, int n)
{
    const char *r = rest(args, n);
    return r && *r == '\0';
}

void HostCommand(const char *line)
{
    char buf[COMMAND_MAX], verb[16], class_name[TEXT_MAX];
    int id, a, b, c, d, n, result = 0;
    const char *error, *text;

    snprintf(buf, sizeof buf, "%s", line);
    buf[strcspn(buf, "\r\n")] = '\0';
    if (sscanf(buf, "%15s%n", verb, &n) != 1)
        return;
    const char *args = buf + n + strspn(buf + n, " \t");
    if (!strcmp(verb, "list") && *args == '\0') {
        list();
        return;
    }
    if (!strcmp(verb, "open")
        && sscanf(args, "%d %255s %d %d %d %d%n", &id, class_name, &a, &b, &c, &d, &n) == 6
        && (text = rest(args, n)))
        error = op_open(id, class_name, a, b, c, d, text, &result);
    else if (!strcmp(verb, "title") && sscanf(args, "%d%n", &id, &n) == 1
             && (text = rest(args, n)))
        error = op_title(id, text, &result);
    else if (!strcmp(verb, "move") && sscanf(args, "%d %d %d%n", &id, &a, &b, &n) == 3
             && at_end(args, n))
        error = op_position(id, a, b, 0, 0, SWP_NOSIZE, &result);
    else if (!strcmp(verb, "size") && sscanf(args, "%d %d %d%n", &id, &a, &b, &n) == 3
             && at_end(args, n))
        error = op_position(id, 0, 0, a, b, SWP_NOMOVE, &result);
    else if (!strcmp(verb, "show") && sscanf(args, "%d %d%n", &id, &a, &n) == 2
             && at_end(args, n))
        error = op_flag(id, offsetof(struct window, visible), a, VISIBLE_CHANGING, &result);
    else if (!strcmp(verb, "enable") && sscanf(args, "%d %d%n", &id, &a, &n) == 2
             && at_end(args, n))
        error = op_flag(id, offsetof(struct window, enabled), a, ENABLED_CHANGING, &result);
    else if (!strcmp(verb, "icon") && sscanf(args, "%d %d%n", &id, &a, &n) == 2
             && at_end(args, n))
        error = a != 0 ? "only icon 0 is known" : op_notify(id, ICON_CHANGING, 0, &result);
    else if (sscanf(args, "%d%n", &id, &n) != 1 || !at_end(args, n))
        error = "bad command";
    else if (!strcmp(verb, "activate"))
        error = op_activate(id, &result);
    else if (!strcmp(verb, "max"))
        error = op_show_state(id, MAXIMISE, &result);
    else if (!strcmp(verb, "min"))
        error = op_show_state(id, MINIMISE, &result);
    else if (!strcmp(verb, "restore"))
        error = op_show_state(id, RESTORE, &result);
    else if (!strcmp(verb, "drag"))
        error = op_notify(id, SYS_COMMAND_DRAG, SIZE_MOVE_BEGINS, &result);
    else if (!strcmp(verb, "drop"))
        error = op_notify(id, SIZE_MOVE_ENDS, 0, &result);
    else if (!strcmp(verb, "close"))
        error = op_close(id, &result);
    else
        error = "bad command";
    if (error)
        printf("error: %s\n", error);
    else
        printf("%d\n", result);
    fflush(stdout);
}

static void *read_commands(void *unused)
{
    char line[COMMAND_MAX];
    (void)unused;
    while (fgets(line, sizeof line, stdin))
        HostCommand(line);
    return NULL;
}

static void start_reader(void)
{
    pthread_t thread;
    struct termios terminal;
    /* Mono's console set-up turns off a terminal's echo and line editing: commands are typed lines. */
    if (tcgetattr(0, &terminal) == 0) {
        terminal.c_lflag |= ICANON | ECHO;
        tcsetattr(0, TCSANOW, &terminal);
    }
    if (pthread_create(&thread, NULL, read_commands, NULL) == 0)
        pthread_detach(thread);
}

int InstallHook(hook_proc cb)
{
    static pthread_once_t once = PTHREAD_ONCE_INIT;
    pthread_mutex_lock(&lock);
    callback = cb;
    pthread_mutex_unlock(&lock);
    pthread_once(&once, start_reader);
    return 1;
}

int RemoveHook(void)
{
    pthread_mutex_lock(&lock);
    callback = NULL;
    pthread_mutex_unlock(&lock);
    return 1;
}

typedef int (*bitblt_proc)(void *, int, int, int, int, void *, int, int, uint32_t);
static bitblt_proc bitblt;

static void load_bitblt(void)
{
    void *gdiplus = dlopen("libgdiplus.so.0", RTLD_LAZY);
    if (gdiplus)
        *(void **)&bitblt = dlsym(gdiplus, "BitBlt");
}

int AlphaBlend(void *hdcDest, int xDest, int yDest, int wDest, int hDest,
               void *hdcSrc, int xSrc, int ySrc, int wSrc, int hSrc, uint32_t blend)
{
    static pthread_once_t once = PTHREAD_ONCE_INIT;
    (void)wSrc, (void)hSrc, (void)blend;
    pthread_once(&once, load_bitblt);
    return bitblt && bitblt(hdcDest, xDest, yDest, wDest, hDest, hdcSrc, xSrc, ySrc,
                            0x00CC0020) ? 1 : 0;
}

/* Copies the window's text at OFFSET as GetWindowText does. */
static int copy_text(intptr_t handle, size_t offset, char *buf, int max)
{
    struct window *w = max > 0 ? lock_window(handle) : NULL;
    if (!w)
        return 0;
    int length = snprintf(buf, max, "%s", (char *)w + offset);
    pthread_mutex_unlock(&lock);
    return length < max ? length : max - 1;
}

int GetWindowText(intptr_t hWnd, char *buf, int max)
{
    return copy_text(hWnd, offsetof(struct window, title), buf, max);
}

int GetClassName(intptr_t hWnd, char *buf, int max)
{
    return copy_text(hWnd, offsetof(struct window, class_name), buf, max);
}

int GetWindowRect(intptr_t hWnd, int *rect)
{
    struct window *w = lock_window(hWnd);
    if (!w)
        return 0;
    rect[0] = w->bounds.x;
    rect[1] = w->bounds.y;
    rect[2] = w->bounds.x + w->bounds.w;
    rect[3] = w->bounds.y + w->bounds.h;
    pthread_mutex_unlock(&lock);
    return 1;
}

int SetWindowPos(intptr_t hWnd, intptr_t after, int x, int y, int cx, int cy, unsigned flags)
{
    int result;
    (void)after;
    return !op_position(hWnd, x, y, cx, cy, flags, &result);
}

int IsWindowVisible(intptr_t hWnd) { return get_field(hWnd, offsetof(struct window, visible)); }
int IsIconic(intptr_t hWnd) { return get_field(hWnd, offsetof(struct window, minimised)); }
int IsZoomed(intptr_t hWnd) { return get_field(hWnd, offsetof(struct window, maximised)); }
int IsWindowEnabled(intptr_t hWnd) { return get_field(hWnd, offsetof(struct window, enabled)); }

intptr_t SendMessage(intptr_t hWnd, int msg, intptr_t wParam, intptr_t lParam)
{
    int result;
    if (msg == HOOK_COMMAND) {
        switch (wParam) {
        case 1: return set_field(hWnd, offsetof(struct window, border_removed), lParam != 0);
        case 3: return set_field(hWnd, offsetof(struct window, menu_bar_hidden), lParam != 0);
        case 4: return set_field(hWnd, offsetof(struct window, address_bar_hidden), lParam != 0);
        }
        return 0;
    }
    if (msg == WM_SYSCOMMAND) {
        switch (wParam & 0xFFF0) {
        case 0xF060: op_close(hWnd, &result); break;
        case 0xF020: op_show_state(hWnd, MINIMISE, &result); break;
        case 0xF030: op_show_state(hWnd, MAXIMISE, &result); break;
        case 0xF120: op_show_state(hWnd, RESTORE, &result); break;
        case 0xF010: op_notify(hWnd, SYS_COMMAND_DRAG, SIZE_MOVE_BEGINS, &result); break;
        }
        return 0;
    }
    const struct copy_data *data = (const struct copy_data *)lParam;
    if (msg == WM_COPYDATA && data && data->dwData == 2) {
        char title[TEXT_MAX];
        snprintf(title, sizeof title, "%.*s", data->cbData > 0 ? data->cbData : 0,
                 data->lpData ? (const char *)data->lpData : "");
        return !op_title(hWnd, title, &result);
    }
    return 0;
}

intptr_t SHGetFileInfo(const char *path, unsigned attrs, struct shfileinfo *info,
                       unsigned size, unsigned flags)
{
    (void)attrs, (void)size, (void)flags;
    if (!path || !info)
        return 0;
    size_t end = strlen(path);
    if (end > 1 && strchr("\\/", path[end - 1]))
        end--;
    size_t start = end;
    while (start > 0 && !strchr("\\/", path[start - 1]))
        start--;
    if (start == end) { /* a bare root such as "/" names itself */
        start = 0;
        end = strlen(path);
    }
    memset(info, 0, sizeof *info);
    snprintf(info->szDisplayName, sizeof info->szDisplayName, "%.*s",
             (int)(end - start), path + start);
    return 1;
}
