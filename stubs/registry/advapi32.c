/*
 * Stand-in for the Windows registry functions of advapi32.dll that SydeZa's Registry.vb
 * declares, built as libadvapi32.so so that Mono finds it for "advapi32.dll" on
 * LD_LIBRARY_PATH. Only the four functions the program calls are here.
 *
 * The registry is a folder tree under the folder that SYDEZA_REGISTRY names: a root key is a
 * folder named after it (HKEY_LOCAL_MACHINE, ...), a key is a folder and a REG_SZ value is a
 * file that holds its text. Handles are small positive numbers; 0 is never a valid handle.
 */
#include <dirent.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/stat.h>

#define ERROR_SUCCESS 0
#define ERROR_FILE_NOT_FOUND 2
#define ERROR_INVALID_HANDLE 6
#define ERROR_MORE_DATA 234
#define ERROR_NO_MORE_ITEMS 259
#define REG_SZ 1

static const char *root_names[] = {"HKEY_CLASSES_ROOT", "HKEY_CURRENT_USER",
    "HKEY_LOCAL_MACHINE", "HKEY_USERS", "HKEY_PERFORMANCE_DATA", "HKEY_CURRENT_CONFIG",
    "HKEY_DYN_DATA"};

static char **keys; /* keys[h - 1] is the folder of open handle h, NULL when free */
static int key_count;

/* A predefined key (HKEY_CLASSES_ROOT + n) is root n. */
static int is_root(int hkey)
{
    return (unsigned int)hkey - 0x80000000u < sizeof root_names / sizeof *root_names;
}

/* The folder of a handle: a root key's under SYDEZA_REGISTRY, or an open key's. */
static int key_path(int hkey, char *out, size_t size)
{
    if (is_root(hkey)) {
        const char *base = getenv("SYDEZA_REGISTRY");
        snprintf(out, size, "%s/%s", base ? base : ".", root_names[(unsigned int)hkey - 0x80000000u]);
        return 1;
    }
    if (hkey < 1 || hkey > key_count || !keys[hkey - 1])
        return 0;
    snprintf(out, size, "%s", keys[hkey - 1]);
    return 1;
}

int RegOpenKeyA(int hkey, const char *subkey, int *result)
{
    char path[4096];
    struct stat st;
    int h;

    *result = 0;
    if (!key_path(hkey, path, sizeof path))
        return ERROR_INVALID_HANDLE;
    if (subkey && *subkey) {
        size_t n = strlen(path);
        snprintf(path + n, sizeof path - n, "/%s", subkey);
        for (char *c = path + n; *c; c++)
            if (*c == '\\')
                *c = '/';
    }
    if (stat(path, &st) != 0 || !S_ISDIR(st.st_mode))
        return ERROR_FILE_NOT_FOUND;
    for (h = 0; h < key_count && keys[h]; h++)
        ;
    if (h == key_count)
        keys = realloc(keys, ++key_count * sizeof *keys);
    keys[h] = strdup(path);
    *result = h + 1;
    return ERROR_SUCCESS;
}

int RegCloseKey(int hkey)
{
    if (is_root(hkey))
        return ERROR_SUCCESS;
    if (hkey < 1 || hkey > key_count || !keys[hkey - 1])
        return ERROR_INVALID_HANDLE;
    free(keys[hkey - 1]);
    keys[hkey - 1] = NULL;
    return ERROR_SUCCESS;
}

/* Only REG_SZ values exist here. A buffer too small for the text and its NUL gets
 * ERROR_MORE_DATA, with the size needed in *size. */
int RegQueryValueExA(int hkey, const char *name, int reserved, int *type, char *data, int *size)
{
    char path[4096], text[4096];
    size_t n;
    FILE *f;

    (void)reserved;
    if (!key_path(hkey, path, sizeof path))
        return ERROR_INVALID_HANDLE;
    n = strlen(path);
    snprintf(path + n, sizeof path - n, "/%s", name ? name : "");
    f = fopen(path, "r");
    if (!f)
        return ERROR_FILE_NOT_FOUND;
    n = fread(text, 1, sizeof text - 1, f);
    fclose(f);
    while (n > 0 && (text[n - 1] == '\n' || text[n - 1] == '\r'))
        n--;
    text[n] = '\0';
    *type = REG_SZ;
    if (*size < (int)n + 1) {
        *size = (int)n + 1;
        return ERROR_MORE_DATA;
    }
    memcpy(data, text, n + 1);
    *size = (int)n + 1;
    return ERROR_SUCCESS;
}

static int by_name(const struct dirent **a, const struct dirent **b)
{
    return strcmp((*a)->d_name, (*b)->d_name);
}

static int only_keys(const struct dirent *d)
{
    return d->d_type == DT_DIR && strcmp(d->d_name, ".") && strcmp(d->d_name, "..");
}

/* Subkeys come in name order; past the last one, ERROR_NO_MORE_ITEMS. */
int RegEnumKeyA(int hkey, int index, char *name, int size)
{
    char path[4096];
    struct dirent **list;
    int count, ret = ERROR_NO_MORE_ITEMS;

    if (!key_path(hkey, path, sizeof path))
        return ERROR_INVALID_HANDLE;
    count = scandir(path, &list, only_keys, by_name);
    if (count < 0)
        return ERROR_FILE_NOT_FOUND;
    if (index >= 0 && index < count) {
        if ((int)strlen(list[index]->d_name) + 1 > size) {
            ret = ERROR_MORE_DATA;
        } else {
            strcpy(name, list[index]->d_name);
            ret = ERROR_SUCCESS;
        }
    }
    for (int i = 0; i < count; i++)
        free(list[i]);
    free(list);
    return ret;
}
