/* Stand-in for the device registry functions of Windows CE's coredll.dll, which EzDB's CRegistry
 * calls through P/Invoke. Mono loads it as libCoredll.so from beside EzDB.exe. Keys are folders
 * and values are files under $HOME/.registry: a value file holds its 4-byte type, then its data.
 * Nothing is stored in it but what the program writes. */
#define _XOPEN_SOURCE 700
#include <errno.h>
#include <ftw.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/stat.h>

#define ERROR_SUCCESS 0
#define ERROR_FILE_NOT_FOUND 2
#define ERROR_INVALID_HANDLE 6
#define ERROR_MORE_DATA 234
#define MAX_KEYS 64

static char *open_keys[MAX_KEYS]; /* handle n is open_keys[n - 1] */

/* UTF-16 text as UTF-8, with "\" between key names turned into "/". */
static void utf8(const uint16_t *s, char *out, size_t size)
{
    size_t n = 0;
    for (; s && *s && n + 5 < size; s++) {
        uint32_t c = *s;
        if (c >= 0xD800 && c < 0xDC00 && s[1] >= 0xDC00 && s[1] < 0xE000)
            c = 0x10000 + ((c - 0xD800) << 10) + (*++s - 0xDC00);
        if (c == '\\') c = '/';
        if (c < 0x80) out[n++] = (char)c;
        else if (c < 0x800) { out[n++] = 0xC0 | c >> 6; out[n++] = 0x80 | (c & 0x3F); }
        else if (c < 0x10000) { out[n++] = 0xE0 | c >> 12; out[n++] = 0x80 | (c >> 6 & 0x3F); out[n++] = 0x80 | (c & 0x3F); }
        else { out[n++] = 0xF0 | c >> 18; out[n++] = 0x80 | (c >> 12 & 0x3F); out[n++] = 0x80 | (c >> 6 & 0x3F); out[n++] = 0x80 | (c & 0x3F); }
    }
    out[n] = 0;
}

/* The folder of an open key, or of a predefined root (HKEY_CLASSES_ROOT and the others). */
static int key_path(int32_t hKey, char *out, size_t size)
{
    if (hKey > 0 && hKey <= MAX_KEYS && open_keys[hKey - 1]) {
        snprintf(out, size, "%s", open_keys[hKey - 1]);
        return 1;
    }
    if ((uint32_t)hKey < 0x80000000u) return 0;
    const char *home = getenv("HOME");
    snprintf(out, size, "%s/.registry/%08X", home ? home : ".", (uint32_t)hKey);
    return 1;
}

static void make_dirs(char *path)
{
    for (char *p = path + 1; *p; p++)
        if (*p == '/') { *p = 0; mkdir(path, 0700); *p = '/'; }
    mkdir(path, 0700);
}

static int value_path(int32_t hKey, const uint16_t *name, char *out, size_t size)
{
    char key[4096], value[1024];
    if (!key_path(hKey, key, sizeof key)) return 0;
    utf8(name, value, sizeof value);
    snprintf(out, size, "%s/@%s", key, value);
    return 1;
}

int32_t RegCreateKeyExW(int32_t hKey, const uint16_t *lpSubKey, int32_t Reserved, const uint16_t *lpClass,
                        int32_t dwOptions, int32_t samDesired, void *lpSecurityAttributes,
                        int32_t *phkResult, int32_t *lpdwDisposition)
{
    char path[4096], sub[2048];
    struct stat st;
    int i;
    if (!key_path(hKey, path, sizeof path)) return ERROR_INVALID_HANDLE;
    utf8(lpSubKey, sub, sizeof sub);
    if (*sub) strncat(strcat(path, "/"), sub, sizeof path - strlen(path) - 2);
    for (i = 0; i < MAX_KEYS && open_keys[i]; i++) ;
    if (i == MAX_KEYS) return ERROR_INVALID_HANDLE;
    if (lpdwDisposition) *lpdwDisposition = stat(path, &st) == 0 ? 2 : 1;
    make_dirs(path);
    if (stat(path, &st) != 0) return errno;
    open_keys[i] = strdup(path);
    *phkResult = i + 1;
    return ERROR_SUCCESS;
}

int32_t RegQueryValueExW(int32_t hKey, const uint16_t *lpValueName, int32_t lpReserved, int32_t *lpType,
                         uint8_t *lpData, int32_t *lpcbData)
{
    char path[6000];
    int32_t type = 0, size;
    FILE *f;
    if (!value_path(hKey, lpValueName, path, sizeof path)) return ERROR_INVALID_HANDLE;
    if (!(f = fopen(path, "rb"))) return ERROR_FILE_NOT_FOUND;
    fread(&type, 4, 1, f);
    fseek(f, 0, SEEK_END);
    size = (int32_t)ftell(f) - 4;
    if (lpType) *lpType = type;
    if (lpData && *lpcbData < size) {
        *lpcbData = size;
        fclose(f);
        return ERROR_MORE_DATA;
    }
    if (lpData) {
        fseek(f, 4, SEEK_SET);
        fread(lpData, 1, size, f);
    }
    *lpcbData = size;
    fclose(f);
    return ERROR_SUCCESS;
}

int32_t RegSetValueExW(int32_t hKey, const uint16_t *lpValueName, int32_t Reserved, int32_t dwType,
                       const uint8_t *lpData, int32_t cbData)
{
    char path[6000];
    FILE *f;
    if (!value_path(hKey, lpValueName, path, sizeof path)) return ERROR_INVALID_HANDLE;
    if (!(f = fopen(path, "wb"))) return errno;
    fwrite(&dwType, 4, 1, f);
    fwrite(lpData, 1, cbData, f);
    return fclose(f) == 0 ? ERROR_SUCCESS : errno;
}

static int remove_entry(const char *path, const struct stat *st, int flag, struct FTW *ftw)
{
    return remove(path);
}

int32_t RegDeleteKeyW(int32_t hKey, const uint16_t *lpSubKey)
{
    char path[4096], sub[2048];
    struct stat st;
    if (!key_path(hKey, path, sizeof path)) return ERROR_INVALID_HANDLE;
    utf8(lpSubKey, sub, sizeof sub);
    strncat(strcat(path, "/"), sub, sizeof path - strlen(path) - 2);
    if (stat(path, &st) != 0) return ERROR_FILE_NOT_FOUND;
    return nftw(path, remove_entry, 16, FTW_DEPTH | FTW_PHYS) == 0 ? ERROR_SUCCESS : errno;
}

int32_t RegCloseKey(int32_t hKey)
{
    if (hKey <= 0 || hKey > MAX_KEYS || !open_keys[hKey - 1]) return ERROR_INVALID_HANDLE;
    free(open_keys[hKey - 1]);
    open_keys[hKey - 1] = NULL;
    return ERROR_SUCCESS;
}
