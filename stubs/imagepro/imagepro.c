/*
 * Plain stand-in for imagepro.dll, the native viewer engine (a Windows renderer that cannot be had
 * here). It shows no images: it keeps the engine's state (folders with their file lists, titles and
 * user data, the active folder, the layout, the settings), answers the viewer from it, prints every
 * change on standard error, and reports to the event-sink window the way the engine does, with
 * window messages sent synchronously: through System.Windows.Forms.XplatUI.SendMessage, called with
 * Mono's embedding API from inside the process that loaded this library.
 * Only the entry points the viewer calls. Built into libimagepro.so, which Mono finds for
 * DllImport("imagepro.dll") on LD_LIBRARY_PATH.
 */
#include <stdio.h>
#include <stdint.h>
#include <stdlib.h>
#include <string.h>
#include <mono/metadata/image.h>
#include <mono/metadata/class.h>
#include <mono/metadata/object.h>

/* The message numbers of WelroNex.MireVia.Ui.CipEventHandler. */
#define WM_CLOSE 0x0010
#define WM_IP_FOLDEROPEN 0x8001
#define WM_IP_FOLDEROPENED 0x8002
#define WM_IP_ACTIVATEFOLDER 0x8003
#define WM_IP_LAYOUTCHANGED 0x8004
#define WM_IP_TERMINATE 0x8005

#define FOLDERS 4
/* The engine's area, left, top, right, bottom (ipGetInfo 12 to 15): room for the viewer window. */
static const int area[4] = { 0, 0, 300, 600 };

struct folder {
    char *list;   /* the file list last given, as it was given */
    int images;   /* its entries between '|' */
    char *title;
    int data;
};

static struct folder folders[FOLDERS];
static int active;
static char *layout;
static intptr_t sink;   /* the event-sink window given to ipStart */
static intptr_t child;  /* the window given to ipMakeChildWindow */

static void set_text(char **field, const char *value)
{
    free(*field);
    *field = strdup(value ? value : "");
}

static int valid(int n)
{
    if (n >= 0 && n < FOLDERS)
        return 1;
    fprintf(stderr, "imagepro: no folder %d\n", n);
    return 0;
}

/* Delivers a message to a window of this process before it returns, as SendMessage does. */
static void send(intptr_t hwnd, int msg, intptr_t wparam, intptr_t lparam)
{
    static MonoMethod *method;
    MonoObject *exc = NULL;
    void *args[4] = { &hwnd, &msg, &wparam, &lparam };

    if (!hwnd)
        return;
    if (!method) {
        MonoImage *image = mono_image_loaded("System.Windows.Forms");
        MonoClass *xplatui = image ? mono_class_from_name(image, "System.Windows.Forms", "XplatUI") : NULL;
        method = xplatui ? mono_class_get_method_from_name(xplatui, "SendMessage", 4) : NULL;
        if (!method) {
            fprintf(stderr, "imagepro: XplatUI.SendMessage not found\n");
            return;
        }
    }
    mono_runtime_invoke(method, NULL, args, &exc);
    if (exc) {
        char *text = mono_string_to_utf8(mono_object_to_string(exc, NULL));
        fprintf(stderr, "imagepro: message 0x%x failed: %s\n", msg, text);
        mono_free(text);
    }
}

int ipCreate(void)
{
    int i;
    for (i = 0; i < FOLDERS; i++) {
        set_text(&folders[i].list, "");
        set_text(&folders[i].title, "");
        folders[i].images = 0;
        folders[i].data = 0;
    }
    set_text(&layout, "");
    active = 0;
    sink = child = 0;
    fprintf(stderr, "imagepro: create, %d folders\n", FOLDERS);
    return 1;
}

int ipStart(intptr_t hEventSinkWnd)
{
    sink = hEventSinkWnd;
    fprintf(stderr, "imagepro: start, events to window 0x%lx\n", (long)sink);
    return 1;
}

void ipStop(void)
{
    fprintf(stderr, "imagepro: stop\n");
    send(sink, WM_IP_TERMINATE, 0, 0);
    sink = 0;
}

/* The engine's window held the viewer window as its child, so it goes with the engine. */
void ipDestroy(void)
{
    intptr_t hwnd = child;
    fprintf(stderr, "imagepro: destroy\n");
    child = 0;
    send(hwnd, WM_CLOSE, 0, 0);
}

int ipMakeChildWindow(intptr_t hWnd, int position)
{
    child = hWnd;
    fprintf(stderr, "imagepro: child window 0x%lx, position %d\n", (long)hWnd, position);
    return 1;
}

intptr_t ipGetHImageProWnd(void)
{
    return child;
}

static void setting(const char *name, int value)
{
    fprintf(stderr, "imagepro: setting %s %d\n", name, value);
}

void ipSetFolderSelection(int mode) { setting("FolderSelection", mode); }
void ipSetUserClose(int mode) { setting("UserClose", mode); }
void ipSetOpenErrorMessage(int mode) { setting("OpenErrorMessage", mode); }
void ipSetSavePrompt(int mode) { setting("SavePrompt", mode); }
void ipSetSaveModifiedFolder(int mode) { setting("SaveModifiedFolder", mode); }
void ipSetStatusLine(int mode) { setting("StatusLine", mode); }
void ipSetForeground(int mode) { setting("Foreground", mode); }

void ipSetAppRegistryKey(const char *key)
{
    fprintf(stderr, "imagepro: setting AppRegistryKey %s\n", key);
}

void ipSetLogo(int hInst, const char *name, int col1, int col2, int col3, int col4)
{
    fprintf(stderr, "imagepro: setting Logo %s\n", name);
}

void ipSetLocalizerPathName(const char *path)
{
    fprintf(stderr, "imagepro: setting LocalizerPathName %s\n", path);
}

/* Index 0 is the layout. */
int ipSetInfoString(int index, const char *value)
{
    if (index != 0)
        return 0;
    set_text(&layout, value);
    fprintf(stderr, "imagepro: layout %s\n", layout);
    send(sink, WM_IP_LAYOUTCHANGED, 0, 0);
    return 1;
}

/* 2 folder count, 4 active folder, 12 to 15 the engine's area. */
int ipGetInfo(int index)
{
    switch (index) {
    case 2: return FOLDERS;
    case 4: return active;
    case 12: case 13: case 14: case 15: return area[index - 12];
    }
    return 0;
}

/* 0 images in the folder, 8 zero when the folder holds images. */
int ipGetFolderInfo(int index, int n)
{
    if (!valid(n))
        return 0;
    switch (index) {
    case 0: return folders[n].images;
    case 8: return folders[n].images > 0 ? 0 : 1;
    }
    return 0;
}

/* Loads the '|'-separated list into folder n and makes n the active folder. */
int ipOpenFileFolder(int n, const char *list)
{
    const char *p;
    int images = 0;

    if (!valid(n))
        return 0;
    send(sink, WM_IP_FOLDEROPEN, n, 0);
    for (p = list; *p; ) {
        const char *end = strchr(p, '|');
        size_t len = end ? (size_t)(end - p) : strlen(p);
        if (len > 0)
            images++;
        p += len + (end ? 1 : 0);
    }
    set_text(&folders[n].list, list);
    folders[n].images = images;
    active = n;
    fprintf(stderr, "imagepro: folder %d opened, %d images: %s\n", n, images, list);
    send(sink, WM_IP_FOLDEROPENED, n, images);
    send(sink, WM_IP_ACTIVATEFOLDER, n, 0);
    return images;
}

void ipSetFolderName(int n, const char *name)
{
    if (!valid(n))
        return;
    set_text(&folders[n].title, name);
    fprintf(stderr, "imagepro: folder %d title %s\n", n, name);
}

int ipSetFolderData(int n, int data)
{
    if (!valid(n))
        return 0;
    folders[n].data = data;
    fprintf(stderr, "imagepro: folder %d data %d\n", n, data);
    return 1;
}

int ipGetFolderData(int n)
{
    return valid(n) ? folders[n].data : 0;
}

/* A drop lands on the active folder. */
int ipDrag(void)
{
    fprintf(stderr, "imagepro: drag onto folder %d\n", active);
    return active;
}
