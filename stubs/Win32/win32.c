/* Stand-in for the Windows functions that the program declares from user32, shell32, advapi32
   and kernel32 (this machine has no Windows DLLs). Mono maps those DLL names to this library
   (dllmap in KB_Utilities.dll.config and StartApp.exe.config). Windows are the X display's
   top-level windows, found by their titles. */
#include <X11/Xlib.h>
#include <X11/Xutil.h>
#include <X11/Xatom.h>
#include <ctype.h>
#include <langinfo.h>
#include <locale.h>
#include <pwd.h>
#include <strings.h>
#include <sys/vfs.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <unistd.h>

static Display *display(void)
{
    static Display *d;
    if (!d)
        d = XOpenDisplay(NULL);
    return d;
}

/* The title of a window: _NET_WM_NAME, else WM_NAME. The caller frees it. */
static char *title_of(Display *d, Window w)
{
    Atom type, utf8 = XInternAtom(d, "UTF8_STRING", False);
    int format;
    unsigned long n, left;
    unsigned char *data = NULL;
    if (XGetWindowProperty(d, w, XInternAtom(d, "_NET_WM_NAME", False), 0, 1024, False, utf8,
                           &type, &format, &n, &left, &data) == Success && data && n) {
        char *s = strndup((char *)data, n);
        XFree(data);
        return s;
    }
    if (data)
        XFree(data);
    char *name = NULL;
    if (XFetchName(d, w, &name) && name) {
        char *s = strdup(name);
        XFree(name);
        return s;
    }
    return NULL;
}

/* The top-level windows, in stacking order. */
static Window *windows(Display *d, unsigned int *count)
{
    Window root, parent, *children = NULL;
    if (!XQueryTree(d, DefaultRootWindow(d), &root, &parent, &children, count))
        *count = 0;
    return children;
}

int FindWindowA(const char *class_name, const char *title)
{
    Display *d = display();
    unsigned int n, i;
    int found = 0;
    if (!d)
        return 0;
    Window *w = windows(d, &n);
    for (i = 0; i < n && !found; i++) {
        if (!title) {
            found = (int)w[i];
            break;
        }
        char *t = title_of(d, w[i]);
        if (t && strcmp(t, title) == 0)
            found = (int)w[i];
        free(t);
    }
    if (w)
        XFree(w);
    return found;
}

#define GW_HWNDNEXT 2
int GetWindow(int hwnd, int cmd)
{
    Display *d = display();
    unsigned int n, i;
    int next = 0;
    if (!d || cmd != GW_HWNDNEXT)
        return 0;
    Window *w = windows(d, &n);
    for (i = 0; i + 1 < n; i++)
        if ((int)w[i] == hwnd) {
            next = (int)w[i + 1];
            break;
        }
    if (w)
        XFree(w);
    return next;
}

int GetParent(int hwnd)
{
    return 0; /* only top-level windows are handed out */
}

int GetWindowTextA(int hwnd, char *text, int size)
{
    Display *d = display();
    char *t = d ? title_of(d, (Window)hwnd) : NULL;
    int len = 0;
    if (t && size > 0) {
        strncpy(text, t, size - 1);
        text[size - 1] = 0;
        len = strlen(text);
    }
    free(t);
    return len;
}

#define SW_MAXIMIZE 3
int ShowWindow(int hwnd, int cmd)
{
    Display *d = display();
    if (!d || !hwnd)
        return 0;
    XMapRaised(d, (Window)hwnd);
    if (cmd == SW_MAXIMIZE)
        XMoveResizeWindow(d, (Window)hwnd, 0, 0, DisplayWidth(d, DefaultScreen(d)),
                          DisplayHeight(d, DefaultScreen(d)));
    XFlush(d);
    return 1;
}

int SetForegroundWindow(int hwnd)
{
    Display *d = display();
    if (!d || !hwnd)
        return 0;
    XRaiseWindow(d, (Window)hwnd);
    XSetInputFocus(d, (Window)hwnd, RevertToParent, CurrentTime);
    XFlush(d);
    return 1;
}

int OpenIcon(int hwnd)
{
    return ShowWindow(hwnd, 1);
}

#define SM_CXSCREEN 0
#define SM_CYSCREEN 1
int GetSystemMetrics(int index)
{
    Display *d = display();
    if (!d)
        return 0;
    if (index == SM_CXSCREEN)
        return DisplayWidth(d, DefaultScreen(d));
    if (index == SM_CYSCREEN)
        return DisplayHeight(d, DefaultScreen(d));
    return 0;
}

int GetUserNameA(char *buffer, int *size)
{
    struct passwd *p = getpwuid(geteuid());
    if (!p || (int)strlen(p->pw_name) + 1 > *size)
        return 0;
    strcpy(buffer, p->pw_name);
    *size = strlen(p->pw_name) + 1;
    return 1;
}

/* Starts the file with its parameters in the background; a .exe runs under mono. Above 32
   when it started, 2 (file not found) otherwise. */
int ShellExecuteA(int hwnd, const char *operation, const char *file, const char *parameters,
                  const char *directory, int show)
{
    char path[4096], command[8192];
    const char *found = NULL;
    if (!file || !*file)
        return 2;
    if (strchr(file, '/')) {
        if (access(file, F_OK) == 0)
            found = file;
    } else {
        char *dirs = strdup(getenv("PATH") ? getenv("PATH") : ""), *dir, *save;
        for (dir = strtok_r(dirs, ":", &save); dir && !found; dir = strtok_r(NULL, ":", &save)) {
            snprintf(path, sizeof path, "%s/%s", dir, file);
            if (access(path, F_OK) == 0)
                found = path;
        }
        free(dirs);
    }
    if (!found)
        return 2;
    size_t len = strlen(found);
    int managed = len > 4 && strcasecmp(found + len - 4, ".exe") == 0;
    int in_dir = directory && *directory;
    /* The parameters go through the shell as written; their backslashes (Windows paths) are
       doubled so that the shell keeps them, quoted or not. */
    char params[4096] = "";
    size_t n = 0;
    for (const char *p = parameters ? parameters : ""; *p && n < sizeof params - 2; p++) {
        if (*p == '\\')
            params[n++] = '\\';
        params[n++] = *p;
    }
    params[n] = 0;
    snprintf(command, sizeof command, "%s%s%s%s'%s' %s &", in_dir ? "cd '" : "",
             in_dir ? directory : "", in_dir ? "' && " : "", managed ? "mono " : "", found, params);
    return system(command) == 0 ? 42 : 2;
}

/* A Windows path with "/" for "\\", in the caller's buffer. */
static char *unix_path(const char *path, char *out, size_t size)
{
    snprintf(out, size, "%s", path ? path : "");
    for (char *c = out; *c; c++)
        if (*c == '\\')
            *c = '/';
    return out;
}

/* The kind of disk a path lies on, from the file system of its nearest existing folder. */
int GetDriveTypeA(const char *root)
{
    char path[4096];
    struct statfs fs;
    unix_path(root && *root ? root : ".", path, sizeof path);
    while (statfs(path, &fs) != 0) {
        char *slash = strrchr(path, '/');
        if (!slash)
            return 1; /* DRIVE_NO_ROOT_DIR */
        slash[slash == path] = 0;
    }
    switch ((unsigned long)fs.f_type) {
    case 0x6969: case 0x517B: case 0xFF534D42: case 0xFE534D42:
        return 4; /* DRIVE_REMOTE: NFS, SMB, CIFS */
    case 0x9660: case 0x15013346:
        return 5; /* DRIVE_CDROM: ISO 9660, UDF */
    case 0x01021994: case 0x858458F6:
        return 6; /* DRIVE_RAMDISK: tmpfs, ramfs */
    }
    return 3; /* DRIVE_FIXED */
}

/* The language's English name (LOCALE_SENGLANGUAGE) of the user's locale; C counts as English. */
int GetLocaleInfoA(int locale, int type, char *data, int size)
{
    locale_t l = newlocale(LC_ALL_MASK, "", (locale_t)0);
    const char *name = l ? nl_langinfo_l(_NL_IDENTIFICATION_LANGUAGE, l) : "";
    int n = snprintf(data, size, "%s", *name ? name : "English") + 1;
    if (l)
        freelocale(l);
    return type == 0x1001 && n <= size ? n : 0;
}

/* A key's value from an ini file's section (names ignore case), or the default. */
int GetPrivateProfileStringA(const char *section, const char *key, const char *def, char *out,
                             int size, const char *file)
{
    char line[4096], *value = NULL;
    int in_section = 0;
    FILE *f = fopen(unix_path(file, line, sizeof line), "r");
    while (f && !value && fgets(line, sizeof line, f)) {
        char *s = line, *end = line + strcspn(line, "\r\n");
        *end = 0;
        while (isspace((unsigned char)*s))
            s++;
        if (*s == '[') {
            char *close = strchr(s, ']');
            in_section = close && (size_t)(close - s - 1) == strlen(section) && strncasecmp(s + 1, section, strlen(section)) == 0;
        } else if (in_section && strchr(s, '=')) {
            char *eq = strchr(s, '='), *k_end = eq;
            while (k_end > s && isspace((unsigned char)k_end[-1]))
                k_end--;
            if ((size_t)(k_end - s) == strlen(key) && strncasecmp(s, key, strlen(key)) == 0) {
                for (value = eq + 1; isspace((unsigned char)*value); value++)
                    ;
                while (end > value && isspace((unsigned char)end[-1]))
                    *--end = 0;
            }
        }
    }
    snprintf(out, size, "%s", value ? value : def ? def : "");
    if (f)
        fclose(f);
    return (int)strlen(out);
}
