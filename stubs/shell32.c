/* Stand-in for Windows' shell32.dll, which this machine lacks: SHGetFileInfoA, as DirList and
   DriveList call it. There are no shell icons here: SHGFI_ICON gives a blank placeholder, a
   libgdiplus bitmap (what Mono's Icon.FromHandle takes as an HICON), 16 px with SHGFI_SMALLICON.
   SHGFI_DISPLAYNAME gives "Local Disk (C:)" for a drive root, "Local Disk (/)" for "/", else the
   last part of the path. */
#include <dlfcn.h>
#include <string.h>
#include <stdio.h>
#include <stdlib.h>
#include <sys/stat.h>

#define SHGFI_SMALLICON 0x1
#define SHGFI_ICON 0x100
#define SHGFI_DISPLAYNAME 0x200
#define PIXEL_FORMAT_32BPP_ARGB 0x26200A

typedef struct {
    void *hIcon;
    int iIcon;
    unsigned int dwAttributes;
    char szDisplayName[260];
    char szTypeName[80];
} SHFILEINFOA;

static void *blank_icon(int size)
{
    static int (*create)(int, int, int, int, unsigned char *, void **);
    void *bitmap = NULL;
    if (!create) create = dlsym(dlopen("libgdiplus.so.0", RTLD_LAZY), "GdipCreateBitmapFromScan0");
    create(size, size, 0, PIXEL_FORMAT_32BPP_ARGB, NULL, &bitmap);
    return bitmap;
}

void *SHGetFileInfoA(const char *path, unsigned int attributes, SHFILEINFOA *info,
                     unsigned int info_size, unsigned int flags)
{
    char *local = strdup(path), *c, *name;
    struct stat st;
    int drive_root = strlen(path) == 3 && path[1] == ':' && path[2] == '\\';
    for (c = local; *c; c++)
        if (*c == '\\') *c = '/';
    if (!drive_root && stat(local, &st) != 0) { free(local); return NULL; }
    if (flags & SHGFI_ICON) info->hIcon = blank_icon(flags & SHGFI_SMALLICON ? 16 : 32);
    if (flags & SHGFI_DISPLAYNAME) {
        for (c = local + strlen(local) - 1; c > local && *c == '/'; c--) *c = 0;
        name = strrchr(local, '/');
        if (drive_root) snprintf(info->szDisplayName, 260, "Local Disk (%.2s)", path);
        else if (strcmp(local, "/") == 0) snprintf(info->szDisplayName, 260, "Local Disk (/)");
        else snprintf(info->szDisplayName, 260, "%s", name ? name + 1 : local);
    }
    free(local);
    return (void *)1;
}
