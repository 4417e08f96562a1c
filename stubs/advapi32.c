/* Stand-in for advapi32.dll, the Windows registry (RegKeys.vb calls it): the called functions only.
 * Keys are folders and values are files under the folder named by STUB_REGISTRY ($HOME/.stub-registry
 * when unset): HKEY_LOCAL_MACHINE\Software\X is <folder>/HKEY_LOCAL_MACHINE/Software/X, and a value
 * file holds its type on the first line, then its data. */
#include <errno.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/stat.h>

#define ERROR_SUCCESS 0
#define ERROR_FILE_NOT_FOUND 2
#define ERROR_INVALID_HANDLE 6
#define ERROR_MORE_DATA 234
#define MAX_KEYS 64

static char *open_keys[MAX_KEYS];

static const char *root_name(unsigned int root)
{
    switch (root) {
    case 0x80000000u: return "HKEY_CLASSES_ROOT";
    case 0x80000001u: return "HKEY_CURRENT_USER";
    case 0x80000002u: return "HKEY_LOCAL_MACHINE";
    case 0x80000003u: return "HKEY_USERS";
    default: return NULL;
    }
}

/* The folder of root\subkey, or NULL for a root that isn't known. */
static char *key_path(unsigned int root, const char *subkey)
{
    const char *base = getenv("STUB_REGISTRY"), *name = root_name(root);
    char home[4096];
    if (!name) return NULL;
    if (!base || !*base) {
        snprintf(home, sizeof home, "%s/.stub-registry", getenv("HOME") ? getenv("HOME") : ".");
        base = home;
    }
    size_t size = strlen(base) + strlen(name) + strlen(subkey ? subkey : "") + 3;
    char *path = malloc(size);
    snprintf(path, size, "%s/%s/%s", base, name, subkey ? subkey : "");
    for (char *c = path + strlen(base); *c; c++)
        if (*c == '\\') *c = '/';
    return path;
}

static int make_folders(char *path)
{
    for (char *c = path + 1; ; c++) {
        if (*c == '/' || *c == 0) {
            char kept = *c;
            *c = 0;
            int failed = mkdir(path, 0755) != 0 && errno != EEXIST;
            *c = kept;
            if (failed) return 1;
            if (!kept) return 0;
        }
    }
}

static int new_handle(char *path, int *result)
{
    for (int i = 0; i < MAX_KEYS; i++)
        if (!open_keys[i]) {
            open_keys[i] = path;
            *result = i + 1;
            return ERROR_SUCCESS;
        }
    free(path);
    return ERROR_INVALID_HANDLE;
}

static char *value_path(int key, const char *name)
{
    if (key < 1 || key > MAX_KEYS || !open_keys[key - 1]) return NULL;
    size_t size = strlen(open_keys[key - 1]) + strlen(name ? name : "") + 2;
    char *path = malloc(size);
    snprintf(path, size, "%s/%s", open_keys[key - 1], name ? name : "");
    return path;
}

int RegCreateKeyExA(int key, const char *subkey, int reserved, const char *class_name, int options,
                    int access, void *security, int *result, int *disposition)
{
    char *path = key_path((unsigned int)key, subkey);
    struct stat info;
    if (!path) return ERROR_INVALID_HANDLE;
    if (disposition) *disposition = stat(path, &info) == 0 ? 2 : 1; /* opened existing : created */
    if (make_folders(path)) {
        free(path);
        return ERROR_FILE_NOT_FOUND;
    }
    return new_handle(path, result);
}

int RegOpenKeyExA(int key, const char *subkey, int options, int access, int *result)
{
    char *path = key_path((unsigned int)key, subkey);
    struct stat info;
    if (!path) return ERROR_INVALID_HANDLE;
    if (stat(path, &info) != 0 || !S_ISDIR(info.st_mode)) {
        free(path);
        return ERROR_FILE_NOT_FOUND;
    }
    return new_handle(path, result);
}

int RegQueryValueExA(int key, const char *name, int *reserved, int *type, unsigned char *data, int *size)
{
    char *path = value_path(key, name);
    if (!path) return ERROR_INVALID_HANDLE;
    FILE *file = fopen(path, "rb");
    free(path);
    if (!file) return ERROR_FILE_NOT_FOUND;
    int value_type = 0, length = 0;
    unsigned char content[65536];
    if (fscanf(file, "%d", &value_type) == 1 && fgetc(file) == '\n')
        length = (int)fread(content, 1, sizeof content, file);
    fclose(file);
    if (type) *type = value_type;
    int needed = value_type == 1 || value_type == 2 ? length + 1 : length; /* strings end in a zero */
    int room = size ? *size : 0;
    if (size) *size = needed;
    if (!data) return ERROR_SUCCESS;
    if (needed > room) return ERROR_MORE_DATA;
    memcpy(data, content, length);
    if (needed > length) data[length] = 0;
    return ERROR_SUCCESS;
}

int RegSetValueExA(int key, const char *name, int reserved, int type, const unsigned char *data, int size)
{
    char *path = value_path(key, name);
    if (!path) return ERROR_INVALID_HANDLE;
    FILE *file = fopen(path, "wb");
    free(path);
    if (!file) return ERROR_FILE_NOT_FOUND;
    /* A string's size may count its ending zero; it is not kept. */
    if ((type == 1 || type == 2) && size > 0 && data[size - 1] == 0) size--;
    fprintf(file, "%d\n", type);
    fwrite(data, 1, size, file);
    fclose(file);
    return ERROR_SUCCESS;
}

int RegCloseKey(int key)
{
    if (key < 1 || key > MAX_KEYS || !open_keys[key - 1]) return ERROR_INVALID_HANDLE;
    free(open_keys[key - 1]);
    open_keys[key - 1] = NULL;
    return ERROR_SUCCESS;
}
