/* Stand-in for the three Windows user32 calls the plug-in makes (PostMessageA, SetWindowLongA, CallWindowProcA): posted messages go, in the order posted, to the procedure installed for their window. */
#include <pthread.h>
#include <stdlib.h>

#define GWL_WNDPROC (-4)

typedef int (*wndproc_t)(int hwnd, int msg, int wparam, int lparam);

/* Procedures are handed out as 32-bit tokens (index + 1 in procs), as the callers keep them in
   32-bit integers; 0 stands for no procedure. */
static wndproc_t *procs;
static int proc_count, proc_cap;

struct window { int hwnd; int token; };
static struct window *windows;
static int window_count, window_cap;

struct message { int hwnd, msg, wparam, lparam; struct message *next; };
static struct message *head, *tail;
static int delivering;

static pthread_mutex_t lock = PTHREAD_MUTEX_INITIALIZER;

static int grow(void **items, int *cap, int count, size_t size)
{
    if (count < *cap) return 1;
    int new_cap = *cap ? *cap * 2 : 8;
    void *p = realloc(*items, new_cap * size);
    if (!p) return 0;
    *items = p;
    *cap = new_cap;
    return 1;
}

static int token_of(wndproc_t proc)
{
    for (int i = 0; i < proc_count; i++)
        if (procs[i] == proc) return i + 1;
    if (!grow((void **)&procs, &proc_cap, proc_count, sizeof *procs)) return 0;
    procs[proc_count++] = proc;
    return proc_count;
}

static wndproc_t proc_of(int token)
{
    return token > 0 && token <= proc_count ? procs[token - 1] : NULL;
}

static struct window *find_window(int hwnd)
{
    for (int i = 0; i < window_count; i++)
        if (windows[i].hwnd == hwnd) return &windows[i];
    return NULL;
}

/* Installs proc as the window procedure of hwnd (GWL_WNDPROC only) and returns the one before
   it, 0 if there was none. */
int SetWindowLongA(int hwnd, int nIndex, wndproc_t proc)
{
    if (nIndex != GWL_WNDPROC) return 0;
    pthread_mutex_lock(&lock);
    int previous = 0;
    struct window *w = find_window(hwnd);
    if (!w && grow((void **)&windows, &window_cap, window_count, sizeof *windows)) {
        w = &windows[window_count++];
        w->hwnd = hwnd;
        w->token = 0;
    }
    if (w) {
        previous = w->token;
        w->token = proc ? token_of(proc) : 0;
    }
    pthread_mutex_unlock(&lock);
    return previous;
}

/* Calls the procedure a SetWindowLongA returned; 0 when there was none. */
int CallWindowProcA(int prev, int hwnd, int msg, int wparam, int lparam)
{
    pthread_mutex_lock(&lock);
    wndproc_t proc = proc_of(prev);
    pthread_mutex_unlock(&lock);
    return proc ? proc(hwnd, msg, wparam, lparam) : 0;
}

/* Queues the message. If no thread is delivering, this one delivers the queue in order until it
   is empty, so a message posted while a procedure runs is delivered after it returns. A message
   for a window without a procedure is dropped. */
int PostMessageA(int hwnd, int msg, int wparam, int lparam)
{
    struct message *m = malloc(sizeof *m);
    if (!m) return 0;
    m->hwnd = hwnd; m->msg = msg; m->wparam = wparam; m->lparam = lparam; m->next = NULL;

    pthread_mutex_lock(&lock);
    if (tail) tail->next = m; else head = m;
    tail = m;
    if (delivering) {
        pthread_mutex_unlock(&lock);
        return 1;
    }
    delivering = 1;
    while (head) {
        m = head;
        head = m->next;
        if (!head) tail = NULL;
        struct window *w = find_window(m->hwnd);
        wndproc_t proc = w ? proc_of(w->token) : NULL;
        pthread_mutex_unlock(&lock);
        if (proc) proc(m->hwnd, m->msg, m->wparam, m->lparam);
        free(m);
        pthread_mutex_lock(&lock);
    }
    delivering = 0;
    pthread_mutex_unlock(&lock);
    return 1;
}
