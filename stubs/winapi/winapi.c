/*
 * Stand-in for the Windows DLLs that HkeyTray calls through DllImport (kernel32, user32, setupapi,
 * powrprof, perkey_api, DataAddress), for Mono off Windows. Mono's dllmap in HkeyTray.exe.config
 * sends each of those DLL names here. Each function does the plain work: the INI calls read the
 * file; there is no other window, so FindWindow finds none; LoadLibrary finds the GPU's
 * library (its stand-in is nvgpu.c) but none of the other vendor DLLs (THX, hp), so their
 * callers take their no-DLL branches; the per-key
 * keyboard controller keeps the last state it was sent and each key's colour.
 * Strings come as UTF-8 (A entry points) or UTF-16 (W entry points), as Mono marshals them.
 */
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>

typedef uint16_t wchar16;

static char *narrow(const wchar16 *w)
{
    size_t n = 0;
    if (!w) return NULL;
    while (w[n]) n++;
    char *s = malloc(n * 3 + 1), *p = s;
    for (size_t i = 0; i < n; i++) {
        unsigned c = w[i];
        if (c < 0x80) *p++ = (char)c;
        else if (c < 0x800) { *p++ = (char)(0xC0 | c >> 6); *p++ = (char)(0x80 | (c & 0x3F)); }
        else { *p++ = (char)(0xE0 | c >> 12); *p++ = (char)(0x80 | (c >> 6 & 0x3F)); *p++ = (char)(0x80 | (c & 0x3F)); }
    }
    *p = 0;
    return s;
}

/* Copies a UTF-8 string into a UTF-16 buffer of size units; returns the units written. */
static int widen(const char *s, wchar16 *out, int size)
{
    int n = 0;
    while (*s && n < size - 1) {
        unsigned char c = (unsigned char)*s++;
        unsigned v = c;
        if (c >= 0xE0) { v = (c & 0x0F) << 12; v |= (*s++ & 0x3F) << 6; v |= *s++ & 0x3F; }
        else if (c >= 0xC0) { v = (c & 0x1F) << 6; v |= *s++ & 0x3F; }
        out[n++] = (wchar16)v;
    }
    if (size > 0) out[n] = 0;
    return n;
}

static FILE *open_ini(const char *path, const char *mode)
{
    char *p = strdup(path);
    for (char *c = p; *c; c++) if (*c == '\\') *c = '/';
    FILE *f = fopen(p, mode);
    free(p);
    return f;
}

static void trim(char *s)
{
    char *e = s + strlen(s);
    while (e > s && (e[-1] == '\n' || e[-1] == '\r' || e[-1] == ' ' || e[-1] == '\t')) *--e = 0;
}

/* Finds key in [section]; with key NULL, joins the section's lines as key=value\0...\0\0. */
static int ini_read(const char *section, const char *key, char *out, int size, const char *file)
{
    FILE *f = open_ini(file, "r");
    char line[1024];
    int in = 0, n = -1;
    if (!f) return -1;
    if (!key) n = 0;
    while (fgets(line, sizeof line, f)) {
        trim(line);
        if (line[0] == '[') {
            char *end = strchr(line, ']');
            if (end) *end = 0;
            in = strcasecmp(line + 1, section) == 0;
            continue;
        }
        char *eq = strchr(line, '=');
        if (!in || !eq) continue;
        if (!key) {
            int len = (int)strlen(line);
            if (n + len + 2 > size) break;
            memcpy(out + n, line, len + 1);
            n += len + 1;
            continue;
        }
        *eq = 0;
        trim(line);
        if (strcasecmp(line, key) == 0) {
            char *v = eq + 1;
            while (*v == ' ') v++;
            snprintf(out, size, "%s", v);
            n = (int)strlen(out);
            break;
        }
    }
    fclose(f);
    if (!key && size > 0) out[n < size ? n : size - 1] = 0;
    return n;
}

int GetPrivateProfileStringA(const char *section, const char *key, const char *def, char *ret, int size, const char *file)
{
    int n = ini_read(section, key, ret, size, file);
    if (n < 0) { snprintf(ret, size, "%s", def ? def : ""); n = (int)strlen(ret); }
    return n;
}

int GetPrivateProfileStringW(const wchar16 *section, const wchar16 *key, const wchar16 *def, wchar16 *ret, int size, const wchar16 *file)
{
    char *s = narrow(section), *k = narrow(key), *d = narrow(def), *p = narrow(file), *buf = malloc(size * 3 + 1);
    GetPrivateProfileStringA(s, k, d, buf, size * 3 + 1, p);
    int n = widen(buf, ret, size);
    free(s); free(k); free(d); free(p); free(buf);
    return n;
}

int GetPrivateProfileSectionA(const char *section, char *buf, int size, const char *file)
{
    int n = ini_read(section, NULL, buf, size, file);
    if (n < 0) { if (size > 1) buf[0] = buf[1] = 0; n = 0; }
    return n;
}

int GetPrivateProfileSectionW(const wchar16 *section, wchar16 *buf, int size, const wchar16 *file)
{
    char *s = narrow(section), *p = narrow(file), *tmp = calloc(size + 2, 1);
    int n = GetPrivateProfileSectionA(s, tmp, size, p), i;
    for (i = 0; i < n + 1 && i < size; i++) buf[i] = (unsigned char)tmp[i];
    free(s); free(p); free(tmp);
    return n;
}

/* The GPU library (nvgpu.c) is the one vendor DLL found; its handle is its export lookup. */
void *nvgpu_export(const char *name);
void *LoadLibraryA(const char *name) { return strcasecmp(name, "NVGPU_DLL.dll") == 0 ? (void *)nvgpu_export : NULL; }
void *GetProcAddress(void *module, const char *name) { return module == (void *)nvgpu_export ? nvgpu_export(name) : NULL; }
int FreeLibrary(void *module) { return 1; }
void *LocalFree(void *mem) { return NULL; }
int Beep(int freq, int duration) { return 1; }

/* user32: this machine has no other window, so messages to it go nowhere. */
int FindWindowA(const char *cls, const char *title) { return 0; }
int SendMessageA(int hwnd, int msg, int wparam, void *lparam) { return 0; }
void keybd_event(unsigned char vk, unsigned char scan, uint32_t flags, int extra) { }

/* setupapi: no device information set is to be had. */
void *SetupDiGetClassDevsW(void *guid, const wchar16 *enumerator, void *parent, uint32_t flags) { return (void *)-1; }
int SetupDiEnumDeviceInfo(void *set, uint32_t index, void *data) { return 0; }
int SetupDiDestroyDeviceInfoList(void *set) { return 1; }
int SetupDiGetDeviceRegistryPropertyW(void *set, void *data, uint32_t prop, uint32_t *type, void *buf, uint32_t size, uint32_t *required) { return 0; }
int CM_Get_DevNode_Status(int *status, int *problem, uint32_t devinst, int flags) { return 1; }

/* powrprof: one power plan, kept as set. */
static unsigned char active_plan[16] = { 0xe0, 0xe9, 0x1e, 0x38, 0xf8, 0x09, 0xe4, 0x4d, 0xa7, 0x3f, 0x27, 0x2b, 0xcd, 0x5a, 0x94, 0x4d };
uint32_t PowerGetActiveScheme(void *root, void **plan)
{
    *plan = malloc(16);
    memcpy(*plan, active_plan, 16);
    return 0;
}
uint32_t PowerSetActiveScheme(void *root, const void *plan) { memcpy(active_plan, plan, 16); return 0; }

/* perkey_api: the per-key keyboard controller keeps the last status of each command, and each
 * key's static colour (command 0x01), which command 0x00 with 12 clears; GetLedData(0x01, key)
 * reads that colour. */
static unsigned char led_status[256][4];
static unsigned char key_colour[256][3];
void *InitPerkeyIo(void) { return (void *)1; }
void SetLEDStatus(unsigned char cmd, unsigned char d0, unsigned char d1, unsigned char d2, unsigned char d3)
{
    led_status[cmd][0] = d0; led_status[cmd][1] = d1; led_status[cmd][2] = d2; led_status[cmd][3] = d3;
    if (cmd == 0x01) { key_colour[d0][0] = d1; key_colour[d0][1] = d2; key_colour[d0][2] = d3; }
    if (cmd == 0x00 && d0 == 12) memset(key_colour, 0, sizeof key_colour);
}
int GetLedData(unsigned char cmd, unsigned char type, unsigned char *arr, unsigned char size)
{
    const unsigned char *from = cmd == 0x01 ? key_colour[type] : led_status[cmd];
    for (int i = 0; i < size && i < (cmd == 0x01 ? 3 : 4); i++) arr[i] = from[i];
    return size;
}

/* DataAddress: the address of a pinned buffer, as the 32-bit value COPYDATASTRUCT carries. */
uint32_t DataAddress(void *data) { return (uint32_t)(uintptr_t)data; }
