/* Windows stand-in (not Windows): the kernel32, user32, advapi32 and imagehlp entry points that
 * vb_alt's basUtils and alt's Win32 class call, built as one library that Mono finds under each
 * DLL's name. Each does the real work where this system has it; window menus, tree views and
 * the Windows registry do not exist here, so those get plain answers. */
#define _GNU_SOURCE
#include <ctype.h>
#include <errno.h>
#include <spawn.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <sys/stat.h>
#include <sys/utsname.h>
#include <sys/wait.h>
#include <time.h>
#include <unistd.h>

extern char **environ;

/* Windows paths arrive with backslashes; a drive letter is dropped. */
static void unix_path(const char *in, char *out, size_t size)
{
    size_t i = 0;
    if (isalpha((unsigned char)in[0]) && in[1] == ':') in += 2;
    for (; *in && i + 1 < size; in++) out[i++] = (*in == '\\') ? '/' : *in;
    out[i] = 0;
}

int GetComputerNameA(char *buffer, int *size)
{
    char name[256];
    if (gethostname(name, sizeof name) != 0) return 0;
    name[sizeof name - 1] = 0;
    int len = (int)strlen(name);
    if (len + 1 > *size) { *size = len + 1; return 0; }
    memcpy(buffer, name, len + 1);
    *size = len;
    return 1;
}

static char *trim(char *s)
{
    while (isspace((unsigned char)*s)) s++;
    char *e = s + strlen(s);
    while (e > s && isspace((unsigned char)e[-1])) *--e = 0;
    return s;
}

int GetPrivateProfileStringA(const char *section, const char *key, const char *def, char *out, int size, const char *file)
{
    char path[4096], line[4096];
    const char *value = def ? def : "";
    char found[4096];
    int in_section = 0;
    unix_path(file, path, sizeof path);
    FILE *f = fopen(path, "r");
    if (f && section && key) {
        while (fgets(line, sizeof line, f)) {
            char *s = trim(line);
            if (*s == '[') {
                char *e = strchr(s, ']');
                if (e) *e = 0;
                in_section = strcasecmp(trim(s + 1), section) == 0;
            } else if (in_section && *s != ';') {
                char *eq = strchr(s, '=');
                if (!eq) continue;
                *eq = 0;
                if (strcasecmp(trim(s), key) == 0) {
                    char *v = trim(eq + 1);
                    size_t n = strlen(v);
                    if (n >= 2 && (v[0] == '"' || v[0] == '\'') && v[n - 1] == v[0]) { v[n - 1] = 0; v++; }
                    snprintf(found, sizeof found, "%s", v);
                    value = found;
                    break;
                }
            }
        }
    }
    if (f) fclose(f);
    if (size <= 0) return 0;
    int n = (int)strlen(value);
    if (n > size - 1) n = size - 1;
    memcpy(out, value, n);
    out[n] = 0;
    return n;
}

int GetFileAttributesA(const char *file)
{
    char path[4096];
    struct stat st;
    unix_path(file, path, sizeof path);
    if (stat(path, &st) != 0) return -1;                      /* INVALID_FILE_ATTRIBUTES */
    int attributes = S_ISDIR(st.st_mode) ? 0x10 : 0x20;       /* DIRECTORY or ARCHIVE */
    if (!(st.st_mode & (S_IWUSR | S_IWGRP | S_IWOTH))) attributes |= 0x01;   /* READONLY */
    return attributes;
}

/* Creates every folder of the path up to its last separator. */
int MakeSureDirectoryPathExists(const char *dir)
{
    char path[4096];
    unix_path(dir, path, sizeof path);
    char *last = strrchr(path, '/');
    if (!last) return 1;
    *last = 0;
    for (char *p = path + 1; ; p++) {
        if (*p == '/' || *p == 0) {
            char c = *p;
            *p = 0;
            if (path[0] && mkdir(path, 0777) != 0 && errno != EEXIST) return 0;
            if (!c) break;
            *p = c;
        }
    }
    return 1;
}

/* Processes: the handle is the process id; an exit code is kept once the process has ended. */
#define STILL_ACTIVE 259
static struct { int pid; int done; int code; } procs[64];

static int proc_slot(int pid)
{
    for (int i = 0; i < 64; i++) if (procs[i].pid == pid) return i;
    return -1;
}

static void proc_poll(int i, int block)
{
    int status;
    if (procs[i].done) return;
    if (waitpid(procs[i].pid, &status, block ? 0 : WNOHANG) == procs[i].pid) {
        procs[i].done = 1;
        procs[i].code = WIFEXITED(status) ? WEXITSTATUS(status) : 128 + WTERMSIG(status);
    }
}

typedef struct { int hProcess, hThread, dwProcessId, dwThreadId; } PROCESS_INFORMATION;

int CreateProcessA(int app, const char *cmdline, int pa, int ta, int inherit, int flags, int env, int dir,
                   void *startup, PROCESS_INFORMATION *pi)
{
    pid_t pid;
    char *argv[] = { "/bin/sh", "-c", (char *)cmdline, NULL };
    int slot = proc_slot(0);
    if (slot < 0 || posix_spawn(&pid, "/bin/sh", NULL, NULL, argv, environ) != 0) return 0;
    procs[slot].pid = pid;
    procs[slot].done = 0;
    pi->hProcess = pi->dwProcessId = pid;
    pi->hThread = pi->dwThreadId = 0;
    return 1;
}

int WaitForSingleObject(int handle, int ms)
{
    int i = proc_slot(handle);
    if (handle == 0 || i < 0) return -1;                      /* WAIT_FAILED */
    if (ms == -1) { proc_poll(i, 1); return 0; }
    for (int waited = 0; ; waited += 10) {
        proc_poll(i, 0);
        if (procs[i].done) return 0;                          /* WAIT_OBJECT_0 */
        if (waited >= ms) return 0x102;                       /* WAIT_TIMEOUT */
        usleep(10000);
    }
}

/* A process without windows is idle for input at once. */
int WaitForInputIdle(int handle, int ms) { return proc_slot(handle) >= 0 && handle ? 0 : -1; }

int GetExitCodeProcess(int handle, int *code)
{
    int i = proc_slot(handle);
    if (handle == 0 || i < 0) return 0;
    proc_poll(i, 0);
    *code = procs[i].done ? procs[i].code : STILL_ACTIVE;
    return 1;
}

int CloseHandle(int handle)
{
    int i = proc_slot(handle);
    if (handle == 0 || i < 0) return 0;
    proc_poll(i, 0);
    if (procs[i].done) procs[i].pid = 0;
    return 1;
}

typedef struct { int size, major, minor, build, platform; } OSVERSIONINFO_HEAD;

int GetVersionExA(OSVERSIONINFO_HEAD *info)
{
    struct utsname u;
    int major = 0, minor = 0, build = 0;
    if (uname(&u) == 0) sscanf(u.release, "%d.%d.%d", &major, &minor, &build);
    info->major = major;
    info->minor = minor;
    info->build = build;
    info->platform = 4;                                       /* Unix */
    return 1;
}

/* No native window menu exists under Mono's WinForms: a window's system menu is a count of the
 * seven standard items, which RemoveMenu takes away from. */
static struct { int menu; int count; } menus[64];

int GetSystemMenu(int hwnd, int revert)
{
    for (int i = 0; i < 64; i++) if (menus[i].menu == hwnd) { if (revert) menus[i].count = 7; return hwnd; }
    for (int i = 0; i < 64; i++) if (menus[i].menu == 0) { menus[i].menu = hwnd; menus[i].count = 7; return hwnd; }
    return 0;
}

int GetMenuItemCount(int menu)
{
    for (int i = 0; i < 64; i++) if (menus[i].menu == menu && menu) return menus[i].count;
    return -1;
}

int RemoveMenu(int menu, int position, int flags)
{
    for (int i = 0; i < 64; i++)
        if (menus[i].menu == menu && menu && position >= 0 && position < menus[i].count) { menus[i].count--; return 1; }
    return 0;
}

int DrawMenuBar(int hwnd) { return 1; }

/* No native tree view either: a message to one is taken as done. */
long SendMessage(void *hwnd, int msg, void *wparam, void *lparam) { return 1; }

/* Windows' registry is not here: every key is not found. */
#define ERROR_FILE_NOT_FOUND 2
int RegOpenKeyExA(int key, const char *sub, int options, int sam, int *result) { *result = 0; return ERROR_FILE_NOT_FOUND; }
int RegQueryValueExA(int key, const char *name, int reserved, int *type, void *data, int *size) { return ERROR_FILE_NOT_FOUND; }
