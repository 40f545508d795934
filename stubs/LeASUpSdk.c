/* Stand-in for the vendor's native upgrade SDK LeASUpSdk.dll and its upgrade service, built as
   libLeASUpSdk.so. The install folder is the current folder; the update source, in place of the
   upgrade server, is the folder that LEASUP_SOURCE names (a non-empty channel names a sub-folder
   of it). Each holds a version.txt. sUpDetail is left as it is. */
#include <dirent.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <sys/stat.h>

static int read_version(const char *dir, char *version, int size)
{
    char path[4096];
    FILE *f;
    snprintf(path, sizeof path, "%s/version.txt", dir);
    if (!(f = fopen(path, "r"))) return -1;
    if (!fgets(version, size, f)) version[0] = 0;
    fclose(f);
    return 0;
}

/* Compares number by number: 1 when a is newer than b, -1 when older, 0 when the same. */
static int compare_versions(const char *a, const char *b)
{
    char *end_a, *end_b;
    for (;;) {
        long x = strtol(a, &end_a, 10), y = strtol(b, &end_b, 10);
        if (x != y) return x > y ? 1 : -1;
        if (*end_a != '.' && *end_b != '.') return 0;
        a = end_a + (*end_a == '.');
        b = end_b + (*end_b == '.');
    }
}

static int copy_file(const char *source, const char *name)
{
    char path[4096], buffer[8192];
    size_t n;
    FILE *in, *out;
    int rc = -1;
    snprintf(path, sizeof path, "%s/%s", source, name);
    if (!(in = fopen(path, "rb"))) return -1;
    if ((out = fopen(name, "wb"))) {
        while ((n = fread(buffer, 1, sizeof buffer, in)) > 0) fwrite(buffer, 1, n, out);
        rc = fclose(out);
    }
    fclose(in);
    return rc;
}

/* Mode 1 returns 1 when the source offers a newer version, else 0; mode 2 copies the source's
   files into the install folder, version.txt last, and returns 0; a failure returns -1. */
int requestUpgrade(int upgradeMode, char **sUpDetail, int nMaxSize, const char *sChannel)
{
    const char *root = getenv("LEASUP_SOURCE");
    char source[4096], path[4096], offered[64], installed[64];
    struct dirent *entry;
    struct stat st;
    DIR *dir;
    int rc = 0;
    (void)sUpDetail;
    (void)nMaxSize;
    if (!root) return -1;
    snprintf(source, sizeof source, sChannel && *sChannel ? "%s/%s" : "%s", root, sChannel);
    if (read_version(source, offered, sizeof offered) || read_version(".", installed, sizeof installed))
        return -1;
    if (upgradeMode == 1) return compare_versions(offered, installed) > 0;
    if (upgradeMode != 2 || !(dir = opendir(source))) return -1;
    while ((entry = readdir(dir))) {
        snprintf(path, sizeof path, "%s/%s", source, entry->d_name);
        if (strcmp(entry->d_name, "version.txt") && !stat(path, &st) && S_ISREG(st.st_mode))
            rc |= copy_file(source, entry->d_name);
    }
    closedir(dir);
    return rc || copy_file(source, "version.txt") ? -1 : 0;
}
